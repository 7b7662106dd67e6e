/*
 * Keeps one lazily created MailStore shared by the message classes, with a reference count. When
 * the count returns to zero the store is disposed and cleared. The helpers read or write a single
 * property and read a single table row through native MAPI buffers. Each helper frees the buffer
 * it receives or allocates in a finally block, so values are copied into managed objects before it
 * returns. The MessageStore getter creates the store without changing the count.
 */
using System;
using System.Runtime.InteropServices;
using InTheHand.MAPI;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// The shared MAPI message store, counted like the Pocket Outlook store, and the property and
    /// row helpers over native MAPI buffers.
    /// </summary>
    internal static class MAPIUtilities {
        /// <summary>
        /// The body tag holds the property id 0x1000 in its high word and the type 0x001F in its
        /// low word.
        /// </summary>
        private const uint PropertyBody = 0x1000001F;
        private static MailStore messageStore;
        private static int mailStoreRefCount;

        internal static MailStore MessageStore {
            get {
                if (messageStore == null) {
                    messageStore = new MailStore();
                }
                return messageStore;
            }
        }

        internal static void IncrementStaticMailStoreRefCount() {
            mailStoreRefCount++;
            if (messageStore == null) {
                messageStore = new MailStore();
            }
        }

        internal static void DecrementStaticMailStoreRefCount() {
            mailStoreRefCount--;
            // Disposal happens only when the count reaches exactly zero; after two increments, the
            // first decrement leaves 1 and keeps the store open.
            if (mailStoreRefCount == 0 && messageStore != null) {
                messageStore.Dispose();
                messageStore = null;
            }
        }

        internal static object GetSingleProperty(IMAPIProp prop, uint tag) {
            uint count;
            IntPtr values;
            // The tag array begins with its own count, so {1, tag} requests exactly one property,
            // and only the first slot of the result is read.
            prop.GetProps(new uint[] { 1, tag }, 0, out count, out values);
            try {
                // Value is copied out before MAPIFreeBuffer releases the native array.
                return PropertyValue.FromHGlobal(values).Value;
            }
            finally {
                NativeMethods.MAPIFreeBuffer(values);
            }
        }

        internal static void SetSingleProperty(IMAPIProp prop, uint tag, object value) {
            // 16 bytes is one property slot, with the tag at offset 0 and the value starting at
            // offset 8.
            IntPtr buffer = NativeMethods.AllocMapi(16);
            try {
                new PropertyValue(tag, value).ToHGlobal(buffer);
                prop.SetProps(1, buffer, 0);
            }
            finally {
                NativeMethods.MAPIFreeBuffer(buffer);
            }
        }

        /// <summary>
        /// Reads the next row of the table; an empty array marks its end. A row set holds its
        /// count, then rows of 12 bytes: padding, value count and a pointer to the values.
        /// </summary>
        internal static PropertyValue[] GetSingleRow(IMAPITable table) {
            IntPtr rows;
            // One row is requested per call; a returned count of 0 means no rows remain.
            table.QueryRows(1, 0, out rows);
            try {
                if (Marshal.ReadInt32(rows) == 0) {
                    return new PropertyValue[0];
                }
                // Each value slot is 16 bytes, so value i starts at values + 16 * i, and the third
                // value starts at +32.
                PropertyValue[] row = new PropertyValue[Marshal.ReadInt32(rows, 8)];
                IntPtr values = Marshal2.ReadIntPtr(rows, 12);
                for (int i = 0; i < row.Length; i++) {
                    row[i] = PropertyValue.FromHGlobal(new IntPtr(values.ToInt64() + i * 16));
                }
                return row;
            }
            finally {
                // The row set is freed on both the empty path and the filled path, after its
                // values have been copied out.
                NativeMethods.FreeProws(rows);
            }
        }

        internal static string GetMessageBody(IMessage message) {
            return (string)GetSingleProperty(message, PropertyBody);
        }

        internal static void SetMessageBody(IMessage message, string body) {
            SetSingleProperty(message, PropertyBody, body);
        }

        internal static void ThrowCorrectSmsException(int result) {
            // This method never returns normally. The result is shown as eight hex digits, so 255
            // appears as 000000FF.
            throw new PocketOutlookException("The SMS could not be sent (error 0x" + result.ToString("X8") + ").");
        }
    }
}
