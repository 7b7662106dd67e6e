/*
 * Shares one Pocket Outlook application object among items. PoomStore logs on in its constructor,
 * and in Dispose it logs off and releases the app. Utilities creates the store lazily and disposes
 * it when the reference count drops back to zero. PimItem.addedRefCount drives the increments and
 * decrements, with at most one reference per item. PoomStore hands out folders, and items by type
 * or Oid, each from a new native call.
 */
using System;
using InTheHand.PimStore;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// The shared Pocket Outlook store. It is logged on when the first reference is taken and
    /// logged off when the last is released; a caller that reads PoomStore with no reference
    /// held opens it too.
    /// </summary>
    internal static class Utilities {
        private static PoomStore poomStore;
        private static int poomStoreRefCount;

        /// <summary>
        /// Reading this property leaves the count unchanged.
        /// </summary>
        internal static PoomStore PoomStore {
            get {
                if (poomStore == null) {
                    poomStore = new PoomStore();
                }
                return poomStore;
            }
        }

        /// <summary>
        /// If no reader has opened the store, the first increment opens it; later increments only
        /// add to the count.
        /// </summary>
        internal static void IncrementStaticPoomStoreRefCount() {
            poomStoreRefCount++;
            if (poomStore == null) {
                poomStore = new PoomStore();
            }
        }

        internal static void DecrementStaticPoomStoreRefCount() {
            poomStoreRefCount--;
            // When the count goes from 1 to 0 the store is disposed and cleared, so the next
            // access logs on again.
            if (poomStoreRefCount == 0 && poomStore != null) {
                poomStore.Dispose();
                poomStore = null;
            }
        }

        /// <summary>
        /// Windows Mobile 5 and later.
        /// </summary>
        internal static bool IsMagneto {
            // Any major version of 5 or higher returns true, and 4.x returns false.
            get { return Environment.OSVersion.Version.Major >= 5; }
        }
    }

    internal class PoomStore : IDisposable {
        private IPOutlookApp app;

        public PoomStore() {
            app = new IPOutlookApp();
            // The app is logged on once here, before any folder or item request is made.
            app.Logon(IntPtr.Zero);
        }

        public AppointmentFolder Appointments {
            get { return new AppointmentFolder(GetDefaultFolder(FolderType.Appointment)); }
        }

        public ContactFolder Contacts {
            get { return new ContactFolder(GetDefaultFolder(FolderType.Contact)); }
        }

        public TaskFolder Tasks {
            get { return new TaskFolder(GetDefaultFolder(FolderType.Task)); }
        }

        private IFolder GetDefaultFolder(FolderType type) {
            IFolder folder;
            // The FolderType value is passed as the native folder number; Contact, for example, is
            // 10.
            app.GetDefaultFolder(type, out folder);
            return folder;
        }

        public object CreateItem(ItemType type) {
            object item;
            app.CreateItem(type, out item);
            return item;
        }

        public object GetItemFromOid(int oid) {
            object item;
            app.GetItemFromOid(oid, out item);
            return item;
        }

        public void Dispose() {
            // Logoff runs before the release because it needs the live object.
            app.Logoff();
            Marshal2.ReleaseComObject(app);
        }
    }
}
