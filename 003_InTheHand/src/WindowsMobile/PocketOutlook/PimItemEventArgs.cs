/*
 * Carries the object identifier and folder type of a PIM item to event handlers, exposing the
 * identifier as an ItemId and a Local flag that stays false unless set internally.
 */
namespace InTheHand.WindowsMobile.PocketOutlook
{
using System;
using InTheHand.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices.ComTypes;

public class PimItemEventArgs : EventArgs
{
    int oid;
    internal FolderType folder;
    internal bool local = false;

    internal PimItemEventArgs(int oid, FolderType folder)
    {
        this.oid = oid;
        this.folder = folder;
    }
    
    public ItemId ItemId
    {
        get { return new ItemId(oid); }
    }

    public bool Local
    {
        get { return local; }
    }
}

}
