using System;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// 
    /// Provides a container or root class for controlling access to your device's PIM information.
    /// 
    /// 
    /// The  class provides easy access to all Email, SMS, 
    /// Appointment, Contact, and Task messages. Once you have an OutlookSession object,
    /// you can access the various folders and collections that are provided by MAPI and Pocket Outlook.
    /// 
    /// 
    /// 
    public class OutlookSession : IDisposable {
        private bool disposed = false;   // Flag: Has Dispose already been called?

        /// 
        /// Initializes a new instance of the  class.
        /// 
        /// 
        /// 
        /// 
        public OutlookSession() {
            // Each session holds one reference on the shared MAPI store and one on the shared POOM
            // store. Dispose releases both.
            MAPIUtilities.IncrementStaticMailStoreRefCount();
            Utilities.IncrementStaticPoomStoreRefCount();
        }

        /// 
        /// Gets access to the  through the current .
        /// 
        /// 
        /// 
        /// 
        public EmailAccountCollection EmailAccounts {
            // These properties go through the shared static stores, so every session sees the same
            // objects.
            get {
                return MAPIUtilities.MessageStore.EmailAccounts;
            }
        }

        /// 
        /// Gets access to the  through the current .
        /// 
        /// 
        /// 
        /// 
        public SmsAccount SmsAccount {
            get {
                return MAPIUtilities.MessageStore.SmsAccount;
            }
        }

        /// 
        /// Gets access to the  through the current .
        /// 
        /// 
        /// 
        /// 
        public AppointmentFolder Appointments {
            get {
                return Utilities.PoomStore.Appointments;
            }
        }

        /// 
        /// Gets access to the  through the current .
        /// 
        /// 
        /// 
        /// 
        public ContactFolder Contacts {
            get {
                return Utilities.PoomStore.Contacts;
            }
        }

        /// 
        /// Gets access to the  through the current .
        /// 
        /// 
        /// 
        /// 
        public TaskFolder Tasks {
            get {
                return Utilities.PoomStore.Tasks;
            }
        }

        /// 
        /// Releases the unmanaged resources used by the OutlookSession and optionally releases the managed resources.
        /// 
        /// 
        protected internal void Dispose(bool disposing) {
            // Only an explicit Dispose releases the counts; the finalizer passes false and does
            // nothing.
            if (disposing) {
                // A second explicit Dispose throws instead of lowering the shared counts again.
                if (this.disposed == true) {
                    throw new ObjectDisposedException("OutlookSession", "OutlookSession was already disposed");
                }
                else {
                    this.disposed = true;
                    MAPIUtilities.DecrementStaticMailStoreRefCount();
                    Utilities.DecrementStaticPoomStoreRefCount();
                }

            }
        }

        /// 
        /// Releases all resources used by the OutlookSession.
        /// 
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// 
        /// Finalizes an instance of the  class.
        /// 
        ~OutlookSession() {
            Dispose(false);
        }
    }
}
