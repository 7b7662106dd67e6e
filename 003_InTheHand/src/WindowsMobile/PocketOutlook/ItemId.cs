/*
 * Identifies an item either by an integer or by a MAPI entry id byte array, with idType recording
 * which field is in use. For entry ids, equality asks the open MAPI session to compare them.
 * Hashing and string output work on the bytes as hex, and ordering reads the bytes as a Guid.
 */
using System;
using System.Text;
using System.Globalization;

namespace InTheHand.WindowsMobile.PocketOutlook
{
	public class ItemId : IDisposable, IComparable
	{
		internal enum IDType
		{
			PoomID = 0x01,
			MapiID = 0x02
		}

		internal IDType idType;
		internal int poomId;
		internal byte[] mapiId;

		public ItemId(int id)
		{
			poomId = id;
			idType = IDType.PoomID;
		}

		public ItemId(byte[] id)
		{
			mapiId = id;
			idType = IDType.MapiID;
		}

		public override string ToString()
		{
			switch (idType)
			{
				case IDType.PoomID:
					return poomId.ToString(CultureInfo.InvariantCulture);

				case IDType.MapiID:
					// Two hex digits per byte, so the bytes 0x0A, 0xFF give "0AFF".
					StringBuilder sb = new StringBuilder(32);
					foreach (byte b in mapiId)
					{
						sb.Append(b.ToString("X2"));
					}
					return sb.ToString();

				default:
					return base.ToString();
			}
		}

		public override int GetHashCode()
		{
			switch (idType)
			{
				case IDType.PoomID:
					return poomId;
				case IDType.MapiID:
					// Equal bytes give equal hashes, as they give equal ids.
					return ToString().GetHashCode();
				default:
					// Should never happen
					return 0;
			}
		}

		public override bool Equals(object obj)
		{
			if (!(obj is ItemId))
				return false;
			return (this == (ItemId)obj);
		}

		/// <summary>
		/// Two nulls are equal; one null, or two different id kinds, are not. Comparing entry ids
		/// needs MAPIUtilities.MessageStore to hold a session.
		/// </summary>
		public static bool operator ==(ItemId x, ItemId y)
		{
			if ((object)x == null && (object)y == null)
				return true;
			if ((object)x != null && (object)y != null)
			{
				if (x.idType == y.idType)
				{
					switch (x.idType)
					{
						case IDType.PoomID:
							return x.poomId == y.poomId;
						case IDType.MapiID:
							int result;
							MAPIUtilities.MessageStore.session.CompareEntryIDs(
								x.mapiId.Length, x.mapiId, 
								y.mapiId.Length, y.mapiId, 
								0, out result);
							
							// CompareEntryIDs gives a nonzero result when both ids refer to the
							// same entry.
							if (result != 0) 
								return true;
							else
								return false;
						default:
							return false;
					}
				}
				else return false;
			}
			else return false;
		}

		public static bool operator !=(ItemId x, ItemId y)
		{
			return !(x == y);
		}

		#region IComparable Members

		/// <summary>
		/// Entry ids must be exactly 16 bytes, since each is turned into a Guid. obj is cast to
		/// ItemId, so an object of any other type throws.
		/// </summary>
		public int CompareTo(object obj)
		{
			if (obj == null)
				return 1;

			switch (idType)
			{
				case IDType.PoomID:
					return poomId.CompareTo(((ItemId)obj).poomId);
				case IDType.MapiID:
					Guid g1 = new Guid(mapiId);
					Guid g2 = new Guid(((ItemId)obj).mapiId);
					return g1.CompareTo(g2);
				default:
					return 1;
			}
		}
		#endregion

		/// <summary>
		/// Entry id bytes are cloned, so the copy is unaffected when the source changes or is
		/// disposed.
		/// </summary>
		public ItemId Copy()
		{
			switch (idType)
			{
				case IDType.MapiID:
					byte[] i = (byte[])mapiId.Clone();
					return new ItemId(i);
				case IDType.PoomID:
					return new ItemId(poomId);
				default:
					return null;
			}
		}
		#region IDisposable Members
		
		/// <summary>
		/// Only drops the entry id reference; after this an entry-id item can no longer be hashed,
		/// compared or copied.
		/// </summary>
		public void Dispose()
		{
			this.mapiId = null;
			GC.SuppressFinalize(this);
		} 
		#endregion

		~ItemId()
		{
			Dispose();
		}
	}
}
