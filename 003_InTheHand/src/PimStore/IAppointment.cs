/*
 * Wraps an appointment COM object so managed callers can read and write its properties and run its
 * actions through the inherited ComObject helpers. Reads pass a fixed number and the expected
 * VarEnum type to PropertyGet, then cast the returned object to the out parameter's type. Writes
 * and actions pass a fixed number to Invoke, with any argument boxed in an object array. Results
 * typed as interfaces arrive as raw IUnknown pointers. They are wrapped with
 * Marshal2.GetTypedObjectForIUnknown, or left null when the pointer is zero.
 */
namespace InTheHand.PimStore
{
using System;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices.ComTypes;
using VarEnum = InTheHand.Runtime.InteropServices.VarEnum;

internal class IAppointment : ComObject
{
    public void ClearRecurrencePattern()
    {
        Invoke(28);    // ClearRecurrencePattern
    }

    public void GetRecurrencePattern()
    {
    }

    public void get_IsRecurring(out bool pfIsRecurring)
    {
        // The unboxing cast assumes PropertyGet returns a boxed bool; any other object type, or
        // null, throws instead of yielding false.
        pfIsRecurring = (bool) PropertyGet(36, VarEnum.VT_BOOL); 
    }

    public void get_Subject(out string ppwsz)
    {
        ppwsz = (string) PropertyGet(40, VarEnum.VT_BSTR); 
    }

    public void get_Location(out string ppwsz)
    {
        ppwsz = (string) PropertyGet(44, VarEnum.VT_BSTR); 
    }

    public void get_Categories(out string ppwsz)
    {
        ppwsz = (string) PropertyGet(48, VarEnum.VT_BSTR); 
    }

    public void get_Start(out DateTime pst)
    {
        // VT_DATE is requested so the result can be unboxed straight to DateTime; start, end and
        // duration are read separately, and nothing here keeps them consistent with each other.
        pst = (DateTime) PropertyGet(52, VarEnum.VT_DATE); 
    }

    public void get_Duration(out int pnLen)
    {
        pnLen = (int) PropertyGet(56, VarEnum.VT_I4); 
    }

    public void get_End(out DateTime pst)
    {
        pst = (DateTime) PropertyGet(60, VarEnum.VT_DATE); 
    }

    public void get_AllDayEvent(out bool pfAllDay)
    {
        pfAllDay = (bool) PropertyGet(64, VarEnum.VT_BOOL); 
    }

    public void get_BusyStatus(out InTheHand.WindowsMobile.PocketOutlook.BusyStatus pnState)
    {
        // The value comes back as a 32-bit integer and is cast to the enum without a check that it
        // names a defined member, so an unknown number becomes an unnamed BusyStatus value.
        pnState = (InTheHand.WindowsMobile.PocketOutlook.BusyStatus) PropertyGet(68, VarEnum.VT_I4); 
    }

    public void get_Sensitivity(out InTheHand.WindowsMobile.PocketOutlook.Sensitivity plSensitivity)
    {
        plSensitivity = (InTheHand.WindowsMobile.PocketOutlook.Sensitivity) PropertyGet(72, VarEnum.VT_I4); 
    }

    public void get_Body(out string pwsz)
    {
        pwsz = (string) PropertyGet(76, VarEnum.VT_BSTR); 
    }

    public void get_Recipients(out IRecipients pRecipients)
    {
        // With VT_UNKNOWN, the result is unboxed as an IntPtr interface pointer, and it is wrapped
        // below only when it is not zero.
        IntPtr rec = (IntPtr) PropertyGet(80, VarEnum.VT_UNKNOWN);
        if (rec != IntPtr.Zero)
            pRecipients = (IRecipients) Marshal2.GetTypedObjectForIUnknown(rec, typeof (IRecipients));
        else
            pRecipients = null;
    }

    public void get_MeetingStatus()
    {
    }

    public void get_ReminderSet(out bool pfReminderSet)
    {
        pfReminderSet = (bool) PropertyGet(88, VarEnum.VT_BOOL); 
    }

    public void get_ReminderSoundFile(out string ppwsz)
    {
        ppwsz = (string) PropertyGet(92, VarEnum.VT_BSTR); 
    }

    public void get_ReminderMinutesBeforeStart(out int plMinutes)
    {
        plMinutes = (int) PropertyGet(96, VarEnum.VT_I4); 
    }

    public void get_ReminderOptions()
    {
    }

    public void put_Subject(string pwsz)
    {
        Invoke(104,new object[] {pwsz});    
    }

    public void put_Location(string pwsz)
    {
        Invoke(108,new object[] {pwsz});    
    }

    public void put_Categories(string pwsz)
    {
        Invoke(112,new object[] {pwsz});    
    }

    public void put_Start(DateTime st)
    {
        // The DateTime is boxed as it is and sent as the single argument.
        Invoke(116,new object[] {st});    
    }

    public void put_Duration(int nLen)
    {
        Invoke(120,new object[] {nLen});    
    }

    public void put_End(DateTime st)
    {
        Invoke(124,new object[] {st});    
    }

    public void put_AllDayEvent(bool fAllDay)
    {
        Invoke(128,new object[] {fAllDay});    
    }

    public void put_BusyStatus(InTheHand.WindowsMobile.PocketOutlook.BusyStatus nState)
    {
        // The enum is cast to int before boxing so the argument is sent as a plain integer, the
        // same VT_I4 form that get_BusyStatus reads back.
        Invoke(132,new object[] {(int) nState});    
    }

    public void put_Sensitivity(InTheHand.WindowsMobile.PocketOutlook.Sensitivity lSensitivity)
    {
        // Sent as an int for the same reason as put_BusyStatus.
        Invoke(136,new object[] {(int) lSensitivity});    
    }

    public void put_Body(string pwsz)
    {
        Invoke(140,new object[] {pwsz});    
    }

    public void put_ReminderSet(bool fReminderSet)
    {
        Invoke(144,new object[] {fReminderSet});    
    }

    public void put_ReminderSoundFile(string pwsz)
    {
        Invoke(148,new object[] {pwsz});    
    }

    public void put_ReminderMinutesBeforeStart(int lMinutes)
    {
        Invoke(152,new object[] {lMinutes});    
    }

    public void put_ReminderOptions()
    {
    }

    /// <summary>
    /// Save, Send, Delete, Cancel and Display take no arguments, so only their number is passed to
    /// Invoke.
    /// </summary>
    public void Save()
    {
        Invoke(160);    
    }

    public void Send()
    {
        Invoke(164);    
    }

    public void Delete()
    {
        Invoke(168);    
    }

    public void Cancel()
    {
        Invoke(172);    
    }

    public void Copy(out IAppointment ppolCopy)
    {
        // The copy is read through PropertyGet as an interface pointer, the same way as
        // get_Recipients, so a zero pointer leaves ppolCopy null rather than throwing.
        IntPtr rec = (IntPtr) PropertyGet(176, VarEnum.VT_UNKNOWN);
        if (rec != IntPtr.Zero)
            ppolCopy =
                (IAppointment)
                Marshal2.GetTypedObjectForIUnknown(rec,
                    typeof (IAppointment));
        else
            ppolCopy = null;
    }

    public void Display()
    {
        Invoke(180);    
    }

    public void get_Oid(out int poid)
    {
        // The object identifier is unboxed as a 32-bit signed integer.
        poid = (int) PropertyGet(184, VarEnum.VT_I4); 
    }
}
}
