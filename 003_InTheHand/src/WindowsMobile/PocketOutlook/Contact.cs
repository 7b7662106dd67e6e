/*
 * Adapts an IContact to PimItem. Each string property calls the matching native getter on every
 * read, so nothing is cached and each value reflects the store at that moment. GetOid, Delete and
 * Display pass straight through to the native object.
 */
using System;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// A contact; a property the contact doesn't have reads as an empty string.
    /// </summary>
    public sealed class Contact : PimItem {
        /// <summary>
        /// This field is set only by the constructor; ContactCollection's indexer supplies it by
        /// wrapping a native item pointer.
        /// </summary>
        internal PimStore.IContact contact;

        internal Contact(PimStore.IContact iContact) {
            this.contact = iContact;
        }

        public string FileAs { get { string s; contact.get_FileAs(out s); return s; } }
        public string Email1Address { get { string s; contact.get_Email1Address(out s); return s; } }
        public string Email2Address { get { string s; contact.get_Email2Address(out s); return s; } }
        public string Email3Address { get { string s; contact.get_Email3Address(out s); return s; } }
        public string BusinessTelephoneNumber { get { string s; contact.get_BusinessTelephoneNumber(out s); return s; } }
        public string Business2TelephoneNumber { get { string s; contact.get_Business2TelephoneNumber(out s); return s; } }
        public string CarTelephoneNumber { get { string s; contact.get_CarTelephoneNumber(out s); return s; } }
        public string HomeTelephoneNumber { get { string s; contact.get_HomeTelephoneNumber(out s); return s; } }
        public string Home2TelephoneNumber { get { string s; contact.get_Home2TelephoneNumber(out s); return s; } }
        public string MobileTelephoneNumber { get { string s; contact.get_MobileTelephoneNumber(out s); return s; } }
        public string PagerNumber { get { string s; contact.get_PagerNumber(out s); return s; } }
        public string RadioTelephoneNumber { get { string s; contact.get_RadioTelephoneNumber(out s); return s; } }
        public string BusinessFaxNumber { get { string s; contact.get_BusinessFaxNumber(out s); return s; } }
        public string HomeFaxNumber { get { string s; contact.get_HomeFaxNumber(out s); return s; } }

        /// <summary>
        /// PimItem.ItemId is built from this Oid, so a contact's ItemId carries its native object
        /// id.
        /// </summary>
        internal override int GetOid() {
            int i;
            contact.get_Oid(out i);
            return i;
        }

        /// <summary>
        /// Delete removes the native item, but this wrapper keeps its reference to the interface.
        /// </summary>
        public override void Delete() {
            contact.Delete();
        }

        internal override void Display() {
            contact.Display();
        }

        /// <summary>
        /// Each call reads FileAs from the native object again.
        /// </summary>
        public override string ToString() {
            return this.FileAs;
        }
    }
}
