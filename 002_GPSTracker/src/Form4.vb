''' <summary>
''' Lets the user choose the GPS port. Loading shows the current comport; OK copies the box's text
''' into comport, saves it through absenderspeichern and closes; Cancel closes with nothing changed.
''' The text "AUTO" picks the driver in process (see checkport).
''' </summary>
Public Class Form4

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Form4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        initsprache()
        ComboBox1.Text = comport
    End Sub

    Sub initsprache()
        If Sprache = 0 Then Exit Sub
        Label2.Text = "AUTO: the device's GPS driver. The setting applies from the next start."
        MenuItem1.Text = "Cancel"
    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The port (AUTO for the driver in process) is kept in absender.txt with the sender.
    ''' </summary>
    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        ' Text rather than SelectedIndex, so a port typed by hand is kept exactly as entered.
        comport = ComboBox1.Text
        absenderspeichern()
        Me.Close()
    End Sub
End Class
