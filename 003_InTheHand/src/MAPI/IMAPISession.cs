/*
 * Wraps a native MAPI session by calling Invoke with a fixed slot offset for each method and
 * boxing its arguments. Byte arrays and out slots are passed as GCHandles so the native call can
 * read them or write into them. After the call each out value is read back from its handle's
 * Target. Every handle is freed in a finally block, so none is left allocated when Invoke throws.
 */
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;

namespace InTheHand.MAPI
{
    /// <summary>
    /// Entry ids are passed with their byte count; out values come back through the handles.
    /// </summary>
    internal class IMAPISession : ComObject
    {
        public void GetMsgStoresTable(uint ulFlags, out IntPtr lppTable)
        {
            GCHandle pTable = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                Invoke(16, new object[] { ulFlags, pTable });
                // Target is read only after Invoke returns, since the native call fills the slot
                // the handle refers to.
                lppTable = (IntPtr)pTable.Target;
            }
            finally
            {
                pTable.Free();
            }
        }

        public void OpenMsgStore(uint ulUIParam, int cbEntryID, byte[] lpEntryID, int lpInterface, uint ulFlags, out IntPtr lppMDB)
        {
            GCHandle pEntryID = GCHandleHelper.Alloc(lpEntryID);
            GCHandle pMDB = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                Invoke(20, new object[] { ulUIParam, cbEntryID, pEntryID, lpInterface, ulFlags, pMDB });
                lppMDB = (IntPtr)pMDB.Target;
            }
            finally
            {
                pEntryID.Free();
                pMDB.Free();
            }
        }

        /// <summary>
        /// Account.Drafts and Message.OpenNativeMessage call this with the array's Length,
        /// interface 0 and flags 0, and wrap the returned pointer as IMAPIFolder or IMessage.
        /// </summary>
        public void OpenEntry(int cbEntryID, byte[] lpEntryID, int lpInterface, int ulFlags, out int lpulObjType, out IntPtr lppUnk)
        {
            GCHandle pEntryID = GCHandleHelper.Alloc(lpEntryID);
            GCHandle pObjType = GCHandleHelper.Alloc(0);
            GCHandle pUnk = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                Invoke(36, new object[] { cbEntryID, pEntryID, lpInterface, ulFlags, pObjType, pUnk });
                // Each Target is unboxed to the type its handle was created with, int or IntPtr;
                // any other cast would throw InvalidCastException.
                lpulObjType = (int)pObjType.Target;
                lppUnk = (IntPtr)pUnk.Target;
            }
            finally
            {
                pEntryID.Free();
                pObjType.Free();
                pUnk.Free();
            }
        }

        /// <summary>
        /// lpulResult is nonzero when both ids name the same object.
        /// </summary>
        public void CompareEntryIDs(int cbEntryID1, byte[] lpEntryID1, int cbEntryID2, byte[] lpEntryID2, int ulFlags, out int lpulResult)
        {
            GCHandle pEntryID1 = GCHandleHelper.Alloc(lpEntryID1);
            GCHandle pEntryID2 = GCHandleHelper.Alloc(lpEntryID2);
            GCHandle pResult = GCHandleHelper.Alloc(0);
            try
            {
                Invoke(40, new object[] { cbEntryID1, pEntryID1, cbEntryID2, pEntryID2, ulFlags, pResult });
                lpulResult = (int)pResult.Target;
            }
            finally
            {
                pEntryID1.Free();
                pEntryID2.Free();
                pResult.Free();
            }
        }

        /// <summary>
        /// Logoff returns no values, so no handles are needed.
        /// </summary>
        public void Logoff(uint ulUIParam, uint ulFlags, uint ulReserved)
        {
            Invoke(68, new object[] { ulUIParam, ulFlags, ulReserved });
        }
    }
}
