Public Class Form5

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows the last accepted position and its maps link as text: the device's browser view has
    ''' no engine here.
    ''' </summary>
    Private Sub Form5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ret = vbNewLine
        If Sprache = 0 Then
            TextBox1.Text = "Breitengrad: " & latx & ret & "Längengrad: " & lonx & ret & ret
        Else
            Me.Text = "My position"
            MenuItem1.Text = "Back"
            TextBox1.Text = "Latitude: " & latx & ret & "Longitude: " & lonx & ret & ret
        End If
        TextBox1.Text += f1.google(latx, lonx)
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub
End Class
