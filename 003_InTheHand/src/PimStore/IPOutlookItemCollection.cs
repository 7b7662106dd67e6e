using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;

namespace InTheHand.PimStore {
    internal class IPOutlookItemCollection : ComObject {
        public void get_Count(out int pnCount) {
            pnCount = (int)base.PropertyGet(32, VarEnum.VT_I4);
        }

        /// <summary>
        /// The native index starts at 1. The item comes back as a raw pointer for the caller to
        /// wrap in the interface of the folder's item type.
        /// </summary>
        public void Item(int iIndex, out IntPtr ppolItem) {
            GCHandle ppolItem__handle = GCHandleHelper.Alloc(IntPtr.Zero);
            try {
                base.Invoke(44, new object[] { iIndex, ppolItem__handle });
                ppolItem = (IntPtr)ppolItem__handle.Target;
            }
            finally {
                ppolItem__handle.Free();
            }
        }

        public void Sort(string pwszProperty, bool fDescending) {
            base.Invoke(56, new object[] { pwszProperty, fDescending });
        }
    }
}
