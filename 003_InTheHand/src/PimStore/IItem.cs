/*
 * Wraps a generic PIM item COM object, and most of its members marshal their out values by hand.
 * Each value the callee must fill is boxed into a GCHandle from GCHandleHelper.Alloc. The handle
 * goes to Invoke along with a fixed number, and its Target is read back once the call returns. A
 * try/finally frees every handle even when Invoke throws. Pointer results are wrapped as IItem,
 * IStream or IFolder with Marshal2.GetTypedObjectForIUnknown, or left null when zero.
 */
namespace InTheHand.PimStore
{
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices.ComTypes;

internal class IItem : ComObject 
{
    public void GetProps(uint[] rgPropID, uint ulFlags, ushort cProps, out IntPtr prgVals, out int pcbBuffer, IntPtr hHeap)
    {
        // The property ID array goes through a handle as well; cProps is passed as its own
        // argument and is not compared with rgPropID.Length.
        GCHandle rgPropIDHandle = GCHandleHelper.Alloc(rgPropID);
        GCHandle prgValsHandle = GCHandleHelper.Alloc(IntPtr.Zero);
        GCHandle pcbBufferHandle = GCHandleHelper.Alloc(0);

        try
        {
            Invoke(12, new object[] {rgPropIDHandle, ulFlags, cProps, prgValsHandle, pcbBufferHandle, hHeap});
            // Both targets are read only after Invoke returns; if it throws, the finally still
            // frees all three handles and neither out value is set.
            prgVals = (IntPtr) prgValsHandle.Target;
            pcbBuffer = (int) pcbBufferHandle.Target;
        }
        finally
        {
            rgPropIDHandle.Free();
            prgValsHandle.Free();
            pcbBufferHandle.Free();
        }
    }

    public void SetProps(uint ulFlags, ushort cProps, IntPtr rgVals)
    {
        // The rgVals argument is already an unmanaged pointer, so it goes to Invoke directly with
        // no handle.
        Invoke(16,new object[] {ulFlags, cProps, rgVals});
    }

    private void Save()
    {
        Invoke(20);
    }

    private void Delete()
    {
        Invoke(24);
    }

    private void Display(IntPtr hwndParent)
    {
        // The window handle is narrowed with ToInt32, which throws OverflowException for a value
        // that does not fit in 32 bits.
        Invoke(28, new object[] {hwndParent.ToInt32()});
    }

    private void Edit(IntPtr hwndParent)
    {
        Invoke(32, new object[] {hwndParent.ToInt32()});
    }

    private void Copy(out IItem ppolCopy)
    {
        GCHandle itemHandle = GCHandleHelper.Alloc(IntPtr.Zero);
        try
        {
            // Assigned first so the out parameter already holds null when the returned pointer
            // turns out to be zero.
            ppolCopy = null;
            Invoke(36, new object[] {itemHandle});
            IntPtr rec = (IntPtr) itemHandle.Target;
            if (rec != IntPtr.Zero)
                ppolCopy = (IItem) Marshal2.GetTypedObjectForIUnknown(rec, typeof(IItem));
        }
        finally
        {
            itemHandle.Free();
        }
    }

    private void get_Oid(out int poid)
    {
        GCHandle oidHandle = GCHandleHelper.Alloc(0);
        try
        {
            Invoke(40, new object[] {oidHandle});
            // Unboxing to int requires the handle's Target to still hold a boxed int after the
            // call.
            poid = (int) oidHandle.Target;
        }
        finally
        {
            oidHandle.Free();
        }
    }

    private void OpenProperty(uint propID, uint dwMode, out IStream ppStream)
    {
        GCHandle itemHandle = GCHandleHelper.Alloc(IntPtr.Zero);
        try
        {
            ppStream = null;
            // The propID and dwMode arguments go by value; only the stream result needs a handle.
            Invoke(44, new object[] {propID, dwMode, itemHandle});
            IntPtr rec = (IntPtr) itemHandle.Target;
            if (rec != IntPtr.Zero)
                ppStream = (IStream) Marshal2.GetTypedObjectForIUnknown(rec, typeof(IStream));
        }
        finally
        {
            itemHandle.Free();
        }
    }

    private void get_DefaultItemType(out InTheHand.WindowsMobile.PocketOutlook.ItemType polItem)
    {
        GCHandle itemTypeHandle = GCHandleHelper.Alloc(0);
        try
        {
            Invoke(48, new object[] {itemTypeHandle});
            // The boxed int read from the handle is cast to ItemType with no range check.
            polItem = (InTheHand.WindowsMobile.PocketOutlook.ItemType) itemTypeHandle.Target;
        }
        finally
        {
            itemTypeHandle.Free();
        }
    }

    private void get_Parent(out IFolder ppIFolder)
    {
        GCHandle itemHandle = GCHandleHelper.Alloc(IntPtr.Zero);
        try
        {
            ppIFolder = null;
            Invoke(56, new object[] {itemHandle});
            IntPtr rec = (IntPtr) itemHandle.Target;
            if (rec != IntPtr.Zero)
                ppIFolder = (IFolder) Marshal2.GetTypedObjectForIUnknown(rec, typeof(IFolder));
        }
        finally
        {
            itemHandle.Free();
        }
    }

    private void AddCategory(string pszwCategory)
    {
        Invoke(60, new object[] {pszwCategory});
    }

    private void RemoveCategory(string pszwCategory)
    {
        Invoke(64, new object[] {pszwCategory});
    }
}

}
