/*
 * Wraps Pocket Outlook's default folders around a native IFolder, each tagged with the FolderType
 * it was opened for. ContactFolder.Items fetches the folder's native item collection on every
 * access. ContactCollection converts zero-based indexes to the native one-based ones and wraps
 * each returned pointer as IContact. TaskCollection holds no native state: its Add only flags the
 * task and leaves storing it to the task's Update.
 */
using System;
using InTheHand.PimStore;

namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// One of Pocket Outlook's default folders.
    /// </summary>
    public abstract class Folder {
        internal IFolder folder;
        internal FolderType folderType;

        internal Folder(IFolder folder, FolderType folderType) {
            this.folder = folder;
            this.folderType = folderType;
        }

        /// <summary>
        /// Every call asks the native folder for a new item collection.
        /// </summary>
        internal IPOutlookItemCollection GetItems() {
            IPOutlookItemCollection items;
            folder.get_Items(out items);
            return items;
        }
    }

    public class AppointmentFolder : Folder {
        internal AppointmentFolder(IFolder folder) : base(folder, FolderType.Appointment) {
        }
    }

    public class ContactFolder : Folder {
        internal ContactFolder(IFolder folder) : base(folder, FolderType.Contact) {
        }

        public ContactCollection Items {
            get { return new ContactCollection(GetItems()); }
        }
    }

    public class TaskFolder : Folder {
        internal TaskFolder(IFolder folder) : base(folder, FolderType.Task) {
        }

        public TaskCollection Items {
            get { return new TaskCollection(); }
        }
    }

    public class TaskCollection {
        internal TaskCollection() {
        }

        /// <summary>
        /// Adds a new task to the Tasks folder; its Update then stores it.
        /// </summary>
        public void Add(Task task) {
            // No native call happens here; setting the flag is the whole effect.
            task.isAdded = true;
        }
    }

    public class ContactCollection {
        private IPOutlookItemCollection items;

        internal ContactCollection(IPOutlookItemCollection items) {
            this.items = items;
        }

        public int Count {
            get {
                int count;
                // Count is queried live, so items added or deleted elsewhere appear on the next
                // read.
                items.get_Count(out count);
                return count;
            }
        }

        public Contact this[int index] {
            get {
                IntPtr item;
                // The index is shifted by one, so contacts[2] requests native item 3.
                items.Item(index + 1, out item);
                return new Contact((IContact)InTheHand.Runtime.InteropServices.Marshal2.GetTypedObjectForIUnknown(item, typeof(IContact)));
            }
        }

        /// <summary>
        /// Orders the collection by a property written in brackets, such as "[FileAs]".
        /// </summary>
        public void Sort(string property, bool descending) {
            // The property string is passed to the native sort unchanged.
            items.Sort(property, descending);
        }
    }
}
