using InTheHand.Runtime.InteropServices;

namespace InTheHand.PimStore {
    /// <summary>
    /// An appointment's recipients (Add 28, Item 32, Remove 36, get_Count 40); nothing reads them
    /// yet.
    /// </summary>
    internal class IRecipients : ComObject {
    }
}
