using System;

namespace InTheHand.WindowsMobile.PocketOutlook {

    /// <summary>
    /// A recipient in an email or SMS message.
    /// </summary>
    public class Recipient {
        private PimStore.IRecipient pimRecipient;
        private string address;
        private string name;
        private bool poom = false;

        internal Recipient(PimStore.IRecipient p) {
            this.pimRecipient = p;
            this.poom = true;
        }

        /// <summary>
        /// Creates a new instance of the class with no name, only an address.
        /// </summary>
        /// <param name="address">The email address of the recipient.</param>
        public Recipient(string address)
            : this(null, address) {
        }

        /// <summary>
        /// Creates a new instance of the class.
        /// </summary>
        /// <param name="name">The name of the recipient.</param>
        /// <param name="address">The email address of the recipient.</param>
        public Recipient(string name, string address) {
            if (name == null) {
                this.name = "";
            }
            else {
                this.name = RemoveInvalidChars(name);
            }
            if (address != null) {
                CleanAddress(address);
            }
        }

        /// <summary>
        /// Throws ArgumentException when the address is empty or only whitespace once semicolons
        /// are removed.
        /// </summary>
        internal void CleanAddress(string addr) {
            addr = RemoveInvalidChars(addr);
            if ((addr == null) || (addr.Trim().Length == 0)) {
                throw new ArgumentException("Invalid address.");
            }
            // 1234567890
            // "a" <b@c>
            int firstQuote = addr.IndexOf("\"");
            int lastQuote = addr.LastIndexOf("\"");
            if ((firstQuote != -1) && (lastQuote != -1)) {
                // A name given to the constructor wins over the quoted name in the address.
                // A single quote opens no quoted name.
                if (String2.IsNullOrEmpty(name) && (lastQuote > firstQuote)) {
                    name = addr.Substring(firstQuote + 1, lastQuote - (firstQuote + 1));
                }
                // Only the text after the last quote is searched for brackets, so brackets inside
                // the quoted name are never picked up.
                addr = addr.Substring(lastQuote + 1, addr.Length - (lastQuote + 1));
                int openBracket = addr.IndexOf("<", 0, addr.Length);
                int closedBracket = addr.LastIndexOf(">");
                // With quotes but no brackets, address stays unset and only the name is kept.
                if ((openBracket != -1) && (closedBracket != -1)) {
                    address = addr.Substring(openBracket + 1, closedBracket - openBracket - 1);
                }
                // else - don't worry the name can work on its own so just migrate on.
            }
            else {
                address = addr;
            }
        }

        /// <summary>
        /// Semicolons are stripped because RecipientCollection.ToString joins recipients with "; ".
        /// </summary>
        static internal string RemoveInvalidChars(string s) {
            return s.Replace(";", "");
        }

        /// <summary>
        /// Gets the name of the recipient.
        /// </summary>
        public string Name {
            // A POOM-backed recipient reads live from the COM object; the local name and address
            // fields stay unused.
            get {
                if (poom) {
                    string s;
                    pimRecipient.get_Name(out s);
                    return s;
                }
                else {
                    return name;
                }
            }
        }

        /// <summary>
        /// Gets the email address of the recipient.
        /// </summary>
        public string Address {
            get {
                if (poom) {
                    string s;
                    pimRecipient.get_Address(out s);
                    return s;
                }
                else {
                    return address;
                }
            }
        }

        /// <summary>
        /// Returns a <see cref="String"/> representation of this recipient
        /// </summary>
        /// <returns>The name and/or email address of the recipient.</returns>
        public override string ToString() {
            if (poom) {
                return "\"" + Name + "\" <" + Address + ">";
            }
            else {
                if (!String2.IsNullOrEmpty(name)) {
                    // A name equal to the address is written once rather than as "x" <x>.
                    if (name == address) {
                        return address;
                    }
                    else {
                        return "\"" + name + "\" <" + address + ">";
                    }
                }
                else {
                    return address;
                }
            }
        }

        // MAPI stuff
        internal IntPtr ToHGlobal(IntPtr parentBuffer, RecipientCollectionType type, out int count, string addresstype) {
            count = 0;

            // Allocates 4 slots of 16 bytes each, chained to parentBuffer so they are freed with
            // it. Slot i begins at rtn + i*16.
            IntPtr rtn = InTheHand.MAPI.NativeMethods.AllocMoreMapi(16 * 4, parentBuffer);
            //array [0] values
            if (!String2.IsNullOrEmpty(name)) {
                PropertyValue prop1 = new PropertyValue((uint)MessageProperty.DisplayName, name);
                prop1.ToHGlobal(new IntPtr(rtn.ToInt32() + (count * 16)));
                count++;
            }
            PropertyValue prop2 = new PropertyValue((uint)MessageProperty.RecipientType, (int)type);
            PropertyValue prop3 = new PropertyValue(0x3002001Fu, addresstype);  // PR_ADDRTYPE
            PropertyValue prop4 = new PropertyValue((uint)MessageProperty.EmailAddress, address);

            prop2.ToHGlobal(new IntPtr(rtn.ToInt32() + (count * 16)));
            count++;
            prop3.ToHGlobal(new IntPtr(rtn.ToInt32() + (count * 16)));
            count++;
            prop4.ToHGlobal(new IntPtr(rtn.ToInt32() + (count * 16)));
            count++;
            return rtn;
        }
    }
}
