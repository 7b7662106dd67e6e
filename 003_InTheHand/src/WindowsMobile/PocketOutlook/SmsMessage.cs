using System;
using InTheHand.MAPI;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// Represents an SMS message.
    /// </summary>
    public class SmsMessage : Message {
        internal SmsMessageFolder parentFolder;
        bool requestDeliveryReport;
        string subject;
        RecipientCollection toRecipients;

        /// <summary>
        /// Initializes a new SmsMessage.
        /// </summary>
        public SmsMessage() {
            subject = "";
            requestDeliveryReport = false;
        }

        /// <summary>
        /// Initializes a new SmsMessage.
        /// </summary>
        /// <param name="recipientPhoneNumber">The phone number to send to.</param>
        /// <param name="message">The text of the message.</param>
        public SmsMessage(string recipientPhoneNumber, string message) {
            // This constructor needs SMS to be present, because Drafts is read straight away,
            // unlike the parameterless one.
            this.parentFolder = (SmsMessageFolder)MAPIUtilities.MessageStore.SmsAccount.Drafts;

            this.subject = "";
            this.requestDeliveryReport = false;

            // An empty name makes ToString print only the number.
            this.To.Add(new Recipient("", recipientPhoneNumber));

            this.Body = message;
        }

        /// <summary>
        /// Gets the recipient's phone number.
        /// </summary>
        public RecipientCollection To {
            get {
                if (toRecipients == null) {
                    toRecipients = new RecipientCollection(this, RecipientCollectionType.To);
                }

                return toRecipients;
            }
        }

        /// <summary>
        /// Gets or sets the text of the SMS message.
        /// </summary>
        public string Body {
            get {
                // The text of the message is held in the subject field.
                return subject;
            }
            set {
                subject = value;
            }
        }
        /// <summary>
        /// Sends the message.
        /// </summary>
        public void Send() {
            // Throws before any sending when the device has no SMS account.
            if (MAPIUtilities.MessageStore.SmsAccount == null) {
                throw new PocketOutlookException("Device does not have SMS capability");
            }
            if (this.To.Count > 0) {
                Sms sms = new Sms();
                int msgId;
                int result;
                foreach (Recipient recipient in To) {
                    result = sms.SendMessage(recipient.Address, Body, this.requestDeliveryReport, out msgId);
                    // The first failure closes the handle and throws, and the rest of the
                    // recipients are skipped.
                    if (result != 0) {
                        sms.Close();
                        MAPIUtilities.ThrowCorrectSmsException(result);
                    }
                }
                sms.Close();
            }
        }

        private void PopulateRecipients() {
            // this method loads the Recipients collection with actual recipients

            IMAPITable recipientTable = null;

            IntPtr tablePtr = IntPtr.Zero;

            // A failure to get the table is swallowed, and the To list is simply left unfilled.
            try {
                message.GetRecipientTable(0, out tablePtr);
            }
            catch {
            }

            if (tablePtr != IntPtr.Zero) {
                recipientTable = (IMAPITable)Marshal2.GetTypedObjectForIUnknown(tablePtr, typeof(IMAPITable));
            }

            if (recipientTable != null) {
                // load into a collection

                bool more = true;
                while (more) {
                    // the getnextrow
                    PropertyValue[] row = MAPIUtilities.GetSingleRow(recipientTable);
                    // An empty row marks the end of the table.
                    if (row.Length > 0) {
                        // iterate the return value
                        // pass in value to message.GetRecipients() to open the correct recipient
                        string displayName = null, emailAddress = null;
                        for (int i = 0; i < row.Length; i++) {
                            switch ((MessageProperty)(row[i].ID)) {
                                case MessageProperty.DisplayName:
                                    displayName = row[i].Value.ToString();
                                    break;
                                case MessageProperty.EmailAddress:
                                    emailAddress = row[i].Value.ToString();
                                    break;
                            }
                        }
                        // A row with no email address keeps its name but leaves Address null.
                        Recipient r = new Recipient(displayName, emailAddress);
                        To.Add(r);
                    }
                    else {
                        more = false;
                    }
                }

                Marshal2.ReleaseComObject(recipientTable);
            }
        }
    }
}
