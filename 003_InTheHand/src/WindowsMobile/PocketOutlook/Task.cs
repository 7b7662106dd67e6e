using System;
using InTheHand.Runtime.InteropServices;



namespace InTheHand.WindowsMobile.PocketOutlook {
    /// <summary>
    /// Represents a Task.
    /// </summary>
    public sealed class Task : PimItem, IDisposable {
        /// <summary>
        /// The instance of ITask returned by the Pocket PC COM API. This member
        /// can be overwritten to return a clone of the Task, thus being the "store"
        /// for this Task. Don't rely on it.
        /// </summary>
        /// <remarks>
        /// This is primarily used by the friendly name wrapper, since it needs to create new
        /// Tasks in the base API and then pass it to its private constructor by
        /// reference.
        /// </remarks>
        internal PimStore.ITask task;

        /// <summary>
        /// Constructs a new <see cref="Task"/> in the <see cref="TaskFolder"/>.
        /// </summary>
        internal Task(PimStore.ITask iTask) {
            this.task = iTask;
        }

        /// <summary>
        /// Constructs a unsaved <see cref="Task"/> in the <see cref="TaskFolder"/>.
        /// </summary>
        public Task()
            : this(Utilities.PoomStore.Tasks) {
            // Created in the Tasks folder but not yet stored, so Update skips Save until it is
            // added.
            this.isAdded = false;
            this.addedRefCount = true;
        }

        /// <summary>
        /// Constructs a new <see cref="Task"/> representing an existing Task.
        /// </summary>
        /// <param name="itemId">
        /// Represents a unique Id for a <see cref="Task"/>, comprising of an EntryId
        /// and a Store Id.</param>
        /// <exception cref="ArgumentException">The Task referred to by the <see cref="ItemId"/> is not contained in a <see cref="TaskFolder"/>.</exception>
        public Task(ItemId itemId) {
            this.addedRefCount = true;
            this.isAdded = true;
            // The object is typed by GetItemFromOid, so a non-task oid gives a different COM type
            // and is rejected here.
            object o = Utilities.PoomStore.GetItemFromOid(itemId.poomId);
            if (o == null) {
                throw new ArgumentException("Item referred to by ItemId is not a Task");
            }
            else {
                if (o is PimStore.ITask) {
                    task = (PimStore.ITask)o;
                }
                else {
                    throw new ArgumentException("Item referred to by ItemId is not a Task");
                }
            }
        }

        internal Task(Folder folder)
            : base(folder) {
            if (folder == null) {
                throw new ArgumentNullException("folder", "This parameter should not be null");
            }
            else {
                if (folder.folderType != FolderType.Task) {
                    throw new ArgumentException("Cannot create a task in a non-task folder", "folder");
                }
                else {
                    task = (PimStore.ITask)Utilities.PoomStore.CreateItem(ItemType.Task);
                }
            }
        }

        /// <summary>
        /// Releases the unmanaged resources used by the Task and optionally releases the managed resources.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (task != null) {
                // Releases the COM reference before the base cleanup. Setting task to null keeps a
                // repeat Dispose from releasing twice.
                Marshal2.ReleaseComObject(task);
                task = null;
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Gets or sets the subject of the task.
        /// </summary>
        public string Subject {
            get {
                string s;
                task.get_Subject(out s);
                return s;
            }
            set {
                task.put_Subject(value);
                // The changed events fire after every set, even when the value is the same.
                if (this.SubjectChanged != null) {
                    this.SubjectChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invoked when the <see cref="Subject"/> property has changed.
        /// </summary>
        public event EventHandler SubjectChanged;

        /// <summary>
        /// Gets or sets the text of the task.
        /// </summary>
        public string Body {
            get {
                string s;
                task.get_Body(out s);
                return s;
            }
            set {
                task.put_Body(value);
                if (this.BodyChanged != null) {
                    this.BodyChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invoked when the <see cref="Body"/> property has changed.
        /// </summary>
        public event EventHandler BodyChanged;

        /// <summary>
        /// Gets or sets the categories of the task.
        /// </summary>
        public string Categories {
            get {
                string s;
                task.get_Categories(out s);
                return s;
            }
            set {
                task.put_Categories(value);
                if (this.CategoriesChanged != null) {
                    this.CategoriesChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invoked when the <see cref="Categories"/> property has changed.
        /// </summary>
        public event EventHandler CategoriesChanged;

        /// <summary>
        /// Gets or sets a value indicating whether this <see cref="Task"/> is complete.
        /// </summary>
        public bool Complete {
            get {
                bool b;
                task.get_Complete(out b);
                return b;
            }
            set {
                task.put_Complete(value);
                if (this.CompleteChanged != null) {
                    this.CompleteChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invoked when the <see cref="Complete"/> property has changed.
        /// </summary>
        public event EventHandler CompleteChanged;

        /// <summary>
        /// Gets or sets the start date of the task.
        /// </summary>
        public DateTime StartDate {
            get {
                DateTime t;
                task.get_StartDateTime(out t);
                return t;
            }
            set {
                task.put_StartDateTime(value);
                if (this.StartDateChanged != null) {
                    this.StartDateChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invoked when the <see cref="StartDate"/> property has changed.
        /// </summary>
        public event EventHandler StartDateChanged;

        /// <summary>
        /// Gets or sets the due date of the task.
        /// </summary>
        public DateTime DueDate {
            get {
                DateTime t;
                task.get_DueDateTime(out t);
                return t;
            }
            set {
                task.put_DueDateTime(value);
                if (this.DueDateChanged != null) {
                    this.DueDateChanged(this, EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// Invoked when the <see cref="DueDate"/> property has changed.
        /// </summary>
        public event EventHandler DueDateChanged;

        /// <summary>
        /// Gets the date when this <see cref="Task"/> was completed.
        /// </summary>
        public DateTime DateCompleted {
            get {
                DateTime t;
                task.get_DateTimeCompleted(out t);
                return t;
            }
        }
        #region methods
        internal override int GetOid() {
            int i;
            task.get_Oid(out i);
            return i;
        }

        /// <summary>
        /// Updates this <see cref="Task"/>.
        /// </summary>
        public override void Update() {
            // Only stored tasks are saved natively; the base Update still runs in both cases.
            if (isAdded) {
                task.Save();
            }
            base.Update();
        }

        /// <summary>
        /// Deletes this <see cref="Task"/>.
        /// </summary>
        public override void Delete() {
            task.Delete();
        }

        internal override void Display() {
            task.Display();
        }

        /// <summary>
        /// Returns a <see cref="String"/> that represents the current Task.
        /// </summary>
        /// <returns>A <see cref="String"/> that represents the current Task.</returns>
        public override string ToString() {
            return this.Subject;
        }
        #endregion
    }
}
