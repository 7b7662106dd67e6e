/*
 * Wraps MAPI property, container and folder interfaces around a COM object by passing each call's
 * arguments to Invoke with a fixed number that selects the interface method. Out parameters are
 * passed as pinned GCHandles. Their targets are read back after the call. Every handle is freed in
 * a finally block, so pins are released even when Invoke throws. IMAPIContainer and IMAPIFolder
 * inherit these calls and add table, message and folder operations. Some results come back as raw
 * pointers for the caller to wrap; others are wrapped here.
 */
using System;
using System.Runtime.InteropServices;

namespace InTheHand.MAPI
{
    #region IMAPIProp
    internal class IMAPIProp : InTheHand.Runtime.InteropServices.ComObject
    {
        #region Methods
        /// <summary>
        /// Fills lpcValues with the count and lppPropArray with the native value array for the tags
        /// given. lpPropTagArray is passed as it is, so its first element must be the tag count, as
        /// EmailMessage builds it. The caller owns the returned array and releases it with
        /// MAPIFreeBuffer.
        /// </summary>
        public void GetProps(uint[] lpPropTagArray, uint ulFlags, out uint lpcValues, out IntPtr lppPropArray)
        {
            // Pinning keeps the tag array and both out slots at fixed addresses for the whole
            // native call.
            GCHandle pPropTagArray = GCHandle.Alloc(lpPropTagArray, GCHandleType.Pinned);
            GCHandle cValues = GCHandle.Alloc((uint)0, GCHandleType.Pinned);
            GCHandle pPropArray = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);
            try
            {
                // 20 (0x14) selects GetProps here; each wrapper passes its own fixed number, and
                // these numbers must line up with the native interface's method order.
                Invoke(20/*x14*/, new object[] { pPropTagArray, ulFlags, cValues, pPropArray });
                // The out values are only meaningful once Invoke has returned, so they are copied
                // out before the handles are freed.
                lpcValues = (uint)cValues.Target;
                lppPropArray = (IntPtr)pPropArray.Target;
            }
            finally
            {
                pPropTagArray.Free();
                cValues.Free();
                pPropArray.Free();
            }
        }

        /// <summary>
        /// Returns the opened property's interface as a raw pointer, left as IntPtr.Zero when
        /// nothing is written; ParseMime wraps it as an IStream.
        /// </summary>
        public void OpenProperty(uint ulPropTag, uint lpiid, uint ulInterfaceOptions, uint ulFlags, out IntPtr lppUnk)
        {
            GCHandle pUnk = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);

