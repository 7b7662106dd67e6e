/*
 * Represents an outgoing or stored email over a native MAPI message and caches its subject,
 * importance, sensitivity, body and To/CC recipients in fields. Loading an existing item opens the
 * message and reads recipients from the recipient table. On OS major versions above 4 it also
 * reads them from the MIME To and CC headers. It then reads the remaining properties with one
 * GetProps call and closes the message. Send reverses this: it writes recipients and properties
 * back, submits and closes the message, then drops the item id.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Text;
using System.Runtime.InteropServices;
using System.IO;
using InTheHand.MAPI;
using InTheHand.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices.ComTypes;

namespace InTheHand.WindowsMobile.PocketOutlook
{
	public class EmailMessage : Message
	{
		private RecipientCollection bccRecipients;
		private RecipientCollection ccRecipients;
		private EmailMessageFolder parentFolder;
		private RecipientCollection toRecipients;

		private string bodyText = "";

		Importance importance = Importance.Normal;
		Sensitivity sensitivity = Sensitivity.Normal;
		string subject = "";

		private const uint PropertyImportance = 0x00170003;
		private const uint PropertySensitivity = 0x00360003;
		private const uint PropertySubject = 0x0037001F;
		private const uint PropertyMessageFlags = 0x0E070003;
		private const uint PropertyMessageStatus = 0x0E170003;
		private const uint PropertyContent = 0x81030102;

		/// <summary>
		/// The parent defaults to the first account's Drafts folder, so the store must hold at
		/// least one email account.
		/// </summary>
		public EmailMessage()
		{
			parentFolder = MAPIUtilities.MessageStore.EmailAccounts[0].Drafts;
		}

		internal EmailMessage(ItemId id) : this(id, MAPIUtilities.MessageStore.EmailAccounts[0].Drafts)
		{
		}

		internal EmailMessage(ItemId id, EmailMessageFolder parent) : base(id)
		{
			// Marks the instance as loaded from an id; the native message stays open only until
			// the end of this constructor.
			creationType = CreationType.FromItemId;

			//Open the message
			OpenNativeMessage();
			//Cache the properties
			CacheProperties();

			//Get parent folder, will need this when send it
			this.parentFolder = parent;

			//Populate Recipients
			this.toRecipients = new RecipientCollection(this, RecipientCollectionType.To);
			this.ccRecipients = new RecipientCollection(this, RecipientCollectionType.Cc);
			this.bccRecipients = new RecipientCollection(this, RecipientCollectionType.Bcc);
			// Runs after the collections exist, because it adds through To and CC.
			PopulateRecipients();

			//get Body of the messages
			bodyText = MAPIUtilities.GetMessageBody(message);

			// MIME parsing adds to the same To and CC collections that PopulateRecipients has
			// already filled.
			if (Environment.OSVersion.Version.Major > 4) ParseMime();

			//Other properties
			uint propertyCount;
			IntPtr prop;
			// The first element, 3, is the count of tags that follow, as GetProps expects at the
			// start of its tag array.
			message.GetProps(new uint[]{3,
										PropertySubject,
										PropertyImportance,
										PropertySensitivity},
							0, out propertyCount, out prop);
			// Each returned value is 16 bytes wide and addresses are formed with ToInt32, so entry
			// 2 is read at prop + 32.
			for(int i=0;i<propertyCount;i++)
			{
				PropertyValue p = PropertyValue.FromHGlobal(
					(IntPtr)(prop.ToInt32() + i * 16));
				// A tag that is not matched leaves its field at the default set in the
				// declarations.
				switch (p.ID)
				{
					case PropertyImportance:
						importance = (Importance)p.Value;
						break;

					case PropertySubject:
					    subject = (string)p.Value;
						break;
					case PropertySensitivity:
						sensitivity = (Sensitivity)p.Value;
						break;
				}
			}

			// Frees the array GetProps returned, once every value has been copied out.
			NativeMethods.MAPIFreeBuffer(prop);
			//Close message
			CloseNativeMessage();
		}

		/// <summary>
		/// When no native message is open, a new one is created in the account's Drafts folder, or
		/// the existing one is reopened by id. The parent folder is then moved to that account's
		/// Drafts if it points anywhere else.
		/// </summary>
		public void Send(EmailAccount account)
		{			
			if (message == null)
			{
				//new message
				if (ItemId == null)
				{
					CreateNativeMessage(account.Drafts.folder);
					parentFolder = account.Drafts;
				}
				else OpenNativeMessage();
			}
			if (parentFolder.ItemId != account.Drafts.ItemId)
			{
				parentFolder = account.Drafts;
			}
			// Recipients are written before the other properties, and SubmitMessage comes last on
			// the still-open message.
			SyncRecipients();
			// 40 and 131072 are the flag and status values written on every send.
			MAPIUtilities.SetSingleProperty(message, PropertyMessageFlags, 40);
			MAPIUtilities.SetSingleProperty(message, PropertyMessageStatus, 131072);

			// The check reads the Subject property while the write uses the subject field; both
			// hold the same value.
			if (Subject != null)
			{
				MAPIUtilities.SetSingleProperty(message, PropertySubject, subject);
			}

			MAPIUtilities.SetMessageBody(message, bodyText);

			MAPIUtilities.SetSingleProperty(message, PropertyImportance, (int)importance);
			MAPIUtilities.SetSingleProperty(message, PropertySensitivity, (int)sensitivity);
			
			//Send message
			message.SubmitMessage(0);
			//Close message
			CloseNativeMessage();
			//remove message id
			RemoveId();
		}

		/// <summary>
		/// Sends the message from the specific account
		/// </summary>
		public void Send(string accountName)
		{
			// Looks up the account by name in the store's account collection and sends through it.
			Send(MAPIUtilities.MessageStore.EmailAccounts[accountName]);
		}

		/// <summary>
		/// Builds a native list in one MAPI buffer: a 4-byte count, then a 12-byte entry per
		/// recipient whose second and third words hold the type value and the recipient pointer
		/// from ToHGlobal. Only To and CC recipients are written. The whole buffer is released with
		/// FreeProws even if ModifyRecipients throws.
		/// </summary>
		internal override void SyncRecipients()
		{
			int rows = To.Count + CC.Count;
			// Reserves 76 bytes per row plus 4 for the leading count; two To recipients and one CC
			// recipient give 3 * 76 + 4 = 232 bytes.
			IntPtr rowsHandle = NativeMethods.AllocMapi(rows * 76 + 4);
			Marshal.WriteInt32(rowsHandle, rows);
			int i = 0;
			int type;
			foreach (Recipient r in toRecipients)
			{
				IntPtr recPtr = r.ToHGlobal(rowsHandle, RecipientCollectionType.To, out type, "SMTP");
				// For i = 1 the type goes at offset 20 and the pointer at 24. i keeps counting
				// across both loops, so CC entries follow the To entries.
				Marshal.WriteInt32(rowsHandle, 8 + (12 * i), type);
				//Write the pointer to the recipient in the array
				Marshal.WriteInt32(rowsHandle, 12 + (12 * i), recPtr.ToInt32());
				i++;
			}
			foreach (Recipient r in ccRecipients)
			{
				IntPtr recPtr = r.ToHGlobal(rowsHandle, RecipientCollectionType.Cc, out type, "SMTP");
				Marshal.WriteInt32(rowsHandle, 8 + (12 * i), type);
				//Write the pointer to the recipient in the array
				Marshal.WriteInt32(rowsHandle, 12 + (12 * i), recPtr.ToInt32());
				i++;
			}
			try
			{
				message.ModifyRecipients(
					2,
					rowsHandle);
			}
			finally
			{
				NativeMethods.FreeProws(rowsHandle);
			}
			return;
		}

		/// <summary>
		/// Reads the message's MIME content stream as ASCII lines. Recipients are added from lines
		/// that start exactly with "To: " or "CC: "; the match is case-sensitive, so "Cc: " is
		/// ignored. After a line starting with a tab and "charset", the next line is discarded and
		/// skipLine stops any further header matching.
		/// </summary>
		void ParseMime()
		{
			IntPtr streamPointer;
			message.OpenProperty(PropertyContent, 0, 0, 0, out streamPointer);

			// A zero pointer means the property could not be opened, and the recipients are left
			// as they were.
			if (streamPointer != IntPtr.Zero)
			{
				//get the mime stream
				IStream iStreamMime = (IStream)Marshal2.GetTypedObjectForIUnknown(
					streamPointer,
					typeof(IStream));

				ComStream csMime = new ComStream(iStreamMime);

				StreamReader sr = new StreamReader(csMime, Encoding.ASCII);
				string line = sr.ReadLine();
				bool skipLine = false;
				StringBuilder textMessage = new StringBuilder();
				while (line != null)
				{
					if (skipLine)
						textMessage.Append(line);
					else if (line.StartsWith("To: "))
					{
						string recipients = line.Remove(0,4);
						AddRecipients(toRecipients, recipients);
					}
					else if (line.StartsWith("CC: "))
					{
						string recipients = line.Remove(0,4);
						AddRecipients(ccRecipients,recipients);
					}
					else if (line.StartsWith("\tcharset"))
					{
						sr.ReadLine();
						skipLine = true;
					}

					line = sr.ReadLine();
				}
				// Closing the reader also closes the ComStream it wraps.
				sr.Close();
			}
		}

		/// <summary>
		/// Splits on ';' without trimming or dropping empty parts, so "a@x; b@y" gives "a@x" and "
		/// b@y", and a trailing ';' adds an empty recipient.
		/// </summary>
		static void AddRecipients(RecipientCollection rc, string recipients)
		{
			string[] recList = recipients.Split(';');
			foreach (string rec in recList)
			{
				rc.Add(new Recipient(rec));
			}
		}
		
		/// <summary>
		/// Reads rows one at a time until GetSingleRow returns an empty array. A row's name or
		/// address stays null when its column is missing. Rows whose type is neither To nor CC are
		/// not added, including type 0 when no type column was read.
		/// </summary>
		void PopulateRecipients()
		{
			IMAPITable rTable = null;
			//Get the recipient table
			IntPtr table;

			int retVal = message.GetRecipientTable(0,out table);
			// This one HRESULT means there is nothing to read and returns quietly; any other
			// failure code is thrown.
			if(retVal == unchecked((int)0x80040607))
				return;
			else
				Marshal2.ThrowExceptionForHR(retVal);

			rTable = (IMAPITable)Marshal2.GetTypedObjectForIUnknown(
					table,
					typeof(IMAPITable));

			if (rTable != null)
			{
				bool moreRows = true;
				while (moreRows)
				{
					PropertyValue[] row = MAPIUtilities.GetSingleRow(rTable);
					if (row.Length > 0)
					{
						string name=null, address=null;
						RecipientCollectionType recType=0;
						for (int i=0; i < row.Length; i++)
						{
							switch ((MessageProperty)row[i].ID)
							{
								case MessageProperty.RecipientType:
									recType = (RecipientCollectionType)row[i].Value;
									break;
								case MessageProperty.EmailAddress:
									address = row[i].Value.ToString();
									break;
								case MessageProperty.DisplayName:
									name = row[i].Value.ToString();
									break;
							}
						}
						Recipient rec = new Recipient(name, address);
						
						switch (recType)
						{
							case RecipientCollectionType.To:
								To.Add(rec);
								break;
							case RecipientCollectionType.Cc:
								CC.Add(rec);
								break;
						}
					}
					else
					{
						moreRows = false;
					}
				}
			}
		}

		public string Subject
		{
			get
			{
				return subject;
			}
			set
			{
				subject = value;
			}
		}

		/// <summary>
		/// Created on first use for new messages, while the loading constructor creates it up
		/// front.
		/// </summary>
		public RecipientCollection To
		{
			get
			{
				if (toRecipients == null)
				{
					toRecipients = new RecipientCollection(this, RecipientCollectionType.To);
				}
				return toRecipients;
			}
		}

		public RecipientCollection CC
		{
			get 
			{
				if (ccRecipients == null)
				{
					ccRecipients = new RecipientCollection(this, RecipientCollectionType.Cc);
				}
				return ccRecipients;
			}
		}

		public string BodyText
		{
			get 
			{
				return bodyText;
			}
			set 
			{
				bodyText = value;
			}
		}
	}
}
