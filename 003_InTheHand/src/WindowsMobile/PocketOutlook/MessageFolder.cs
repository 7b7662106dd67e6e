/*
 * Wraps a MAPI folder together with its contents table, which the constructor opens at once, and
 * releases both COM objects on dispose.
 */
using System;
using InTheHand.Runtime.InteropServices;
using InTheHand.MAPI;

namespace InTheHand.WindowsMobile.PocketOutlook
{
	internal abstract class MessageFolder : IDisposable
	{
		internal Account account;
		internal IMAPIFolder folder;
		internal IMAPITable contents;

		/// <summary>
		/// Reads the folder's entry id afresh on each access and returns a new ItemId, so results
		/// must be compared with == rather than by reference.
		/// </summary>
		public ItemId ItemId
		{
			get
			{
				return new ItemId((byte[])MAPIUtilities.GetSingleProperty(folder, 0x0FFF0102));
			}
		}

		internal MessageFolder(Account parentAccount, IMAPIFolder folder)
		{
			this.folder = folder;
			
			IntPtr table;
			this.folder.GetContentsTable(0, out table);

			contents = (IMAPITable)Marshal2.GetTypedObjectForIUnknown(
					table,
					typeof(IMAPITable));
			this.account = parentAccount;
		}

		
		
		/// <summary>
		/// Each field is nulled after release, so a second call does nothing.
		/// </summary>
		protected void Dispose(bool disposing)
		{
			if (folder != null)
			{
				Marshal2.ReleaseComObject(folder);
				folder=null;
			}
			if (contents != null)
			{
				Marshal2.ReleaseComObject(contents);
				contents = null;
			}
		}

		#region IDisposable Members

		void IDisposable.Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion

		~MessageFolder()
		{
			Dispose(false);
		}
	}
}