            try
            {
                Invoke(28/*x1c*/, new object[] { ulPropTag, lpiid, ulInterfaceOptions, ulFlags, pUnk });
                lppUnk = (IntPtr)pUnk.Target;
            }
            finally
            {
                pUnk.Free();
            }
        }

        /// <summary>
        /// The array pointer is passed straight through, and the caller keeps ownership of
        /// lpPropArray.
        /// </summary>
        public void SetProps(uint cValues, IntPtr lpPropArray, /*__out_opt LPSPropProblemArray FAR * lppProblems*/int lppProblems)
        {
            Invoke(32/*x20*/, new object[] { cValues, lpPropArray, lppProblems });
        }

        /// <summary>
        /// Pins the id array for the call and releases the pin afterwards, whether or not Invoke
        /// succeeds.
        /// </summary>
        public void DeleteProps(uint[] propids, int lppProblems)
        {
            GCHandle pPropids = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(propids);
            try
            {
                Invoke(36, new object[] { pPropids, 0 });
            }
            finally
            {
                pPropids.Free();
            }
        }
        #endregion
    }
    #endregion

    #region IMAPIContainer
    /// <summary>
    /// Adds table access to the property calls, using Invoke numbers beyond those of IMAPIProp's
    /// methods.
    /// </summary>
    internal class IMAPIContainer : IMAPIProp
    {
        #region Methods
        /// <summary>
        /// Gives the contents table back as a raw pointer; MessageFolder wraps it as an IMAPITable.
        /// </summary>
        public void GetContentsTable(uint ulFlags, out IntPtr lppTable)
        {
            GCHandle pTable = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);
            try
            {
                Invoke(56, new object[] {ulFlags, pTable});
                lppTable = (IntPtr)pTable.Target;
            }
            finally
            {
                pTable.Free();
            }
        }

        /// <summary>
        /// Unlike GetContentsTable, this wraps the returned pointer as an IMAPITable before the
        /// handle is freed.
        /// </summary>
        public void GetHierarchyTable(uint ulFlags, out IMAPITable lppTable)
        {
            GCHandle pTable = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);
            try
            {
                Invoke(60, new object[] {ulFlags, pTable});
                lppTable = (IMAPITable)InTheHand.Runtime.InteropServices.Marshal2.GetTypedObjectForIUnknown((IntPtr)pTable.Target, typeof(IMAPITable));
            }
            finally
            {
                pTable.Free();
            }
        }
        #endregion
    }
    #endregion

    #region IMAPIFolder
    /// <summary>
    /// Folder operations pass message and entry id lists as pinned byte arrays and pass destination
    /// folders by their GetHashCode value.
    /// </summary>
    internal class IMAPIFolder : IMAPIContainer
    {
        #region Methods
        /// <summary>
        /// Returns the new message as a raw pointer for the caller to wrap.
        /// </summary>
        public void CreateMessage(int iid, uint flags, out IntPtr lppMessage)									
		{
			GCHandle pMessage = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);
            try
            {
			    Invoke(76, new object[] {iid, flags, pMessage});
				lppMessage = (IntPtr)pMessage.Target;
			}
			finally
			{
				pMessage.Free();
			}
		}

        /// <summary>
        /// lpMsgList is pinned as raw bytes and only its address reaches the call.
        /// </summary>
        public void CopyMessages(byte[] lpMsgList, /*LPCIID*/int lpInterface,
            IMAPIFolder lpDestFolder, uint ulUIParam, /*LPMAPIPROGRESS*/int lpProgress, uint ulFlags)
		{
			GCHandle pMsgList = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(lpMsgList);
			try
			{
				Invoke(80, new object[]{pMsgList, 0, lpDestFolder.GetHashCode(), ulUIParam, 0, ulFlags});
			}
			finally
			{
                pMsgList.Free();
			}
		}

        public void DeleteMessages(byte[] lpMsgList, uint ulUIParam, /*LPMAPIPROGRESS*/int lpProgress, uint ulFlags)
		{	
			GCHandle pMsgList = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(lpMsgList);
			try
			{
				Invoke(84, new object[]{pMsgList, 0, 0, ulFlags});
			}
			finally
			{
                pMsgList.Free();
            }
        }

        /// <summary>
        /// Sets lppFolder to null when no folder pointer comes back and otherwise wraps the pointer
        /// as an IMAPIFolder.
        /// </summary>
        public void CreateFolder(uint ulFolderType, string lpszFolderName, /*LPTSTR lpszFolderComment*/int lpszFolderComment, 
            /*LPCIID lpInterface*/int lpInterface, uint ulFlags, out IMAPIFolder lppFolder)
		{
			GCHandle pFolder = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(IntPtr.Zero);
            try
			{
				Invoke(
					88,
					new object[]{ulFolderType,
									lpszFolderName,
									lpszFolderComment,
									lpInterface,
									ulFlags,
									pFolder});
				
				lppFolder = null;
				IntPtr f = (IntPtr)pFolder.Target;
				if (f != IntPtr.Zero)
					lppFolder = (IMAPIFolder)InTheHand.Runtime.InteropServices.Marshal2.GetTypedObjectForIUnknown(f, typeof(IMAPIFolder));
			}
			finally
            {
                pFolder.Free();
            }
        }

        /// <summary>
        /// cbEntryID must give the byte count of lpEntryID, because only the pinned address of the
        /// bytes is passed.
        /// </summary>
        public void CopyFolder(uint cbEntryID, byte[] lpEntryID, /*LPCIID*/int lpInterface,
            /*LPMAPIFOLDER*/IMAPIFolder lpDestFolder, /*LPTSTR*/int lpszNewFolderName, uint ulUIParam, /*LPMAPIPROGRESS*/int lpProgress, uint ulFlags)
		{			
			GCHandle pEntryId = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(lpEntryID);
			try
			{
				Invoke(92, new object[]{cbEntryID, pEntryId, lpInterface, lpDestFolder.GetHashCode(), lpszNewFolderName, 0, 0, ulFlags});
			}
			finally
            {
                pEntryId.Free();
            }
        }

        /// <summary>
        /// Entry id handling matches CopyFolder: the bytes are pinned, and only their address and
        /// cbEntryID reach the call.
        /// </summary>
        public void DeleteFolder(uint cbEntryID, byte[] lpEntryID, uint ulUIParam, /*LPMAPIPROGRESS*/int lpProgress, uint ulFlags)
		{
			GCHandle pEntryId = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(lpEntryID);
			try
			{
				Invoke(96, new object[]{cbEntryID, pEntryId, 0, 0, ulFlags});
			}
			finally
            {
                pEntryId.Free();
            }
        }

		
		/// <summary>
		/// No buffers are involved, so the arguments go to Invoke directly with nothing to pin or
		/// free.
		/// </summary>
		public void EmptyFolder(uint ulUIParam, /*LPMAPIPROGRESS*/int lpProgress, uint ulFlags)
		{
            Invoke(116, new object[] { ulUIParam, lpProgress, ulFlags });
		}

        #endregion
    }
    #endregion
}
