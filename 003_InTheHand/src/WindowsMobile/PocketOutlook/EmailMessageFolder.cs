/*
 * Gives email accounts a MessageFolder type with no behaviour of its own.
 */
using InTheHand.MAPI;

namespace InTheHand.WindowsMobile.PocketOutlook
{
	internal class EmailMessageFolder : MessageFolder
	{
		internal EmailMessageFolder(EmailAccount parentAccount, IMAPIFolder folder) : base (parentAccount, folder)
		{
		}
	}
}
