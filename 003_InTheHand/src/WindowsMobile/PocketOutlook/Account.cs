/*
 * Models MAPI accounts as wrappers around an IMAPIProp store. Name reads the display-name property
 * on every access, and EmailAccount opens its Drafts folder through the shared MAPI session.
 * EmailAccountCollection keeps accounts in the order they were added and, when disposed, disposes
 * each one. Disposing an account releases its COM store and sets it to null, so Name and Drafts
 * must not be used afterwards.
 */
using System;
using System.Collections.Generic;
using InTheHand.MAPI;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// A message store of the device, opened from the session's stores table.
    /// </summary>
    public abstract class Account : IDisposable {
        /// <summary>
        /// The tag holds the property id 0x3001 in its high 16 bits and the type 0x001F in its low
        /// 16 bits.
        /// </summary>
        private const uint PropertyDisplayName = 0x3001001F;
        internal IMAPIProp store;

        internal Account(IMAPIProp store) {
            this.store = store;
        }

        public string Name {
            get { return (string)MAPIUtilities.GetSingleProperty(store, PropertyDisplayName); }
        }

        public void Dispose() {
            // The null check turns a second Dispose into a no-op.
            if (store != null) {
                Marshal2.ReleaseComObject(store);
                store = null;
            }
        }

        public override string ToString() {
            return Name;
        }
    }

    public class EmailAccount : Account {
        internal EmailAccount(IMAPIProp store)
            : base(store) {
        }

        internal EmailMessageFolder Drafts {
            get {
                // The Drafts folder's entry id is a property of the store, as for SMS.
                byte[] draftsId = (byte[])MAPIUtilities.GetSingleProperty(store, 0x81040102u);
                int typ;
                IntPtr ptr;
                // The id is passed together with its length. The pointer is wrapped as
                // IMAPIFolder, and a new folder object is built on every read of Drafts.
                MAPIUtilities.MessageStore.session.OpenEntry(draftsId.Length, draftsId, 0, 0, out typ, out ptr);
                return new EmailMessageFolder(this, (IMAPIFolder)Marshal2.GetTypedObjectForIUnknown(ptr, typeof(IMAPIFolder)));
            }
        }
    }

    public class EmailAccountCollection : IDisposable {
        private List<EmailAccount> accounts = new List<EmailAccount>();

        internal EmailAccountCollection() {
        }

        internal void Add(EmailAccount account) {
            accounts.Add(account);
        }

        public EmailAccount this[int index] {
            get { return accounts[index]; }
        }

        /// <summary>
        /// The account with that name, or null.
        /// </summary>
        public EmailAccount this[string name] {
            // Find returns the first account whose Name matches with ==, which is case-sensitive,
            // and it reads each Name from its store.
            get { return accounts.Find(delegate(EmailAccount a) { return a.Name == name; }); }
        }

        public void Dispose() {
            foreach (EmailAccount account in accounts) {
                account.Dispose();
            }
        }
    }
}
