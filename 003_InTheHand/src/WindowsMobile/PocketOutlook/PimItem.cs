using System;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// The base of Pocket Outlook items. An item that sets addedRefCount holds a reference on the
    /// shared store until it is disposed.
    /// </summary>
    public abstract class PimItem : IDisposable {
        internal bool isAdded = true;
        private bool holdsStore;

        internal PimItem() {
        }

        internal PimItem(Folder folder) {
        }

        internal bool addedRefCount {
            get { return holdsStore; }
            set {
                if (value && !holdsStore) Utilities.IncrementStaticPoomStoreRefCount();
                if (!value && holdsStore) Utilities.DecrementStaticPoomStoreRefCount();
                holdsStore = value;
            }
        }

        /// <summary>
        /// Identifies the item in the store; a new item has one once it is saved.
        /// </summary>
        public ItemId ItemId {
            get { return new ItemId(GetOid()); }
        }

        internal abstract int GetOid();

        internal abstract void Display();

        /// <summary>
        /// Saves the item; each kind saves its own native item, nothing is left to do here.
        /// </summary>
        public virtual void Update() {
        }

        public abstract void Delete();

        protected virtual void Dispose(bool disposing) {
            addedRefCount = false;
        }

        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~PimItem() {
            Dispose(false);
        }
    }
}
