/*
 * Wraps a native Pocket Outlook folder object, reaching each native call by a fixed index through
 * ComObject. get_Items returns the folder's item collection through an out pointer. The infrared
 * methods pass their arguments straight to Invoke.
 */
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;

namespace InTheHand.PimStore {
    internal class IFolder : ComObject{
        

	
	
		// special case the parameter
		public void get_Items( out IPOutlookItemCollection ppolItems)
        {
            // The handle starts out holding a zero pointer and goes to Invoke in the argument
            // array. Its Target is then read back as the returned pointer, and the finally block
            // frees it even when Invoke throws.
            GCHandle ppolItems__handle = GCHandleHelper.Alloc(IntPtr.Zero);
            try
            {
                int __methodIndex = 28;
                object[] __args = new object[] { ppolItems__handle };
                base.Invoke(__methodIndex, __args);
                IntPtr ppolItems__ptr = (IntPtr)ppolItems__handle.Target;
                ppolItems = (IPOutlookItemCollection)Marshal2.GetTypedObjectForIUnknown(ppolItems__ptr, typeof(IPOutlookItemCollection));                
            }
            finally
            {
                ppolItems__handle.Free();
            }
		}
        		

		public void get_DefaultItemType( out WindowsMobile.PocketOutlook.ItemType polItem)
        {
            polItem = (WindowsMobile.PocketOutlook.ItemType)base.PropertyGet(32, VarEnum.VT_I4);

        }
        

		public void AddItemToInfraredFolder(WindowsMobile.PocketOutlook.ItemType olItem, object polItem)
        {
            int __methodIndex = 40;
            
            object[] __args = new object[] { (int)olItem, ((ComObject)polItem).GetHashCode() };
            base.Invoke(__methodIndex, __args);
		}
        		

		public void SendToInfrared()
        {
            int __methodIndex = 44;
            base.Invoke(__methodIndex);
		}
	}
}
