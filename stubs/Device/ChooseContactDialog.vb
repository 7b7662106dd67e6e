' Stand-in for Windows Mobile 5's contact chooser: lists the device's contacts (part 003's
' OutlookSession) that have the required property and hands back the chosen value.
Imports InTheHand.WindowsMobile.PocketOutlook

Namespace Microsoft.WindowsMobile.Forms
    Public Class ChooseContactDialog
        ''' <summary>
        ''' ChooseContactOnly is never read in this stub, whereas the Windows Mobile dialog, when it
        ''' is set, picks a whole contact instead of one property.
        ''' </summary>
        Public ChooseContactOnly As Boolean
        Public Title As String
        Public RequiredProperties As ContactProperty()
        Public SelectedPropertyValue As String

        Public Function ShowDialog() As DialogResult
            Dim values As New List(Of String)
            Dim list As New ListBox With {.Dock = DockStyle.Fill}
            Using session As New OutlookSession()
                Dim contacts = session.Contacts.Items
                For i = 0 To contacts.Count - 1
                    Dim value As String
                    If RequiredProperties(0) = ContactProperty.Email1Address Then
                        value = contacts(i).Email1Address
                    Else
                        value = contacts(i).MobileTelephoneNumber
                    End If
                    If value <> "" Then
                        values.Add(value)
                        list.Items.Add(contacts(i).FileAs & ": " & value)
                    End If
                Next
            End Using
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Dim form As New Form With {.Text = Title, .AcceptButton = ok}
            form.Controls.Add(list)
            form.Controls.Add(ok)
            Dim result = form.ShowDialog()
            If result = DialogResult.OK And list.SelectedIndex >= 0 Then SelectedPropertyValue = values(list.SelectedIndex)
            Return result
        End Function
    End Class
End Namespace
