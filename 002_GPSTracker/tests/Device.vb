' Runs GPS Tracker as the device would, in its own folder (where the tests' copy of it lies), on a
' thread of its own with a message loop, and reads what the device's stand-ins print.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Device
    Public ReadOnly Folder As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)

    Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    Declare Function open Lib "libc" (ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    Declare Function close Lib "libc" (ByVal fd As Integer) As Integer

    ' An NMEA file: Berlin, 10 knots, 7 of 11 satellites, 15 September 2026 10:11:12 UTC.
    Public ReadOnly Berlin As String() = {
        "$GPGSV,3,1,11,03,03,111,00,04,15,270,00,06,01,010,00,13,06,292,00*74",
        "$GPGGA,101112.00,5230.900,N,01323.400,E,1,07,1.0,34.5,M,,M,,*6C",
        "$GPRMC,101112.00,A,5230.900,N,01323.400,E,10.0,54.7,150926,,*1D"}

    ' Lays the folder out as installed, with gpsx and its library beside the tracker, and writes
    ' the sender and port; the port AUTO is the driver in process, reading the NMEA file. The
    ' settings that live only in memory start as a new start of the program has them.
    Public Function Install(ByVal lang As String, ByVal port As String, ByVal ParamArray nmea As String()) As String
        land = 0
        smstomail = Nothing
        Dim built = Path.Combine(Folder, "..", "..", "..", "..", "out", "gpsx")
        Directory.CreateDirectory(Path.Combine(Folder, "gps10"))
        For Each name In New String() {"gpsx.exe", "opennetcf.dll", "gpsx.txt"}
            File.Delete(Path.Combine(Folder, "gps10", name))
        Next
        File.Copy(Path.Combine(built, "gpsx.exe"), Path.Combine(Folder, "gpsx.exe"), True)
        File.Copy(Path.Combine(built, "opennetcf.dll"), Path.Combine(Folder, "opennetcf10.dll"), True)
        File.Copy(Path.Combine(Folder, "libCoredll.so"), Path.Combine(Folder, "gps10", "libCoredll.so"), True)
        Dim source = Path.Combine(Folder, "test.nmea")
        File.WriteAllLines(source, nmea)
        If port = "" Then
            File.WriteAllLines(Path.Combine(Folder, "absender.txt"), {"Max", ""})
        Else
            File.WriteAllLines(Path.Combine(Folder, "absender.txt"), {"Max", If(port = "AUTO", port, source)})
        End If
        File.Delete(Path.Combine(Folder, "gps.ini"))
        Environment.SetEnvironmentVariable("LANG", lang)
        Environment.SetEnvironmentVariable("GPS_NMEA", source)
        Return source
    End Function

    ' Starts GPS Tracker on its own thread, runs the test there and closes it again. The thread
    ' formats as the invariant culture, whatever this machine's.
    Public Sub Run(ByVal test As Action(Of Form1))
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Dim f As New Form1
                                 Try
                                     f.Show()
                                     test(f)
                                 Catch ex As Exception
                                     failure = ex
                                 Finally
                                     f.Close()
                                     ' A helper that the test left running ends with it.
                                     For Each p In Helpers()
                                         p.Kill()
                                         p.WaitForExit()
                                     Next
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        ui.Start()
        ui.Join()
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Lets the program run until the condition holds.
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 15)
        Dim deadline = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > deadline Then Throw New TimeoutException("The program never got there.")
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
    End Sub

    ' The message boxes answered so far: caption, a colon and the text.
    Public ReadOnly Boxes As New List(Of String)

    ' Answers the next message box that has a button of that text.
    Public Sub Answer(ByVal button As String)
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each box As Form In Application.OpenForms
                                   For Each c As Control In box.Controls
                                       If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = button Then
                                           t.Stop()
                                           Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           Boxes.Add(box.Text & ": " & If(text Is Nothing, "", text.GetValue(box)))
                                           CType(c, Button).PerformClick()
                                           Return
                                       End If
                                   Next
                               Next
                           End Sub
        t.Start()
    End Sub

    ' What the device's native stand-ins print on stderr while the action runs.
    Public Function Printed(ByVal action As Action) As String
        Dim log = Path.GetTempFileName()
        Dim saved = dup(2)
        Dim fd = open(log, &H241, &H1B6)
        dup2(fd, 2)
        close(fd)
        Try
            action()
        Finally
            dup2(saved, 2)
            close(saved)
        End Try
        Printed = File.ReadAllText(log)
        File.Delete(log)
    End Function

    ' The gpsx helpers running from the program's gps10 folder.
    Public Function Helpers() As Process()
        Dim found As New List(Of Process)
        For Each p In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(p, "cmdline")).Contains(Path.Combine(Folder, "gps10")) Then found.Add(Process.GetProcessById(CInt(Path.GetFileName(p))))
            Catch ex As Exception
            End Try
        Next
        Return found.ToArray()
    End Function

    Public Function GpsxRunning() As Boolean
        Return Helpers().Length > 0
    End Function
End Module
