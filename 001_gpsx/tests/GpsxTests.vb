' gpsx runs as the device runs it: its own process in a folder holding gpsx.exe, its GPS library,
' the Coredll stand-in and gpsx.txt.
Public Class GpsxTests
    ''' <summary>
    ''' Each test instance gets its own temporary folder, and the "N" format gives 32 hex digits
    ''' without hyphens.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "gpsx-" & Guid.NewGuid().ToString("N"))

    Private Function Start(ByVal port As String) As Process
        Directory.CreateDirectory(folder)
        Dim here = Path.GetDirectoryName(GetType(GpsxTests).Assembly.Location)
        For Each name In New String() {"gpsx.exe", "opennetcf.dll", "libCoredll.so", "libcoredll.so"}
            File.Copy(Path.Combine(here, name), Path.Combine(folder, name))
        Next
        ' Line one is the restart flag, line two the stop flag and line three the NMEA source;
        ' Lines waits for gpsx to set line one back to False.
        File.WriteAllLines(Path.Combine(folder, "gpsx.txt"), New String() {"True", "False", port})
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(folder, "gpsx.exe") & """")
        info.UseShellExecute = False
        info.RedirectStandardError = True
        ' MONO_IOMAP=all makes mono map the program's Windows-style paths, with backslashes and
        ' any letter case, onto this file system.
        info.EnvironmentVariables("MONO_IOMAP") = "all"
        info.EnvironmentVariables("LANG") = "C"
        Return Process.Start(info)
    End Function

    Private Function Lines(ByVal count As Integer) As String()
        Dim deadline = Date.Now.AddSeconds(20)
        Do
            Threading.Thread.Sleep(300)
            Try
                Dim l = File.ReadAllLines(Path.Combine(folder, "gpsx.txt"))
                ' A read can fail while gpsx rewrites the file, so IOExceptions are retried; when
                ' four or more lines are wanted, a latitude of 0 means no fix has been written
                ' yet.
                If l.Length >= count AndAlso l(0) = "False" AndAlso (count < 4 OrElse l(3) <> "0") Then Return l
            Catch ex As IOException
            End Try
        Loop Until Date.Now > deadline
        ' After 20 seconds the file is returned as it stands, so the asserts report what gpsx did
        ' write.
        Return File.ReadAllLines(Path.Combine(folder, "gpsx.txt"))
    End Function

    Private Function [Stop](ByVal gpsx As Process) As String
        ' Setting the stop flag makes gpsx exit, and stderr is read only after the exit, once
        ' everything has been printed.
        File.WriteAllLines(Path.Combine(folder, "gpsx.txt"), New String() {"False", "True", ""})
        Assert.True(gpsx.WaitForExit(20000))
        Return gpsx.StandardError.ReadToEnd()
    End Function

    ' How often the process holds the NMEA source open: one receiver opens it once.
    Private Function Readers(ByVal gpsx As Process, ByVal nmea As String) As Integer
        Dim ls As New ProcessStartInfo("ls", "-l /proc/" & gpsx.Id & "/fd")
        ls.UseShellExecute = False
        ls.RedirectStandardOutput = True
        ' Each descriptor link whose target ends with the NMEA path counts as one open reader.
        Return Process.Start(ls).StandardOutput.ReadToEnd().Split(ChrW(10)).Count(Function(l) l.EndsWith(nmea))
    End Function

    <Fact>
    Public Sub WritesThePositionFromTheReceiverEverySecondAndStopsOnTheFlag()
        Dim nmea = Path.Combine(folder, "south-west.nmea")
        Directory.CreateDirectory(folder)
        File.WriteAllLines(nmea, New String() {
            "$GPGSV,3,1,11,03,03,111,00,04,15,270,00,06,01,010,00,13,06,292,00*74",
            "$GPGGA,101112.00,3352.128,S,15112.558,W,1,07,1.0,22.5,M,,M,,*6C",
            "$GPRMC,101112.00,A,3352.128,S,15112.558,W,0.5,54.7,150926,,*1D"})
        Dim gpsx = Start(nmea)
        Dim l = Lines(8)
        Assert.Equal(New String() {"False", "False", nmea}, l.Take(3).ToArray())
        ' 3352.128 S is 33 + 52.128/60 = 33.8688, negated for south; 15112.558 W gives -(151 +
        ' 12.558/60) = -151.2093.
        Assert.Equal(-33.8688, CDbl(l(3)), 4)
        Assert.Equal(-151.2093, CDbl(l(4)), 4)
        Assert.Equal(22.5, CDbl(l(5)))
        ' 11 is the satellites in view from GSV, not the 07 used in GGA.
        Assert.Equal("11", l(6))
        Assert.Equal(New DateTime(2026, 9, 15, 10, 11, 12), CDate(l(7)))
        Dim receivers = Readers(gpsx, nmea)
        Dim beeps = [Stop](gpsx)
        ' The restart flag read at the start stopped each receiver started before it.
        Assert.Equal(1, receivers)
        ' 64 and 32 are MB_ICONASTERISK and MB_ICONQUESTION, and the question beep must come last.
        Assert.Contains("MessageBeep: 64", beeps)
        Assert.EndsWith("MessageBeep: 32", beeps.Trim())
    End Sub

    <Fact>
    Public Sub WithoutAPortStartsNoReceiverAndWritesOnlyTheFlagsAndThePort()
        Dim gpsx = Start("")
        ' The pause gives a receiver time to write a position before Lines(3) checks that none was
        ' written.
        Threading.Thread.Sleep(2500)
        Assert.Equal(New String() {"False", "False", ""}, Lines(3))
        [Stop](gpsx)
    End Sub
End Class
