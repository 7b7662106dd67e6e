' GPS Tracker's start and its GPS jobs, through Form1 as the program runs it.
Public Class GpsTests
    ''' <summary>
    ''' Label5 shows the fix's UTC time as local time, so the expected text is built the same way:
    ''' ToLocalTime treats this unspecified DateTime as UTC, and CStr formats it in the current
    ''' culture.
    ''' </summary>
    Private ReadOnly gpsTime As String = CStr(TimeZone.CurrentTimeZone.ToLocalTime(New DateTime(2026, 9, 15, 10, 11, 12)))

    <Fact>
    Public Sub StartsInTheDevicesLanguageReadsItsSettingsAndMovesTheHelper()
        ' Each pass installs afresh in one locale, so menu and label texts must follow the device
        ' language, while the settings file is read the same way in both.
        For Each lang In New String() {"de_DE.UTF-8", "en_US.UTF-8"}
            Install(lang, "")
            ' gps.ini holds three lines, read in order as the provider index (ComboBox1), the send
            ' mode index (ComboBox2) and the target (TextBox2); the exit test expects them written
            ' back in the same order.
            File.WriteAllLines(Path.Combine(Folder, "gps.ini"), {"2", "1", "0049 170 1"})
            Run(Sub(f)
                    Assert.Equal(If(lang.StartsWith("de"), "Senden", "Send"), f.MenuItem1.Text)
                    Assert.Equal(If(lang.StartsWith("de"), "Ihr Anbieter:", "Your Provider:"), f.Label2.Text)
                    Assert.Equal({"2", "1", "0049 170 1", "Max"}, {f.ComboBox1.SelectedIndex.ToString(), f.ComboBox2.SelectedIndex.ToString(), f.TextBox2.Text, absender})
                    ' The start must leave the helper and its library in the gps10 subfolder and
                    ' no opennetcf10.dll in the program folder.
                    Assert.True(File.Exists(Path.Combine(Folder, "gps10", "gpsx.exe")) And File.Exists(Path.Combine(Folder, "gps10", "opennetcf.dll")))
                    Assert.False(File.Exists(Path.Combine(Folder, "opennetcf10.dll")))
                    ' No port is set, so the helper mode asks for one.
                    WaitFor(Function() f.TextBox1.Text.StartsWith(If(lang.StartsWith("de"), "Bitte stellen Sie den COM Port ein.", "Please set a valid GPS Port.")))
                End Sub)
        Next
    End Sub

    <Fact>
    Public Sub HelperModeShowsTheReceiversPositionAndBuildsTheMessage()
        ' With "port" the program runs the gpsx helper on the NMEA file that Install returns,
        ' which has no fix yet, so the position appears only once lines are appended.
        Dim source = Install("C", "port")
        Run(Sub(f)
                WaitFor(Function() f.TextBox1.Text = "Please wait..." & vbNewLine)
                ' MenuItem10 toggles auto accept, which is on at start; turning it off before the
                ' fix shows that the first fix still builds the message.
                f.MenuItem10.PerformClick()
                File.AppendAllLines(source, Berlin)
                ' Helper mode prints five decimals and a single satellite count, and its time line
                ' uses the local form from gpsTime.
                WaitFor(Function() f.Label5.Text.StartsWith("Latitude: 52.51500"))
                Assert.Equal("Latitude: 52.51500|Longitude: 13.39000|Altitude: 34.5m |Time: " & gpsTime & "|Satellites: 11",
                             f.Label5.Text.Replace(vbNewLine, "|"))
                Assert.Equal(source, f.Label6.Text)
                WaitFor(Function() f.TextBox1.Text.StartsWith("I am here:"))
                ' The helper's link carries six decimals; the message ends with a blank line, the
                ' closing line and the sender.
                Assert.Equal("I am here: |http://maps.google.de/maps?ll=52.515000,13.390000&z=199&hl=de&t=h&q=52.515000,13.390000||Best regards...|Max",
                             f.TextBox1.Text.Replace(vbNewLine, "|"))
                ' With auto accept off the message stays until "Pos. accept" builds it again.
                KeepsItsText(f)
                ' MenuItem9 rebuilds the message from the current fix and replaces the text
                ' KeepsItsText left.
                f.MenuItem9.PerformClick()
                WaitFor(Function() f.TextBox1.Text.StartsWith("I am here:"))
                ' GPS restart hands the helper the restart flag.
                f.MenuItem3.PerformClick()
                ' The restart flag is the first line of gpsx.txt in gps10, and the helper must be
                ' running again afterwards.
                Assert.Equal("True", File.ReadAllLines(Path.Combine(Folder, "gps10", "gpsx.txt"))(0))
                Assert.True(GpsxRunning())
            End Sub)
    End Sub

    ''' <summary>
    ''' Puts its own text in the message box and checks that no timer tick replaces it within 1.5 s,
    ''' which holds only while auto accept is off.
    ''' </summary>
    Private Sub KeepsItsText(ByVal f As Form1)
        f.TextBox1.Text = "mine"
        ' Sleeping blocks the UI thread, so a tick that falls due waits; DoEvents then dispatches
        ' it, and an overwrite would show in the assert.
        Threading.Thread.Sleep(1500)
        Application.DoEvents()
        Assert.Equal("mine", f.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub InProcessModeShowsThePositionAndSpeedAndFollowsEveryTickWhenAutoAccepting()
        ' "AUTO" runs the GPS driver in process instead of the helper, and Label6 names it as the
        ' source.
        Dim source = Install("en_US.UTF-8", "AUTO")
        ' Printed collects what the run writes out, including the device calls; the final assert
        ' needs a MessageBeep call with 64 among them.
        Dim beeps = Printed(Sub() Run(Sub(f)
                                          WaitFor(Function() f.TextBox1.Text = "Please wait..." & vbNewLine)
                                          Assert.Equal("AUTO", f.Label6.Text)
                                          ' The first fix builds the message with auto accept off too.
                                          f.MenuItem10.PerformClick()
                                          ' Button1, the accept button, is visible only while auto
                                          ' accept is off.
                                          Assert.True(f.Button1.Visible)
                                          File.AppendAllLines(source, Berlin)
                                          WaitFor(Function() f.TextBox1.Text.StartsWith("I am here:"))
                                          ' In process, the label drops trailing zeros, adds the
                                          ' speed in km/h (10 knots × 1.852 = 18.52) and shows
                                          ' satellites as used/in view.
                                          Assert.Equal("Latitude: 52.515|Longitude: 13.39|Altitude: 34.5m  Speed: 18.52 km/h |Time: " & gpsTime & "|Satellites: 7/11",
                                                       f.Label5.Text.Replace(vbNewLine, "|"))
                                          ' The in-process link has five decimals, against six in
                                          ' helper mode.
                                          Assert.Contains("ll=52.51500,13.39000", f.TextBox1.Text)
                                          KeepsItsText(f)
                                          f.Button1.PerformClick()
                                          WaitFor(Function() f.TextBox1.Text.StartsWith("I am here:"))
                                          ' Auto accept hides Button1 and rebuilds the message on every tick.
                                          f.MenuItem10.PerformClick()
                                          Assert.False(f.Button1.Visible)
                                          ' With auto accept on, the next tick has to overwrite
                                          ' the user's text.
                                          f.TextBox1.Text = "mine"
                                          WaitFor(Function() f.TextBox1.Text.StartsWith("I am here:"))
                                          ' GPS restart reopens the driver and takes the next fix again.
                                          f.MenuItem10.PerformClick()
                                          f.TextBox1.Text = "mine"
                                          f.MenuItem3.PerformClick()
                                          WaitFor(Function() f.TextBox1.Text.StartsWith("I am here:"))
                                      End Sub))
        Assert.Contains("MessageBeep: 64", beeps)
    End Sub

    <Fact>
    Public Sub SynchronisesTheSystemTimeWithTheGpsOnlyWhenAsked()
        ' Giving Berlin to Install puts the fix into the source before the start, so no lines have
        ' to be appended.
        Install("en_US.UTF-8", "AUTO", Berlin)
        Run(Sub(f)
                WaitFor(Function() f.Label5.Text.StartsWith("Latitude: 52.515"))
                ' Answer queues the reply to the next question box; with No, the menu must not set
                ' the clock.
                Answer("No")
                Assert.DoesNotContain("SetSystemTime", Printed(Sub() f.MenuItem12.PerformClick()))
                Answer("Yes")
                ' With Yes, the clock is set to the fix time in UTC, not to the local time that
                ' Label5 shows.
                Assert.Contains("SetSystemTime: 2026-09-15 10:11:12.000 UTC", Printed(Sub() f.MenuItem12.PerformClick()))
            End Sub)
        ' The helper has written no time yet: asking does not stop the program.
        Install("en_US.UTF-8", "")
        Run(Sub(f)
                Answer("Yes")
                ' Only the absence of an exception counts here; the printed output is not checked.
                Printed(Sub() f.MenuItem12.PerformClick())
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowsTheLastAcceptedPositionAndItsLink()
        Install("de_DE.UTF-8", "AUTO", Berlin)
        Run(Sub(f)
                ' The German message means a fix has been accepted, so a last accepted position
                ' exists before Form5 opens.
                WaitFor(Function() f.TextBox1.Text.StartsWith("Ich bin hier:"))
                f.MenuItem20.PerformClick()
                Dim shown = Application.OpenForms.OfType(Of Form5)().Single()
                ' The link part comes from the form's own google function, so this checks Form5's
                ' layout and not the link format.
                Assert.Equal("Breitengrad: " & latx & "|Längengrad: " & lonx & "||" & f.google(latx, lonx).Replace(vbNewLine, "|"),
                             shown.TextBox1.Text.Replace(vbNewLine, "|"))
                shown.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub TheGpsPortDialogChoosesTheSourceFromTheNextStartOn()
        Install("de_DE.UTF-8", "port", Berlin)
        Run(Sub(f)
                f.MenuItem16.PerformClick()
                Dim port = Application.OpenForms.OfType(Of Form4)().Single()
                ' The port dialog opens with the current source, which is the NMEA file that
                ' "port" installed.
                Assert.Equal(Path.Combine(Folder, "test.nmea"), port.ComboBox1.Text)
                port.ComboBox1.Text = "AUTO"
                port.MenuItem2.PerformClick()
            End Sub)
        ' absender.txt holds the sender on its first line and the GPS source on its second, so
        ' MenuItem2 only stores the choice for the next start.
        Assert.Equal({"Max", "AUTO"}, File.ReadAllLines(Path.Combine(Folder, "absender.txt")))
        Run(Sub(f)
                ' Only the in-process label carries a speed, so Geschwindigkeit shows that the new
                ' start used AUTO.
                WaitFor(Function() f.Label5.Text.Contains("Geschwindigkeit: "))
                Assert.Equal("AUTO", f.Label6.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub TheSendModeShowsTheProviderOnlyForSmsToMail()
        Install("C", "AUTO")
        Run(Sub(f)
                ' Index 0 is SMS and index 1 is SMS to mail, the only mode that needs the provider
                ' list.
                f.ComboBox2.SelectedIndex = 0
                Assert.False(f.ComboBox1.Visible)
                f.ComboBox2.SelectedIndex = 1
                Assert.True(f.ComboBox1.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ExitSavesTheSettingsAndStopsTheHelper()
        Install("C", "port", Berlin)
        Run(Sub(f)
                ' Waiting until the helper runs first makes its stop on exit observable.
                WaitFor(Function() GpsxRunning())
                f.ComboBox1.SelectedIndex = 3
                f.ComboBox2.SelectedIndex = 1
                f.TextBox2.Text = "a@example.org"
                ' MenuItem19 exits: the helper must stop, and gps.ini must hold the three settings
                ' in the order the start reads them.
                f.MenuItem19.PerformClick()
                WaitFor(Function() Not GpsxRunning())
            End Sub)
        Assert.Equal({"3", "1", "a@example.org"}, File.ReadAllLines(Path.Combine(Folder, "gps.ini")))
    End Sub
End Class
