' GPS Tracker's own members of the helper module that it shares with gpsx (001_gpsx/src/cerun501.vb).
Imports TapiLib

Partial Module cerun501
    ' Set in Form1_Load: the main form, the contacts form, the message and target boxes and the
    ' two timers (Timer1 in process, Timer2 for the helper).
    Public f1 As Form1
    Public f2 As Form3
    Public t1 As TextBox
    Public t2 As TextBox
    Public tx1 As System.Windows.Forms.Timer
    Public tx2 As System.Windows.Forms.Timer
    ' The GPS Intermediate Driver, read in process.
    Public gps As New Global.GPS.Gps
    ' The maps country (0 to 5, see google), the own service's gateway number, the target kept
    ' while POI66 SMS is on, and the last position a message builder took.
    Public land As Integer
    Public smstomail As String
    Public oldnumber As String
    Public latx
    Public lonx

    ' The GPS Port dialog's automatic choice, kept as the port AUTO: the driver in process instead
    ' of the gpsx helper on comport.
    Public ReadOnly Property checkport As Boolean
        Get
            Return comport = "AUTO"
        End Get
    End Property

    ' The phone's IMEI, of phone line n.
    Public Function imeiNumber(ByVal n)
        imeiNumber = New Tapi().GetIMEI(n)
    End Function

    Public Function MsgBoxB(ByVal text, ByVal style, ByVal title)
        MsgBoxB = MsgBox(text, style, title)
    End Function

    ' The shareware step: the demo shows its information. No key exists, so it stays the demo.
    Public Sub ShareReg()
        If Share = True Then Programminfo2()
    End Sub
End Module
