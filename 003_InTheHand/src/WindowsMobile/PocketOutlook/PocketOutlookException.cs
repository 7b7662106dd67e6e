using System;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// Represents errors that occur while using the InTheHand.WindowsMobile.PocketOutlook library, and do not fit into
    /// the pre-defined exception categories.
    /// </summary>
    /// <remarks>
    /// The <see cref="PocketOutlookException"/> class serves as a base class for other exceptions.
    /// </remarks>
    public class PocketOutlookException : ApplicationException {
        /// <summary>
        /// Constructs a default PocketOutlookException exception.
        /// </summary>
        public PocketOutlookException() {
        }

        /// <summary>
        /// Constructs a default <see cref="PocketOutlookException"/> exception, with a custom message.
        /// </summary>
        public PocketOutlookException(string message)
            : base(message) {
        }

        /// <summary>
        /// Constructs a default <see cref="PocketOutlookException"/> exception,
        /// with a custom message.
        /// </summary>
        public PocketOutlookException(string message, Exception innerException)
            : base(message, innerException) {
        }
    }
}
