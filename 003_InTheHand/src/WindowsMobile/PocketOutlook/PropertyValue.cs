/*
 * Converts one property value between managed form and an unmanaged record whose first field is a
 * 32-bit property ID. FromHGlobal reads such a record and ToHGlobal writes one. Blob values are
 * laid out by hand, with a length at offset 8 and a data pointer at offset 12. All other values go
 * through Marshal2's variant helpers.
 */
namespace InTheHand.WindowsMobile.PocketOutlook
{
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices.ComTypes;
using InTheHand.PimStore;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;


[CLSCompliant(false)]
internal class PropertyValue
{
    uint id;
    object value;

    public PropertyValue(uint id, object value)
    {
        this.id = id;
        this.value = value;
    }

    public static PropertyValue FromHGlobal(IntPtr ptr)
    {
        uint id;
        object value = null;
        
        id = (uint) Marshal.PtrToStructure(ptr, typeof(uint));

        // Reads the first 16 bits of the record, which on a little-endian layout are the low half
        // of the ID just read, the same bits the Type property extracts.
        VarEnum type = (VarEnum) Marshal.ReadInt16(ptr);
        switch (type)
        {
            case VarEnum.VT_BLOB:
                int length = Marshal.ReadInt32(ptr,8);
                IntPtr pointer = Marshal2.ReadIntPtr(ptr, 12);
                // A negative length makes this allocation throw; a zero length gives an empty
                // array.
                byte[] bytes = new byte[length];
                Marshal.Copy(pointer,bytes,0,length);
                value = bytes;
                break;
            default:
                value = Marshal2.GetObjectForNativeVariant(ptr);
                break;
        }

        return new PropertyValue(id, value);
    }
    
    public uint ID
    {
        get { return id; }
        set { id = value; }
    }
    
    public VarEnum Type
    {
        // Shifting left and then right by 16 keeps only the low half of the ID, so 0x00120008
        // gives 0x0008.
        get { return (VarEnum)((id << 16) >> 16); }
    }

    public object Value
    {
        get { return value; }
        set { this.value = value; }
    }

    public void ToHGlobal(IntPtr ptr)
    {
        if (value is byte[])
        {
            byte[] bytes = (byte[]) value;
            Marshal.StructureToPtr(id, ptr, false);
            Marshal.WriteInt32(ptr, 8, bytes.Length);
            // This unmanaged buffer is not freed here; its address is left in the record for
            // whoever reads it.
            IntPtr pointer = Marshal2.AllocHGlobal(bytes.Length);
            Marshal.Copy(bytes, 0, pointer, bytes.Length);
            // ToInt32 throws OverflowException if the buffer address does not fit in 32 bits.
            Marshal.WriteInt32(ptr, 12, pointer.ToInt32());
        }
        else
        {
            Marshal.StructureToPtr(id, ptr, false);
            Marshal2.GetNativeVariantForObject(value, ptr);
        }
    }
}

}
