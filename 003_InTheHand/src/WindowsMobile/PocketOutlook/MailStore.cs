/*
 * Opens the device's MAPI session and sorts its message stores into one SMS account and a
 * collection of email accounts. The constructor does all the work. When the MAPI library file
 * exists, it initializes MAPI, logs on, walks the store table row by row and opens each store it
 * keeps. Otherwise the session stays null and the account collection stays empty. Dispose releases
 * the accounts, logs off and releases the session.
 */
using System;
using System.IO;
using InTheHand.Runtime.InteropServices;
using InTheHand.Runtime;
using InTheHand.MAPI;

namespace InTheHand.WindowsMobile.PocketOutlook
{
	internal class MailStore : IDisposable
	{
		bool disposed = false;
		internal IMAPISession session;
		private SmsAccount smsAccount;
		private EmailAccountCollection emailAccountCollection;

		public MailStore()
		{
			// Created before the library check, so EmailAccounts is never null, even without MAPI.
			emailAccountCollection = new EmailAccountCollection();

			if (File.Exists(@"\Windows\cemapi.dll"))
			{
				IntPtr p;
				int hr = NativeMethods.MAPIInitialize(IntPtr.Zero);
				// Each failing HRESULT is thrown at once, before any later call runs.
				Marshal2.ThrowExceptionForHR(hr);

				hr = NativeMethods.MAPILogonEx(0, IntPtr.Zero, IntPtr.Zero, IntPtr.Zero, out p);
				Marshal2.ThrowExceptionForHR(hr);

				this.session = (IMAPISession)Marshal2.GetTypedObjectForIUnknown(
					p,
					typeof(IMAPISession));

				IntPtr vTable;
				session.GetMsgStoresTable(0, out vTable);
				
				IMAPITable table = (IMAPITable)Marshal2.GetTypedObjectForIUnknown(
					vTable,
					typeof(IMAPITable));

				// The first element, 2, is the column count; the two columns come back as row[0],
				// the entry id bytes, and row[1], the display name.
				table.SetColumns(new uint[]{2, 
                                            0x0FFF0102,
                                            0x3001001F}, 0);
				PropertyValue[] row = MAPIUtilities.GetSingleRow(table);
				while (row.Length > 0)
				{
					byte[] entryId = (byte[])row[0].Value;
					string displayName = row[1].Value.ToString();

					// "SMS" becomes the SMS account, "MMS" is skipped, and every other store
					// becomes an email account in table order, so EmailAccounts[0] is the first
					// such store.
					if (displayName.CompareTo("SMS") != 0 && displayName.CompareTo("MMS") != 0)
					{
						IntPtr accountP;
						session.OpenMsgStore(0, entryId.Length, entryId, 0, 0, out accountP);
						
						IMAPIProp prop = (IMAPIProp)Marshal2.GetTypedObjectForIUnknown(
										accountP,
										typeof(IMAPIProp));
						emailAccountCollection.Add(new EmailAccount(prop));
					}
					else if (displayName.CompareTo("SMS") == 0)
					{
						IntPtr accountP;
						session.OpenMsgStore(0, entryId.Length, entryId, 0, 0, out accountP);
						IMAPIProp prop = (IMAPIProp)Marshal2.GetTypedObjectForIUnknown(
							accountP,
							typeof(IMAPIProp));
						smsAccount = new SmsAccount(prop);
					}

					row = MAPIUtilities.GetSingleRow(table);
				}
				Marshal2.ReleaseComObject(table);
			}
		}

		public SmsAccount SmsAccount
		{
			get
			{
				return smsAccount;
			}
		}

		public EmailAccountCollection EmailAccounts
		{
			get
			{
				return emailAccountCollection;
			}
		}

		/// <summary>
		/// Throws on a second call. Managed accounts are disposed only when disposing is true, but
		/// the session is logged off and released on both paths, including from the finalizer.
		/// </summary>
		protected internal virtual void Dispose(bool disposing)
		{
			if (disposed)
				throw new ObjectDisposedException("MailStore", "MailStore is already disposed");

			disposed=true;
            if (disposing)
            {
                if (smsAccount != null) smsAccount.Dispose();
                emailAccountCollection.Dispose();
            }
            if (session != null)
            {
                if (session.GetHashCode() != 0)
                {
                    session.Logoff(0, 0, 0);
                    Marshal2.ReleaseComObject(session);
                }
                session = null;
            }
        }

		#region IDisposable Members

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		#endregion

		~MailStore()
		{
			Dispose(false);
		}
	}
}
