/*
 * Drives the Pocket Outlook application object: the constructor hands ComObject a class
 * identifier, and each method reaches a native call by index through Invoke. Calls that return
 * objects pass a handle holding a zero pointer and read the pointer back from its Target after
 * Invoke. They wrap that pointer as IFolder, IAppointment, IContact or ITask, and free the handle
 * in a finally block. CreateItem picks the wrapper from the requested item type, while
 * GetItemFromOid finds the item's kind at run time by asking for each interface in turn.
 */
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;


namespace InTheHand.PimStore {
    internal class IPOutlookApp : ComObject {
        public IPOutlookApp()
            :
                base(new Guid("05058F23-20BE-11d2-8F18-0000F87A4335"))
            {
            }
        

        
        public void Logon(IntPtr hWnd)
        {
            int __methodIndex = 28;
            object[] __args = new object[] { hWnd };
            base.Invoke(__methodIndex, __args);
        }
        
        public void Logoff()
        {
            int __methodIndex = 32;
            base.Invoke(__methodIndex);
        }
        
        public void GetDefaultFolder(WindowsMobile.PocketOutlook.FolderType olFolder, out IFolder ppIFolder)
        {
            GCHandle ppIFolder__handle = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                int __methodIndex = 40;
                // The folder type enum is passed as its int value, ahead of the handle that
                // receives the folder pointer.
                object[] __args = new object[] { (int)olFolder, ppIFolder__handle };
                base.Invoke(__methodIndex, __args);
                IntPtr ppIFolder__ptr = (IntPtr)ppIFolder__handle.Target;
                ppIFolder = (IFolder)Marshal2.GetTypedObjectForIUnknown(ppIFolder__ptr, typeof(IFolder));
            }
            finally
            {
                ppIFolder__handle.Free();
            }
        }
        
        public void CreateItem(WindowsMobile.PocketOutlook.ItemType olItem, out object ppPOutlookItem)
        {
            GCHandle ppPOutlookItem__handle = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                int __methodIndex = 44;
                // Unlike GetItemFromOid, the wrapper here comes from olItem alone and the pointer
                // is never queried, so a Contact request yields an IContact wrapper.
                object[] __args = new object[] { (int)olItem, ppPOutlookItem__handle };
                base.Invoke(__methodIndex, __args);
                IntPtr ppPOutlookItem__ptr = (IntPtr)ppPOutlookItem__handle.Target;
                // Item types other than appointment, contact and task give null; the native item
                // that was created is released.
                switch (olItem) {
                    case WindowsMobile.PocketOutlook.ItemType.Appointment:
                        ppPOutlookItem = (IAppointment)Marshal2.GetTypedObjectForIUnknown(ppPOutlookItem__ptr, typeof(IAppointment));
                        break;
                    case WindowsMobile.PocketOutlook.ItemType.Contact:
                        ppPOutlookItem = (IContact)Marshal2.GetTypedObjectForIUnknown(ppPOutlookItem__ptr, typeof(IContact));
                        break;
                    case WindowsMobile.PocketOutlook.ItemType.Task:
                        ppPOutlookItem = (ITask)Marshal2.GetTypedObjectForIUnknown(ppPOutlookItem__ptr, typeof(ITask));
                        break;
                    default:
                        Marshal2.Release(ppPOutlookItem__ptr);
                        ppPOutlookItem = null;
                        break;
                }
            }
            finally
            {
                ppPOutlookItem__handle.Free();
            }
        }

        /// <summary>
        /// Looks up an item by object id without knowing its kind. The returned pointer is queried
        /// for the appointment, contact and task interfaces in that order, and the first match is
        /// wrapped. For example, an id for a task fails the first two queries, succeeds on the
        /// third, and comes back as an ITask.
        /// </summary>
        public void GetItemFromOid(int oid, out object ppPOutlookItem) {
            GCHandle ppPOutlookItem__handle = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                int __methodIndex = 48;
                
                object[] __args = new object[] { oid, ppPOutlookItem__handle };
                base.Invoke(__methodIndex, __args);
                // This pointer is zero when no item came back for the id; the result is then null,
                // with nothing to release.
                IntPtr ippPOutlookItem = (IntPtr)ppPOutlookItem__handle.Target;



                // Determine the new object type
                if (ippPOutlookItem != IntPtr.Zero)
                {
                    // Is the object an appoinment?
                    IntPtr apptRtn = IntPtr.Zero;
                    Guid guidAppt = new Guid("5B43F691-202C-11d2-8F18-0000F87A4335");

                    // A zero result is taken to mean the item lacks this interface, and the code
                    // moves on to the next one.
                    Marshal2.QueryInterface(ippPOutlookItem, ref guidAppt, out apptRtn);

                    if (apptRtn != IntPtr.Zero)
                    {
                        // cast to appointment
                        ppPOutlookItem = (IAppointment)Marshal2.GetTypedObjectForIUnknown(
                                                  apptRtn, typeof(IAppointment));

                        // The match is wrapped from the queried pointer, so the pointer first
                        // returned by the call is released here before returning; each early
                        // return below does the same.
                        Marshal2.Release(ippPOutlookItem);
                        return;
                    }

                    // Is the object a contact?
                    IntPtr contRtn = IntPtr.Zero;
                    Guid guidCont = new Guid("7F804E40-2010-11d2-8F18-0000F87A4335");

                    Marshal2.QueryInterface(ippPOutlookItem, ref guidCont, out contRtn);


                    if (contRtn != IntPtr.Zero)
                    {
                        // cast to contact
                        ppPOutlookItem = (IContact)Marshal2.GetTypedObjectForIUnknown(
                                                  contRtn, typeof(IContact));

                        Marshal2.Release(ippPOutlookItem);
                        return;
                    }

                    // Is the object an task?
                    IntPtr taskRtn = IntPtr.Zero;
                    Guid guidTask = new Guid("37C78CE0-202C-11d2-8F18-0000F87A4335");

                    Marshal2.QueryInterface(ippPOutlookItem, ref guidTask, out taskRtn);

                    if (taskRtn != IntPtr.Zero)
                    {
                        // cast to task
                        ppPOutlookItem = (ITask)Marshal2.GetTypedObjectForIUnknown(
                                                  taskRtn, typeof(ITask));

                        Marshal2.Release(ippPOutlookItem);
                        return;
                    }

                    // None of the three interfaces matched, so the item pointer is released and
                    // the result is null rather than an untyped object.
                    Marshal2.Release(ippPOutlookItem);
                    ppPOutlookItem = null;
                }
                else
                {
                    ppPOutlookItem = null;
                }

            }
            finally
            {
                ppPOutlookItem__handle.Free();
            }
        }
	}
}
