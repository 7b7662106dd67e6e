using System;
using System.Text;
using System.Collections;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// A collection of <see cref="Recipient"/> objects.
    /// </summary>
    /// <remarks>
    /// The <see cref="RecipientCollection"/> class represents a collection of <see cref="Recipient"/>
    /// objects, which are used in a number of places in the InTheHand.WindowsMobile.PocketOutlook namespace.
    /// </remarks>
    public class RecipientCollection : IEnumerable, IDisposable {
        private bool mapi;
        internal ArrayList recipientList;

        #region Constructors
        /// <summary>
        /// Always MAPI mode, so the non-MAPI branches below never run. The message and type
        /// arguments are not stored.
        /// </summary>
        internal RecipientCollection(Message msg, RecipientCollectionType type) {
            this.mapi = true;
            this.recipientList = new ArrayList();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the <see cref="Recipient"/> at the specified position in the RecipientCollection.
        /// </summary>
        public Recipient this[int index] {
            get {
                // The check allows index == Count, which then fails inside ArrayList.
                if ((index < 0) || (index > this.Count)) {
                    throw new ArgumentOutOfRangeException();
                }
                else {
                    if (mapi) {
                        return (Recipient)recipientList[index];
                    }
                    else
                        return null;
                }
            }
        }

        /// <summary>
        /// Returns the number of <see cref="Recipient"/> objects in the RecipientCollection.
        /// </summary>
        public int Count {
            get {
                if (mapi) {
                    return this.recipientList.Count;
                }
                else {
                    return 0;
                }
            }
        }

        #endregion

        public Recipient Add(Recipient recipient) {
            if (mapi) {
                this.recipientList.Add(recipient);

                return recipient;    //return the recipient that was added
            }
            else {
                return null;
            }
        }

        /// <summary>
        /// Removes the Recipient from the RecipientCollection that is at the specified index of the collection.
        /// </summary>
        /// <param name="index">Index of the Recipient to remove.</param>
        public void Remove(int index) {
            if (mapi) {
                recipientList.RemoveAt(index);
            }
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return new RecipientCollectionEnumerator(this);
        }

        ~RecipientCollection() {
            Dispose(false);
        }

        /// <summary>
        /// Releases the unmanaged resources used by the RecipientCollection and optionally releases the managed resources.
        /// </summary>
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected void Dispose(bool disposing) {
        }


        /// <summary>
        /// Current is null before the first MoveNext and after Reset. Changing the collection
        /// during enumeration is not detected.
        /// </summary>
        internal class RecipientCollectionEnumerator : IEnumerator {
            private RecipientCollection collection;
            private Recipient current;
            private int position;

            public RecipientCollectionEnumerator(RecipientCollection parentCollection) {
                collection = parentCollection;
                position = -1;
            }

            public void Reset() {
                current = null;
                position = -1;

                return;
            }

            public Recipient Current {
                get {
                    return current;
                }
            }

            object IEnumerator.Current {
                get {
                    return current;
                }
            }

            public bool MoveNext() {
                position++;

                if (position < collection.Count) {
                    current = collection[position];
                    return true;
                }
                return false;
            }
        }

        public override string ToString() {
            if (Count > 0) {
                StringBuilder str = new StringBuilder();
                foreach (Recipient r in this) {
                    str.Append(r.ToString() + "; ");
                }

                // Cuts the trailing "; " separator, for example "a; b; " becomes "a; b".
                return str.ToString().Substring(0, str.Length - 2);
            }
            else return "";
        }
    }
}
