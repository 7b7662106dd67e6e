''' <summary>
''' Fills ComboBox1 with Pocket Outlook contacts sorted by FileAs, and when one is picked, lists its
''' non-empty e-mail addresses, phone numbers and fax numbers in ListView1. Choosing an entry hides
''' the form, strips the entry to digits and letters with "+" turned into "00", writes it to
''' cerun501.t2 and returns focus to cerun501.f1. The shared flag cerun501.Power is cleared while
''' the contacts load, so the selection handler does nothing until the combo is filled. It is then
''' set again before index 0 is selected, which fills the list for the first contact.
''' </summary>
Public Class Form3

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Showing and refreshing the form before the slow contact load lets the window paint first,
    ''' and DoEvents runs any pending paint messages.
    ''' </summary>
    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Show()
        Me.Refresh()
        initsprache()
        Application.DoEvents()
        display()
        cerun501.Power = False
        loadkontakte()
    End Sub
    Sub initsprache()
        ' A Sprache value of 0 keeps the designer texts; any other value switches the labels to
        ' English.
        If cerun501.Sprache = 0 Then Exit Sub
        Me.Text = "Contacts"
        Label1.Text = "Contact:"
        Me.MenuItem1.Text = "Cancel"
        ListView1.Columns(0).Text = "Number/eMail"
    End Sub
    Sub display()
        ComboBox1.Width = Me.Width - ComboBox1.Left - 4
        ' Uses the left offset as the right margin too: with Left 4 and a form width of 240, the
        ' list is 232 wide.
        ListView1.Width = Me.Width - ListView1.Left * 2
        ListView1.Height = Me.Height - ListView1.Top - 4
    End Sub
    Sub loadkontakte()
        ' A failing step is skipped; with no contacts the loop does not run, and setting
        ' SelectedIndex to 0 on an empty combo raises an error that is skipped, so the list stays
        ' empty.
        On Error Resume Next
        mouse(11)
        Dim contacts As InTheHand.WindowsMobile.PocketOutlook.ContactCollection
        Dim o As New InTheHand.WindowsMobile.PocketOutlook.OutlookSession
        contacts = o.Contacts.Items
        contacts.Sort("[FileAs]", False)
        Dim i, f As Object
        For i = 0 To contacts.Count - 1
            f = contacts(i).FileAs
            ComboBox1.Items.Add(f)
        Next
        o.Dispose()
        mouse(0)
        ' Power is set again before SelectedIndex is assigned, so that assignment's
        ' SelectedIndexChanged event loads the first contact's entries.
        cerun501.Power = True
        ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        ' Cancel leaves cerun501.t2 unchanged.
        cerun501.f1.Focus()
        Me.Hide()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        On Error Resume Next
        If cerun501.Power = False Then Exit Sub
        Dim contact As InTheHand.WindowsMobile.PocketOutlook.Contact
        Dim o As New InTheHand.WindowsMobile.PocketOutlook.OutlookSession
        ' The combo entries were added in the order of o.Contacts.Items sorted by FileAs, so the
        ' combo index picks the same contact in the same order.
        Dim items = o.Contacts.Items
        items.Sort("[FileAs]", False)
        contact = items(ComboBox1.SelectedIndex)
        ' E-mail addresses are listed first, then the phone and fax numbers in this fixed order.
        ListView1.Items.Clear()
        If contact.Email1Address <> "" Then listadd(0, contact.Email1Address)
        If contact.Email2Address <> "" Then listadd(0, contact.Email2Address)
        If contact.Email3Address <> "" Then listadd(0, contact.Email3Address)
        If contact.BusinessTelephoneNumber <> "" Then listadd(1, contact.BusinessTelephoneNumber)
        If contact.BusinessFaxNumber <> "" Then listadd(2, contact.BusinessFaxNumber)
        If contact.Business2TelephoneNumber <> "" Then listadd(1, contact.Business2TelephoneNumber)
        If contact.CarTelephoneNumber <> "" Then listadd(1, contact.CarTelephoneNumber)
        If contact.Home2TelephoneNumber <> "" Then listadd(1, contact.Home2TelephoneNumber)
        If contact.HomeFaxNumber <> "" Then listadd(2, contact.HomeFaxNumber)
        If contact.HomeTelephoneNumber <> "" Then listadd(1, contact.HomeTelephoneNumber)
        If contact.MobileTelephoneNumber <> "" Then listadd(1, contact.MobileTelephoneNumber)
        If contact.PagerNumber <> "" Then listadd(1, contact.PagerNumber)
        If contact.RadioTelephoneNumber <> "" Then listadd(1, contact.RadioTelephoneNumber)
        o.Dispose()
    End Sub

    ''' <summary>
    ''' In the calls, bild is 0 for e-mail, 1 for phone and 2 for fax.
    ''' </summary>
    Sub listadd(ByVal bild, ByVal eintrag)
        eintrag = Replace(eintrag, "(", "")
        eintrag = Replace(eintrag, ")", "")
        Dim ee As New ListViewItem
        ListView1.Items.Add(ee)
        ee.Text = eintrag
        ee.ImageIndex = bild
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        On Error Resume Next
        ' With no entry selected the form stays open and the target is kept.
        If ListView1.SelectedIndices.Count = 0 Then Exit Sub
        Me.Hide()
        Dim a
        Dim eintrag
        a = ListView1.SelectedIndices(0)
        eintrag = ListView1.Items(a).Text
        ' For example, "+49 (30) 123" becomes "0049 (30) 123", then "0049(30)123", then
        ' "004930123".
        eintrag = Replace(eintrag, "+", "00")
        eintrag = Replace(eintrag, " ", "")
        eintrag = Replace(eintrag, "(", "")
        eintrag = Replace(eintrag, ")", "")
        eintrag = Replace(eintrag, "[", "")
        eintrag = Replace(eintrag, "]", "")
        cerun501.t2.Text = eintrag
        cerun501.f1.Focus()
        cerun501.f1.Refresh()
    End Sub

    Private Sub Label1_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.ParentChanged

    End Sub

    Private Sub Form3_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        display()
    End Sub

    ''' <summary>
    ''' Only closing sets cerun501.cx; Cancel and choosing an entry just hide the form.
    ''' </summary>
    Private Sub Form3_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        cerun501.cx = True
    End Sub
End Class
