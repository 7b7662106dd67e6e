using System;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// Provides a container or root class for controlling access to your device's PIM information.
    /// </summary>
    /// <remarks>
    /// The <see cref="OutlookSession"/> class provides easy access to all Email, SMS, 
    /// Appointment, Contact, and Task messages. Once you have an OutlookSession object,
    /// you can access the various folders and collections that are provided by MAPI and Pocket Outlook.
    /// </remarks>
    public class OutlookSession : IDisposable {
        private bool disposed = false;   // Flag: Has Dispose already been called?

        /// <summary>
        /// Initializes a new instance of the <see cref="OutlookSession"/> class.
        /// </summary>
        public OutlookSession() {
            // Each session holds one reference on the shared MAPI store and one on the shared POOM
            // store. Dispose releases both.
            MAPIUtilities.IncrementStaticMailStoreRefCount();
            Utilities.IncrementStaticPoomStoreRefCount();
        }

        /// <summary>
        /// Gets access to the <see cref="EmailAccountCollection"/> through the current <see cref="OutlookSession"/>.
        /// </summary>
        public EmailAccountCollection EmailAccounts {
            // These properties go through the shared static stores, so every session sees the same
            // objects.
            get {
                return MAPIUtilities.MessageStore.EmailAccounts;
            }
        }

        /// <summary>
        /// Gets access to the <see cref="SmsAccount"/> through the current <see cref="OutlookSession"/>.
        /// </summary>
        public SmsAccount SmsAccount {
            get {
                return MAPIUtilities.MessageStore.SmsAccount;
            }
        }

        /// <summary>
        /// Gets access to the <see cref="AppointmentFolder"/> through the current <see cref="OutlookSession"/>.
        /// </summary>
        public AppointmentFolder Appointments {
            get {
                return Utilities.PoomStore.Appointments;
            }
        }

        /// <summary>
        /// Gets access to the <see cref="ContactFolder"/> through the current <see cref="OutlookSession"/>.
        /// </summary>
        public ContactFolder Contacts {
            get {
                return Utilities.PoomStore.Contacts;
            }
        }

        /// <summary>
        /// Gets access to the <see cref="TaskFolder"/> through the current <see cref="OutlookSession"/>.
        /// </summary>
        public TaskFolder Tasks {
            get {
                return Utilities.PoomStore.Tasks;
            }
        }

        /// <summary>
        /// Releases the unmanaged resources used by the OutlookSession and optionally releases the managed resources.
        /// </summary>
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

        /// <summary>
        /// Releases all resources used by the OutlookSession.
        /// </summary>
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="OutlookSession"/> class.
        /// </summary>
        ~OutlookSession() {
            Dispose(false);
        }
    }
}
