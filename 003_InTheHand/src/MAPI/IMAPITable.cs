using System;
using System.Runtime.InteropServices;

namespace InTheHand.MAPI
{
    internal class IMAPITable : InTheHand.Runtime.InteropServices.ComObject
    {
        /// <summary>
        /// The tag array starts with its own count, for example {2, tagA, tagB}.
        /// </summary>
        public void SetColumns(uint[] lpPropTagArray, uint ulFlags)
        {
            GCHandle pPropTagArray = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(lpPropTagArray);
            try
            {
                Invoke(28, new object[] { pPropTagArray, ulFlags });
            }
            finally
            {
                pPropTagArray.Free();
            }
        }

        /// <summary>
        /// The caller owns the row set and frees it with FreeProws.
        /// </summary>
        public void QueryRows(int lRowCount, uint ulFlags, out IntPtr lppRows)
        {
            GCHandle pRows = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                Invoke(76, new object[] { lRowCount, ulFlags, pRows });
                lppRows = (IntPtr)pRows.Target;
            }
            finally
            {
                pRows.Free();
            }
        }
    }
}
