/*
 * Adds message-level MAPI calls to the property wrapper: the attachment and recipient tables,
 * creating, opening and deleting attachments, changing recipients and submitting. As in the base
 * class, out values come back through pinned GCHandles that are read after Invoke and freed in
 * finally blocks.
 */
using System;
using System.Runtime.InteropServices;

namespace InTheHand.MAPI
{
    internal class IMessage : IMAPIProp
    {
        public void GetAttachmentTable(uint ulFlags, out IntPtr lppTable)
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

        public void OpenAttach(int ulAttachmentNum, IntPtr lpInterface, /*__in LPCIID*/ int ulFlags, out IntPtr lppAttach)
		{
			GCHandle pAtt = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);
            try
            {
				Invoke(60, new object[] {ulAttachmentNum, lpInterface, ulFlags, pAtt});
				lppAttach = (IntPtr)pAtt.Target;
			}
			finally
			{
				pAtt.Free();
			}
		}

        /// <summary>
        /// Returns both the new attachment number and the attachment pointer, each read from its
        /// own pinned slot.
        /// </summary>
        public void CreateAttach(/*__in_opt LPCIID*/int lpInterface, uint ulFlags, out int lpulAttachmentNum, out IntPtr lppAttach)
		{
			GCHandle pulAttachmentNum = GCHandle.Alloc(0, GCHandleType.Pinned);
			GCHandle pAttach = GCHandle.Alloc(IntPtr.Zero, GCHandleType.Pinned);
			try
			{
				Invoke(64, new object[] {lpInterface, ulFlags, pulAttachmentNum, pAttach});
				lpulAttachmentNum = (int)pulAttachmentNum.Target;
				lppAttach = (IntPtr)pAttach.Target;
			}
			finally
			{
				pulAttachmentNum.Free();
				pAttach.Free();
			}
		}

        public void DeleteAttach(int ulAttachmentNum, uint ulUIParam, /*__in_opt LPMAPIPROGRESS*/IntPtr lpProgress, uint ulFlags)
		{
			Invoke(68, new object[] {ulAttachmentNum, ulUIParam, lpProgress, ulFlags});
		}

        /// <summary>
        /// Returns the HRESULT instead of failing on it, so PopulateRecipients can treat one
        /// specific code as meaning there are no recipients. lppTable is read whatever the result.
        /// </summary>
        public int GetRecipientTable(uint ulFlags, out IntPtr lppTable)
		{
			GCHandle pTable = InTheHand.Runtime.InteropServices.GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
				int result = this.InvokePreserveSig(72, new object[] {ulFlags, pTable});
				lppTable = (IntPtr)pTable.Target;
                return result;
            }
            finally
            {
                pTable.Free();
            }
        }

        /// <summary>
        /// lpMods is a native list that the caller builds and frees; SyncRecipients passes its
        /// buffer here.
        /// </summary>
        public void ModifyRecipients(uint ulFlags, /*__in ADRLIST **/IntPtr lpMods)
		{
			Invoke(76, new object[]{ulFlags, lpMods});
		}

        /// <summary>
        /// EmailMessage.Send calls this after every property is written and closes the message
        /// right afterwards.
        /// </summary>
        public void SubmitMessage(uint flags)
		{
		Invoke(80, new object[]{flags});
		}

    }
}
