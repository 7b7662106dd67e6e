' GPS Tracker's sending, POI66, recipients, settings and menus, through Form1 as the program runs
' it, in German and in English. Sent messages land in the device's outbox (the sms.dll stand-in).
Public Class SendTests
    ''' <summary>
    ''' A fresh temporary file for each test; Start empties it and points DEVICE_OUTBOX at it, so
    ''' Sent reads only this run's messages.
    ''' </summary>
    Private ReadOnly outbox As String = Path.GetTempFileName()
    Private Shared ReadOnly Languages As String() = {"de_DE.UTF-8", "en_US.UTF-8"}

    ' Starts in process on the Berlin fix, with auto accept turned off once the message is built.
    Private Sub Start(ByVal lang As String, ByVal test As Action(Of Form1))
        Install(lang, "AUTO", Berlin)
        File.WriteAllText(outbox, "")
        Environment.SetEnvironmentVariable("DEVICE_OUTBOX", outbox)
        ' This IMEI is the one the POI66 link must carry.
        Environment.SetEnvironmentVariable("DEVICE_IMEI", "356938035643809")
        ' Boxes collects each message box shown as caption, colon and text, so each test counts
        ' only its own boxes.
        Boxes.Clear()
        Run(Sub(f)
                ' The link appears once the first message is built; only then is auto accept
                ' turned off, so each test starts from a built message that no tick will replace.
                WaitFor(Function() f.TextBox1.Text.Contains("maps.google"))
                f.MenuItem10.PerformClick()
                test(f)
            End Sub)
    End Sub

    ''' <summary>
    ''' Each outbox line is one sent SMS: the destination, a tab, then the text with line breaks
    ''' written as a backslash and n.
    ''' </summary>
    Private Function Sent() As String()
        Return File.ReadAllLines(outbox)
    End Function

    ' Senden, answered with Yes, No or nothing; the message boxes it showed.
    Private Function Send(ByVal f As Form1, ByVal ParamArray answers As String()) As String
        Boxes.Clear()
        ' Answers are queued before the click because the boxes appear while the send runs.
        For Each a In answers
            Answer(a)
        Next
        f.MenuItem1.PerformClick()
        Try
            ' The wait is for exactly one box per answer, with 5 as WaitFor's limit, so the number
            ' of answers must match the number of boxes the send shows.
            WaitFor(Function() Boxes.Count = answers.Length, 5)
        Catch ex As TimeoutException
            ' The timeout names the boxes seen so far, which shows which question came or never
            ' came.
            Throw New TimeoutException(String.Join(" / ", Boxes))
        End Try
        Return String.Join(" / ", Boxes)
    End Function

    <Fact>
    Public Sub SendChecksTextTargetAndAddressBeforeAsking()
        For Each lang In Languages
            Dim de = lang.StartsWith("de")
            Start(lang, Sub(f)
                            ' The text check comes before the target check, so an empty text is
                            ' refused even though a valid number is set.
                            f.ComboBox2.SelectedIndex = 0
                            f.TextBox2.Text = "+49 170 1"
                            f.TextBox1.Text = ""
                            ' The text and target captions are German in both languages.
                            Assert.StartsWith("Texteingabe...: ", Send(f, "OK"))
                            f.TextBox1.Text = "Hallo"
                            f.TextBox2.Text = ""
                            Assert.StartsWith("Ziel...: ", Send(f, "OK"))
                            ' In SMS mode an e-mail address is refused, and the box asks for a
                            ' phone number.
                            f.TextBox2.Text = "a@example.org"
                            Assert.StartsWith(If(de, "Ziel...: Bitte wählen Sie eine Zielrufnummer aus.", "Number...: Please select an phone number"), Send(f, "OK"))
                            f.ComboBox2.SelectedIndex = 1
                            ' In SMS to mail a plain number is refused; here the caption depends
                            ' on the language.
                            f.TextBox2.Text = "0170 1"
                            Assert.StartsWith(If(de, "Ziel...: ", "eMail...: "), Send(f, "OK"))
                            ' No sends nothing.
                            f.ComboBox2.SelectedIndex = 0
                            Assert.StartsWith(If(de, "SMS...: Es wird eine SMS an die Nummer 0170 1 gesendet.", "SMS...: It send a SMS to the Number 0170 1 ."), Send(f, "No"))
                            Assert.Empty(Sent())
                            ' A send that fails says so.
                            Environment.SetEnvironmentVariable("DEVICE_OUTBOX", Path.Combine(outbox, "none"))
                            Assert.EndsWith("Fehler...: Die SMS konnte nicht gesendet werden. Sie benötigen ein Pocket PC Phone Edition mit integriertem Handy.", Send(f, "Yes", "OK"))
                        End Sub)
        Next
    End Sub

    <Fact>
    Public Sub SendsSmsAndSmsToMailThroughTheProvidersGateway()
        Start("en_US.UTF-8", Sub(f)
                                 ' 150 x, a two-character line break and 20 y make 172 characters,
                                 ' more than one SMS holds.
                                 Dim text = New String("x"c, 150) & vbNewLine & New String("y"c, 20)
                                 f.TextBox1.Text = text
                                 f.ComboBox2.SelectedIndex = 0
                                 ' "+49 170 1" must go out as "0049 170 1": a leading plus becomes
                                 ' 00.
                                 f.TextBox2.Text = "+49 170 1"
                                 Send(f, "Yes")
                                 f.ComboBox2.SelectedIndex = 1
                                 f.TextBox2.Text = "a@example.org"
                                 ' Providers 0, 3 and 6 send to the gateways 8000, 6245 and 36245,
                                 ' putting the address and a space before the text.
                                 For Each provider In New Integer() {0, 3, 6}
                                     f.ComboBox1.SelectedIndex = provider
                                     Send(f, "Yes")
                                 Next
                                 ' The 13-character address and the space use 14 of the 160
                                 ' characters, leaving 160 − 13 − 1 = 146 for the text.
                                 Dim cut = 160 - Len("a@example.org") - 1
                                 ' Plain SMS keeps the first 160 characters (150 x, the break and
                                 ' 8 y); the row for provider 3 is built with line breaks turned
                                 ' into spaces.
                                 Assert.Equal({"0049 170 1" & vbTab & Left(text, 160).Replace(vbNewLine, "\n"),
                                               "8000" & vbTab & "a@example.org " & Left(text, cut),
                                               "6245" & vbTab & "a@example.org " & Left(text.Replace(vbNewLine, " "), cut),
                                               "36245" & vbTab & "a@example.org " & Left(text, cut)}, Sent())
                             End Sub)
    End Sub

    <Fact>
    Public Sub Poi66SendsThePositionBySmsOrAsALink()
        For Each lang In Languages
            Start(lang, Sub(f)
                            f.TextBox2.Text = "0170 2"
                            ' MenuItem15 turns on POI66 by SMS: the text becomes "gp" plus the
                            ' position in six decimals, and the target becomes the POI66 number.
                            f.MenuItem15.PerformClick()
                            WaitFor(Function() f.TextBox1.Text = "gp 52.515000 13.390000")
                            Assert.Equal("0031 638157313", f.TextBox2.Text)
                            Send(f, "Yes")
                            Assert.Equal({"0031 638157313" & vbTab & "gp 52.515000 13.390000"}, Sent())
                            ' A second click turns it off and restores the target the user had
                            ' typed.
                            f.MenuItem15.PerformClick()
                            Assert.Equal("0170 2", f.TextBox2.Text)
                            ' MenuItem17 is the link mode; its imei comes from DEVICE_IMEI, and
                            ' the position again has six decimals.
                            f.MenuItem17.PerformClick()
                            WaitFor(Function() f.TextBox1.Text.StartsWith("http://www.poi66.com"))
                            Assert.Equal("http://www.poi66.com/maps/addwpt?imei=356938035643809&lat=52.515000&lon=13.390000", f.TextBox1.Text)
                            ' The target box is hidden in this mode, so an empty one asks for nothing.
                            f.TextBox2.Text = ""
                            Boxes.Clear()
                            Answer("OK")
                            f.MenuItem1.PerformClick()
                            Assert.Empty(Boxes)
                            ' Instead of asking anything, the send shows WebBrowser1.
                            Assert.True(f.WebBrowser1.Visible)
                        End Sub)
        Next
    End Sub

    ' Chooses the list entry that contains the text in the contact chooser.
    Private Sub Choose(ByVal entry As String)
        ' The chooser opens modally, and the click does not return until it closes, so the choice
        ' runs from a timer whose ticks the chooser's message loop still dispatches, every 200 ms,
        ' until a form with a list appears.
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each chooser As Form In Application.OpenForms
                                   Dim list = chooser.Controls.OfType(Of ListBox)().FirstOrDefault()
                                   If list IsNot Nothing Then
                                       ' The timer stops first, so each Choose handles exactly one
                                       ' chooser.
                                       t.Stop()
                                       Boxes.Add(chooser.Text & ": " & String.Join(" | ", list.Items.Cast(Of String)()))
                                       ' FindString takes the first entry that begins with the
                                       ' text, ignoring case, so the name must be given as the
                                       ' entry starts (surname first); with no match nothing is
                                       ' selected and OK returns no value.
                                       list.SelectedIndex = list.FindString(entry)
                                       chooser.Controls.OfType(Of Button)().Single().PerformClick()
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    <Fact>
    Public Sub ChoosesTheRecipientFromTheContacts()
        For Each lang In Languages
            Dim de = lang.StartsWith("de")
            Start(lang, Sub(f)
                            ' Windows Mobile 5 and later: the contact chooser.
                            f.ComboBox2.SelectedIndex = 0
                            ' Choose has to be armed before the click that opens the chooser.
                            Choose("Smith")
                            f.Button2.PerformClick()
                            ' The phone chooser lists only contacts that have a mobile number,
                            ' which is why Keller is missing.
                            Assert.Equal(If(de, "Kontakt auswählen...", "Select a Contact...") & ": Bauer, Anna: +49 (171) 2345678 | Smith, Mary: +1 (555) 010-2030", Boxes.Last())
                            ' The chosen number keeps its spaces and brackets; only the plus
                            ' becomes 00.
                            Assert.Equal("001 (555) 010-2030", f.TextBox2.Text)
                            f.ComboBox2.SelectedIndex = 1
                            Choose("Keller")
                            f.Button2.PerformClick()
                            Assert.Equal("jonas@example.com", f.TextBox2.Text)
                        End Sub)
        Next
    End Sub

    ' Run by build-and-test.sh under setarch --uname-2.6, where VersionOS answers 0.
    <Fact, Trait("Device", "Pocket PC 2003")>
    Public Sub ListsTheContactsNumbersAndAddressesOnOlderDevices()
        For Each lang In Languages
            Start(lang, Sub(f)
                            f.Button2.PerformClick()
                            Dim contacts = cerun501.f2
                            Assert.True(contacts.Visible)
                            Assert.Equal({"Bauer, Anna", "Keller, Jonas", "Smith, Mary"}, contacts.ComboBox1.Items.Cast(Of String)())
                            contacts.ComboBox1.SelectedIndex = 1
                            ' Choosing a contact lists all of its addresses and numbers; the image
                            ' index tells them apart: 0 for e-mail and 1 or 2 for the numbers.
                            Assert.Equal({"jonas@example.com:0", "j.keller@example.net:0", "+49 89 555-0100:1", "+49 89 555-0101:2"},
                                         contacts.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & ":" & i.ImageIndex))
                            contacts.ListView1.Items(2).Selected = True
                            contacts.MenuItem2.PerformClick()
                            ' This path cleans the number further than the chooser does: the plus
                            ' becomes 00 and the spaces go but the hyphen stays, so "+49 89
                            ' 555-0100" becomes "004989555-0100".
                            Assert.Equal("004989555-0100", f.TextBox2.Text)
                            Assert.False(contacts.Visible)
                            ' Abbrechen goes back; once closed, "..." opens a new contacts form.
                            f.Button2.PerformClick()
                            ' While hidden, the contacts form is reused by the next "..." click.
                            Assert.Same(contacts, cerun501.f2)
                            Assert.Equal(If(lang.StartsWith("de"), "Abbrechen", "Cancel"), contacts.MenuItem1.Text)
                            contacts.MenuItem1.PerformClick()
                            Assert.False(contacts.Visible)
                            contacts.Close()
                            f.Button2.PerformClick()
                            Assert.NotSame(contacts, cerun501.f2)
                            Assert.True(cerun501.f2.Visible)
                        End Sub)
        Next
    End Sub

    <Fact>
    Public Sub SettingsTakeEffectInTheNextMessageAndSendAndTheSenderStays()
        For Each lang In Languages
            Start(lang, Sub(f)
                            f.MenuItem11.PerformClick()
                            Dim settings = Application.OpenForms.OfType(Of Form2)().Single()
                            Assert.Equal(If(lang.StartsWith("de"), "Einstellungen", "Settings"), settings.Text)
                            settings.TextBox1.Text = "Erika"
                            ' Index 2 must give the UK map link with hl=gb, and the new sender has
                            ' to end the next message.
                            settings.ComboBox1.SelectedIndex = 2
                            ' TextBox2 sets the gateway number that provider index 7 sends to, as
                            ' the send below shows.
                            settings.TextBox2.Text = "9999"
                            settings.MenuItem2.PerformClick()
                            ' With auto accept off, the changes show only once MenuItem9 rebuilds
                            ' the message.
                            f.MenuItem9.PerformClick()
                            WaitFor(Function() f.TextBox1.Text.EndsWith("Erika"))
                            Assert.Contains("http://maps.google.co.uk/maps?ll=52.51500,13.39000&z=199&hl=gb", f.TextBox1.Text)
                            f.ComboBox2.SelectedIndex = 1
                            f.ComboBox1.SelectedIndex = 7
                            f.TextBox2.Text = "a@example.org"
                            Send(f, "Yes")
                            Assert.StartsWith("9999" & vbTab & "a@example.org ", Sent().Single())
                        End Sub)
            ' A new run must still know the sender Erika.
            Run(Sub(f)
                    Assert.Equal("Erika", absender)
                End Sub)
        Next
    End Sub

    <Fact>
    Public Sub TheMenusCopyAndMailShowHelpAndInfoAndOpenTheWebsite()
        For Each lang In Languages
            Dim de = lang.StartsWith("de")
            Dim started = ""
            Start(lang, Sub(f)
                            ' Printed collects the CreateProcess calls these clicks make;
                            ' MenuItem18 must also put the message text on the clipboard.
                            started = Printed(Sub()
                                                  f.MenuItem18.PerformClick()
                                                  Assert.Equal(f.TextBox1.Text, Clipboard.GetText())
                                                  f.MenuItem5.PerformClick()
                                                  f.MenuItem6.PerformClick()
                                              End Sub)
                            ' Help and info each show one box, answered OK, and the test waits for
                            ' both.
                            Answer("OK")
                            f.MenuItem8.PerformClick()
                            Answer("OK")
                            f.MenuItem4.PerformClick()
                            WaitFor(Function() Boxes.Count = 2)
                        End Sub)
            Assert.StartsWith(If(de, "Hilfe/Hinweise...: Die Position wird per SMS gesendet.", "Help/Hints...: The Position will be sent over SMS."), Boxes(0))
            Assert.Contains(If(de, "Autor: Max Mustermann", "Author: Max Mustermann"), Boxes(1))
            Assert.Contains("Version: 1.8.2", Boxes(1))
            ' English adds /asp/en to the website and -en to the mail page's name; the page is
            ' opened from the program folder.
            Assert.Equal({"CreateProcess: tmail.exe ",
                          "CreateProcess: iexplore.exe http://www.softwareshop-net.example" & If(de, "", "/asp/en"),
                          "CreateProcess: iexplore.exe " & Folder & "\mail" & If(de, "", "-en") & ".htm"}, started.Trim().Split({vbLf}, StringSplitOptions.None))
        Next
    End Sub
End Class
