using System;
using InTheHand.MAPI;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// Provides access to items in an SMS account.
    /// </summary>
    /// <remarks>
    /// The <see cref="SmsAccount"/> class must be used to send and receive SMS messages.
    /// </remarks>
    public class SmsAccount : Account {
        internal SmsAccount(IMAPIProp store)
            : base(store) {
        }

        internal SmsMessageFolder Drafts {
            get {
                // get the entryid for Drafts folder of this account
                byte[] draftsId = (byte[])MAPIUtilities.GetSingleProperty(store, 0x81040102u);

                // get dynamic open of the folder
                int typ = 0;
                IntPtr ptr;
                MAPIUtilities.MessageStore.session.OpenEntry(draftsId.Length,      // unsigned int 
                                draftsId,     // this unsigned character [] 
                                0,    // LPCIID 
                                0,      //  unsigned int 
                                out typ,// unsigned int* 
                                out ptr);  // iunknown** 
                IMAPIFolder folder = (IMAPIFolder)Marshal2.GetTypedObjectForIUnknown(ptr, typeof(IMAPIFolder));
                SmsMessageFolder messageCol = new SmsMessageFolder(this, folder);
                return messageCol;
            }
        }

        /// <summary>
        /// Sends the specified SMS.
        /// </summary>
        /// <param name="message">The SMS message to send.</param>
        public void Send(SmsMessage message) {
            message.Send();
        }
    }
}
