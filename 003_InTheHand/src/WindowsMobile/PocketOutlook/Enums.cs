namespace InTheHand.WindowsMobile.PocketOutlook {
    // Item types and default folders as Pocket Outlook numbers them.
    public enum ItemType {
        Appointment = 1,
        Contact = 2,
        Task = 3,
    }

    public enum FolderType {
        Appointment = 9,
        Contact = 10,
        Task = 13,
    }

    public enum Importance {
        Low = 0,
        Normal = 1,
        High = 2,
    }

    public enum Sensitivity {
        Normal = 0,
        Personal = 1,
        Private = 2,
        Confidential = 3,
    }

    public enum BusyStatus {
        Free = 0,
        Tentative = 1,
        Busy = 2,
        OutOfOffice = 3,
    }

    // MAPI's recipient types.
    public enum RecipientCollectionType {
        To = 1,
        Cc = 2,
        Bcc = 3,
    }

    // The MAPI property tags of a recipient row.
    internal enum MessageProperty : uint {
        RecipientType = 0x0C150003,
        DisplayName = 0x3001001F,
        EmailAddress = 0x3003001F,
    }

    internal enum CreationType {
        New,
        FromItemId,
    }

    // Contact properties that a contact chooser can require.
    public enum ContactProperty {
        Email1Address,
        MobileTelephoneNumber,
    }
}
