/*
 * Gives SMS folders their own MessageFolder type. SmsAccount.Drafts builds one from the account
 * and its MAPI folder.
 */
using InTheHand.MAPI;

namespace InTheHand.WindowsMobile.PocketOutlook {
    internal class SmsMessageFolder : MessageFolder {
        internal SmsMessageFolder(SmsAccount parentAccount, IMAPIFolder folder)
            : base(parentAccount, folder) {
        }
    }
}
