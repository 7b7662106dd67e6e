Public Class Form2

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        initsprache()
        TextBox1.Text = absender
        ComboBox1.SelectedIndex = land
        TextBox2.Text = smstomail
    End Sub

    Sub initsprache()
        ' Sprache 0 keeps the German designer texts.
        If Sprache = 0 Then Exit Sub
        Me.Text = "Settings"
        Label1.Text = "Sender (name):"
        Label3.Text = "Own service (number):"
        MenuItem1.Text = "Cancel"
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The sender, the maps country and the own service's number apply to the next message and
    ''' send; the sender is also written to absender.txt.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        absender = TextBox1.Text
        land = ComboBox1.SelectedIndex
        smstomail = TextBox2.Text
        absenderspeichern()
        Me.Close()
    End Sub
End Class
