using System;
using InTheHand.MAPI;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// The base of SMS and e-mail messages: the native message while it is open, and the id of the
    /// stored message it was loaded from.
    /// </summary>
    public abstract class Message {
        private const uint PropertyEntryId = 0x0FFF0102;
        internal IMessage message;
        internal CreationType creationType = CreationType.New;
        private ItemId itemId;

        internal Message() {
        }

        internal Message(ItemId id) {
            this.itemId = id;
        }

        public ItemId ItemId {
            get { return itemId; }
        }

        internal void RemoveId() {
            itemId = null;
        }

        internal void OpenNativeMessage() {
            int type;
            IntPtr ptr;
            MAPIUtilities.MessageStore.session.OpenEntry(itemId.mapiId.Length, itemId.mapiId, 0, 0, out type, out ptr);
            message = (IMessage)Marshal2.GetTypedObjectForIUnknown(ptr, typeof(IMessage));
        }

        internal void CreateNativeMessage(IMAPIFolder folder) {
            IntPtr ptr;
            folder.CreateMessage(0, 0, out ptr);
            message = (IMessage)Marshal2.GetTypedObjectForIUnknown(ptr, typeof(IMessage));
        }

        /// <summary>
        /// Takes the id as the store has it for the open message.
        /// </summary>
        internal void CacheProperties() {
            itemId = new ItemId((byte[])MAPIUtilities.GetSingleProperty(message, PropertyEntryId));
        }

        internal void CloseNativeMessage() {
            if (message != null) {
                Marshal2.ReleaseComObject(message);
                message = null;
            }
        }

        /// <summary>
        /// Writes the recipients into the open native message, for messages sent through MAPI.
        /// </summary>
        internal virtual void SyncRecipients() {
        }
    }
}
