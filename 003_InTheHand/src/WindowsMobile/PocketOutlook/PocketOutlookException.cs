using System;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// 
    /// Represents errors that occur while using the InTheHand.Win32.PocketOutlook library, and do not fit into
    /// the pre-defined exception categories.
    /// 
    /// 
    /// The  class serves as a base class for other exceptions.
    /// 
    /// 
    /// 
    /// 
    /// 
    public class PocketOutlookException : ApplicationException {
        /// 
        /// Constructs a default PocketOutlookException exception.
        /// 
        /// 
        /// 
        /// 
        public PocketOutlookException() {
        }

        /// 
        /// Constructs a default  exception, with a custom message.
        /// 
        /// 
        /// 
        /// 
        public PocketOutlookException(string message)
            : base(message) {
        }

        /// 
        /// Constructs a default  exception,
        /// with a custom message.
        /// 
        /// 
        /// 
        /// 
        /// 
        public PocketOutlookException(string message, Exception innerException)
            : base(message, innerException) {
        }
    }
}
