' Shows a live GPS fix and turns it into a message that can be sent from the device. When
' checkport is true, the fix comes from the GPS library's driver, polled by Timer1. Otherwise it
' comes from lines of gps10\gpsx.txt next to the gpsx.exe helper this form launches, polled by
' Timer2. On the first nonzero latitude after sx is cleared, or on every tick in automatic mode, a
' builder writes TextBox1 as a map link, a "gp" command or a waypoint URL, depending on the two
' POI66 menu items. MenuItem1 then sends it as plain SMS, sends it through a provider's
' SMS-to-mail number, or opens it in the embedded browser. Settings persist in gps.ini, and shared
' module variables such as Pfad, Sprache, sx, comport, latx and lonx are read and written across
' these handlers.
Imports GPS
Imports System.IO
Imports System.Text
Imports Microsoft.WindowsCE.Forms
Imports TapiLib
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsMobile.Forms
Imports InTheHand.WindowsMobile.PocketOutlook
Imports OpenNETCF.Phone

Public Class Form1

    ''' <summary>
    ''' Runs on exit. It saves the three settings lines first, then stops the driver and rewrites
    ''' the first three lines of gpsx.txt. The two flags here are in the opposite order from the
    ''' True/False pair that Load and MenuItem3 write for the helper. Under On Error Resume Next, a
    ''' missing gps10 folder just skips the write.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        On Error Resume Next
        speichern()

        gps.Close()
        Pfad = apath()
        Dim fa As StreamWriter = File.CreateText(Pfad & "gps10\gpsx.txt")
        fa.WriteLine(False)
        fa.WriteLine(True)
        fa.WriteLine(comport)
        fa.Flush()
        fa.Close()
    End Sub

    ''' <summary>
    ''' Startup order matters. initsprache sets Sprache before addCombo uses it to choose the last
    ''' provider entry. addCombo fills both lists before lesen assigns SelectedIndex, because an
    ''' index beyond the item count would fail and, under On Error Resume Next, leave that box
    ''' unselected.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        app = "GPS Tracker"
        exe = "gps tracker.exe"
        ver = "1.8.2"
        Share = True
        initsprache()
        addCombo()
        display()
        lesen()
        absenderlesen()

        ' Publishes this form, a Form3 instance, both text boxes and both timers through shared
        ' variables so code outside this class can reach them.
        f1 = Me
        f2 = New Form3
        t1 = TextBox1
        t2 = TextBox2
        tx1 = Timer1
        tx2 = Timer2

        ' One-time relocation: when opennetcf10.dll still sits in the application folder, it is
        ' moved into the gps10 subfolder along with gpsx.exe and gpsx.txt, which is where every
        ' later path in this form points. Pfad here is the value lesen just set.
        If File.Exists(Pfad & "opennetcf10.dll") Then
            Directory.CreateDirectory(Pfad & "gps10")
            File.Move(Pfad & "opennetcf10.dll", Pfad & "gps10\opennetcf.dll")
            File.Move(Pfad & "gpsx.exe", Pfad & "gps10\gpsx.exe")
            File.Move(Pfad & "gpsx.txt", Pfad & "gps10\gpsx.txt")
        End If

        ' checkport chooses the data source. True opens the GPS library and enables Timer1. False
        ' writes the flags file (True, False, port), starts gpsx.exe and enables Timer2, which
        ' reads positions back from that file. In both cases sx is cleared so the first valid fix
        ' builds a message.
        If checkport Then
            gps.Open()
            sx = False
            tx1.Enabled = True
        Else
            Pfad = apath()
            Dim fa As StreamWriter = File.CreateText(Pfad & "gps10\gpsx.txt")
            fa.WriteLine(True)
            fa.WriteLine(False)
            fa.WriteLine(comport)
            fa.Flush()
            fa.Close()
            sx = False
            tx2.Enabled = True
            Shellx(Pfad & "gps10\gpsx.exe", "")
            ' Timer3 fires once after the helper has been launched, switching itself off and
            ' calling mouse(0).
            Timer3.Enabled = True
        End If

        Call ShareReg()

    End Sub

    ''' <summary>
    ''' Sprache 0 keeps the captions set in the designer; any other value relabels the menus, labels
    ''' and button in English.
    ''' </summary>
    Sub initsprache()
        readSprache()
        If Sprache = 0 Then
        Else
            MenuItem1.Text = "Send"
            MenuItem2.Text = "Menu"
            MenuItem3.Text = "GPS restart"
            MenuItem9.Text = "Pos. accept"
            MenuItem10.Text = "Pos. accept autom."
            MenuItem11.Text = "Settings..."
            MenuItem12.Text = "Sync. Systemtime"
            MenuItem13.Text = "Help"
            MenuItem8.Text = "Help/Hints..."
            MenuItem18.Text = "Copy && mail"
            MenuItem19.Text = "Exit"
            MenuItem20.Text = "Show my position"

            Label2.Text = "Your Provider:"
            Label4.Text = "Sending as:"
            Label3.Text = "To:"
            Button1.Text = "Get Position"
        End If
    End Sub


    ''' <summary>
    ''' Picks the layout by aspect ratio. A width/height of 1 or more (320x240 gives 1.33) shows the
    ''' compact two-line Label7; a taller screen (240x320 gives 0.75) shows the detailed Label5.
    ''' Resize calls this again when the screen turns.
    ''' </summary>
    Sub display()
        Dim arx = Me.Width / Me.Height
        If arx >= 1 Then
            Label5.Visible = False
            Label7.Visible = True
        Else
            Label5.Visible = True
            Label7.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reads gps.ini in the order speichern writes it: provider index, send-mode index, target. The
    ''' text lines are converted implicitly to integers. A missing file or bad line is skipped by On
    ''' Error Resume Next, leaving the controls unchanged.
    ''' </summary>
    Sub lesen()
        On Error Resume Next

        Pfad = apath()
        Dim newReader As StreamReader = New StreamReader(Pfad & "gps.ini", Encoding.Default)
        ComboBox1.SelectedIndex = newReader.ReadLine
        ComboBox2.SelectedIndex = newReader.ReadLine
        TextBox2.Text = newReader.ReadLine
        newReader.Close()
    End Sub

    ''' <summary>
    ''' Writes the three settings lines that lesen reads back; any change to their order or count
    ''' must be made in lesen too.
    ''' </summary>
    Sub speichern()
        On Error Resume Next

        Pfad = apath()
        Dim fa As StreamWriter = File.CreateText(Pfad & "gps.ini")
        fa.WriteLine(ComboBox1.SelectedIndex)
        fa.WriteLine(ComboBox2.SelectedIndex)
        fa.WriteLine(TextBox2.Text)
        fa.Flush()
        fa.Close()
    End Sub

    ''' <summary>
    ''' Item order is significant. In MenuItem1_Click the provider index selects the gateway number:
    ''' 0 to 6 are fixed numbers and 7 uses the configurable smstomail. In every handler that
    ''' switches on it, send-mode index 0 means plain SMS and 1 means SMS-to-mail. The eighth
    ''' provider entry is added only when Sprache is 0 or 1.
    ''' </summary>
    Sub addCombo()
        ComboBox1.Items.Add("D1 (T-Mobile DE)")
        ComboBox1.Items.Add("D2 (Vodaphone DE)")
        ComboBox1.Items.Add("e+ (ePlus DE)")
        ComboBox1.Items.Add("o2 (o2 DE)")
        ComboBox1.Items.Add("Swisscom (CH)")
        ComboBox1.Items.Add("Telering (AT)")
        ComboBox1.Items.Add("AT&T (USA)")
        If Sprache = 0 Then
            ComboBox1.Items.Add("Eigener Service")
        End If

        If Sprache = 1 Then
            ComboBox1.Items.Add("Own Service")
        End If


        ComboBox2.Items.Add("SMS")
        ComboBox2.Items.Add("SMS-eMail")

    End Sub

    ''' <summary>
    ''' Fills the target box. Below OS version 2005 it shows Form3, recreated first when cx is set.
    ''' Otherwise the system contact chooser requires a mobile number in SMS mode or an e-mail
    ''' address in mail mode. A "+" in the chosen value becomes "00", so "+12345" is stored as
    ''' "0012345".
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        On Error Resume Next
        If VersionOS() < 2005 Then
            InputPanel1.Enabled = False
            If cx Then
                cx = False
                f2 = New Form3
            End If
            f2.Show()
        Else
            Dim ccd As New ChooseContactDialog()
            ccd.ChooseContactOnly = False
            If Sprache = 0 Then ccd.Title = "Kontakt auswählen..."
            If Sprache = 1 Then ccd.Title = "Select a Contact..."
            Select Case ComboBox2.SelectedIndex
                Case 0
                    ccd.RequiredProperties = New ContactProperty() {ContactProperty.MobileTelephoneNumber}
                Case 1
                    ccd.RequiredProperties = New ContactProperty() {ContactProperty.Email1Address}
            End Select
            ccd.ShowDialog()
            TextBox2.Text = ""
            TextBox2.Text = ccd.SelectedPropertyValue.ToString
            TextBox2.Text = Replace(TextBox2.Text, "+", "00")
        End If
    End Sub

    ''' <summary>
    ''' Polls the GPS library on each tick. A latitude of exactly 0 counts as no fix yet: the wait
    ''' text goes into TextBox1 and no message is built.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        On Error Resume Next
        Label6.Text = "AUTO"
        Dim ret = vbNewLine
        Dim pos

        If Sprache = 0 Then
            If gps.GetPosition.Latitude = 0 Then TextBox1.Text = "Bitte warten..." & ret
            If comport = "" And checkport = False Then TextBox1.Text = "Bitte stellen Sie den COM Port ein. Siehe Menü > Einstellungen."
            pos = "Breitengrad: " & gps.GetPosition.Latitude & ret
            pos += "Längengrad: " & gps.GetPosition.Longitude & ret
            pos += "Höhe: " & gps.GetPosition.SeaLevelAltitude & "m " & " "
            ' Speed is multiplied by 1.852 to turn knots into km/h, so 10 knots shows as 18.52
            ' km/h. The GPS time is treated as UTC and shifted to the device's local time zone.
            pos += "Geschwindigkeit: " & FormatNumber(gps.GetPosition.Speed * 1.852, 2) & " km/h " & ret
            pos += "Zeit: " & TimeZone.CurrentTimeZone.ToLocalTime(gps.GetPosition.Time) & ret
            pos += "Satelliten: " & gps.GetPosition.SatelliteCount & "/" & gps.GetPosition.SatellitesInViewCount
        Else
            If gps.GetPosition.Latitude = 0 Then TextBox1.Text = "Please wait..." & ret
            If comport = "" And checkport = False Then TextBox1.Text = "Please set a valid GPS Port. See Menu > GPS Port."
            pos = "Latitude: " & gps.GetPosition.Latitude & ret
            pos += "Longitude: " & gps.GetPosition.Longitude & ret
            pos += "Altitude: " & gps.GetPosition.SeaLevelAltitude & "m " & " "
            pos += "Speed: " & FormatNumber(gps.GetPosition.Speed * 1.852, 2) & " km/h " & ret
            pos += "Time: " & TimeZone.CurrentTimeZone.ToLocalTime(gps.GetPosition.Time) & ret
            pos += "Satellites: " & gps.GetPosition.SatelliteCount & "/" & gps.GetPosition.SatellitesInViewCount
        End If

        ' Label5 gets the full text and Label7 a short form with two decimals; display decides
        ' which one is visible.
        Label5.Text = pos
        Label7.Text = FormatNumber(gps.GetPosition.Latitude, 2) & " "
        Label7.Text += FormatNumber(gps.GetPosition.Longitude, 2) & ret
        Label7.Text += "S: " & gps.GetPosition.SatelliteCount & "/" & gps.GetPosition.SatellitesInViewCount
        ' On a fix, the sx guard makes the beep and message build happen once, until Button1 or
        ' MenuItem9 clears sx. With MenuItem10 (automatic) checked, the message is also rebuilt on
        ' every tick, so it follows movement. MenuItem15 selects the "gp" SMS text, MenuItem17 the
        ' waypoint URL, and otherwise the map link is built.
        Select Case gps.GetPosition.Latitude
            Case 0
            Case Else
                If sx = False Then
                    sx = True
                    msgBeep(64)
                    If MenuItem15.Checked Then
                        poi66a()
                    ElseIf MenuItem17.Checked Then
                        poi66h()
                    Else
                        posa()
                    End If
                End If
                If MenuItem10.Checked Then
                    If MenuItem15.Checked Then
                        poi66a()
                    ElseIf MenuItem17.Checked Then
                        poi66h()
                    Else
                        posa()
                    End If
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Clearing sx lets the next Timer1 or Timer2 tick with a fix rebuild the message once.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        sx = False
    End Sub

    ''' <summary>
    ''' Sends one SMS after a Yes/No confirmation worded by index (0 plain SMS, 1 SMS-to-mail).
    ''' Every "+" in the number becomes "00". For any other index no prompt appears, a stays empty,
    ''' and the send goes ahead.
    ''' </summary>
    Sub sms(ByVal nummer As String, ByVal message As String, ByVal index As Integer)
        On Error Resume Next
        Dim a
        nummer = Replace(nummer, "+", "00")

        Dim ret = vbNewLine
        If Sprache = 0 Then
            If index = 0 Then a = MsgBox("Es wird eine SMS an die Nummer " & nummer & " gesendet. Es entstehen Kosten für eine normale SMS!" & ret & ret & "Wollen Sie die SMS jetzt senden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ComboBox2.Text & "...")
            If index = 1 Then a = MsgBox("Es wird eine SMS an die Nummer " & nummer & " gesendet. Der Empfänger bekommt dann eine eMail. Es entstehen Kosten für eine SMS to Mail!" & ret & ret & "Wollen Sie die SMS jetzt senden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ComboBox2.Text & "...")
        Else
            If index = 0 Then a = MsgBox("It send a SMS to the Number " & nummer & " ." & ret & ret & "Would you like send the SMS now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ComboBox2.Text & "...")
            If index = 1 Then a = MsgBox("It send a SMS to the Number " & nummer & " . The recipient get an email." & ret & ret & "Would you like send the SMS now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, ComboBox2.Text & "...")
        End If
        If a = vbNo Then
            Exit Sub
        End If

        mouse(11)
        ' The message goes out through the OpenNETCF Sms class. If the call fails, On Error Resume
        ' Next continues to the error check below.
        Dim x As OpenNETCF.Phone.Sms.Sms
        x = New OpenNETCF.Phone.Sms.Sms
        x.SendMessage(New OpenNETCF.Phone.Sms.SmsAddress(nummer), message)
        ' Err.Number is only set because On Error Resume Next lets execution continue past a
        ' failed send; it is read before mouse(0), whose own On Error statement clears it.
        If Err.Number Then MsgBox("Die SMS konnte nicht gesendet werden. Sie benötigen ein Pocket PC Phone Edition mit integriertem Handy.", MsgBoxStyle.Information, "Fehler...")
        mouse(0)
    End Sub

    ''' <summary>
    ''' Sends the current message. An empty message or empty target ends with a notice. In POI66
    ''' HTTP mode the text is opened as a URI in the embedded browser instead of being sent as SMS.
    ''' </summary>
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        On Error Resume Next
        If TextBox1.Text = "" Then
            MsgBox("Sie haben keinen Text eingegeben.", MsgBoxStyle.Information, "Texteingabe...")
            Exit Sub
        End If
        ' In POI66 HTTP mode the target box is hidden: the message itself is the address.
        If TextBox2.Text = "" And Not MenuItem17.Checked Then
            MsgBox("Bitte Ziel eingeben/auswählen.", MsgBoxStyle.Information, "Ziel...")
            Exit Sub
        End If

        If MenuItem17.Checked Then
            ' The browser covers the area from Label2 down to the bottom of TextBox2. With
            ' Label2.Top 100, TextBox2.Top 150 and height 20, its height is 150+20-100 = 70,
            ' covering the controls that MenuItem17 hides.
            WebBrowser1.Left = Label2.Left
            WebBrowser1.Top = Label2.Top
            WebBrowser1.Width = TextBox1.Width
            WebBrowser1.Height = TextBox2.Top + TextBox2.Height - Label2.Top
            WebBrowser1.Visible = True
            Dim myUri As New Uri(TextBox1.Text)
            WebBrowser1.Navigate(myUri)
            Exit Sub
        End If

        ' Plain SMS sends the first 160 characters of the text, the SMS length limit, to the
        ' target number. A target containing "@" is refused.
        Select Case ComboBox2.SelectedIndex
            Case 0

                If InStr(TextBox2.Text, "@", CompareMethod.Binary) <> 0 Then
                    If Sprache = 0 Then
                        MsgBox("Bitte wählen Sie eine Zielrufnummer aus.", MsgBoxStyle.Information, "Ziel...")
                        Exit Sub
                    ElseIf Sprache = 1 Then
                        MsgBox("Please select an phone number", MsgBoxStyle.Information, "Number...")
                        Exit Sub
                    End If
                End If

                sms(TextBox2.Text, Mid(TextBox1.Text, 1, 160), 0)
            Case 1

                If InStr(TextBox2.Text, "@", CompareMethod.Binary) = 0 Then
                    If Sprache = 0 Then
                        MsgBox("Bitte eine eMail-Adresse eingeben/auswählen.", MsgBoxStyle.Information, "Ziel...")
                        Exit Sub
                    ElseIf Sprache = 1 Then
                        MsgBox("Please select or enter an email address.", MsgBoxStyle.Information, "eMail...")
                        Exit Sub
                    End If
                End If

                ' SMS-to-mail sends to the provider's gateway number. The body is the address, a
                ' space, and as much text as still fits in 160: a 20-character address leaves
                ' 160-20-1 = 139 message characters. Case 3 first turns line breaks into spaces,
                ' and case 7 uses the configured smstomail number.
                Select Case ComboBox1.SelectedIndex
                    Case 0
                        sms("8000", TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 1
                        sms("3400", TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 2
                        sms("7676245", TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 3
                        Dim dx = Replace(TextBox1.Text, vbNewLine, " ")
                        sms("6245", TextBox2.Text & " " & Mid(dx, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 4
                        sms("555", TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 5
                        sms("991", TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 6
                        sms("36245", TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)
                    Case 7
                        sms(smstomail, TextBox2.Text & " " & Mid(TextBox1.Text, 1, 160 - Len(TextBox2.Text) - 1), 1)

                End Select
        End Select
    End Sub


    ''' <summary>
    ''' Shows the help text in the current language through MsgBoxB and changes no state.
    ''' </summary>
    Private Sub MenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem8.Click
        Dim hint
        Dim ret = vbNewLine
        If Sprache = 0 Then
            hint = "Die Position wird per SMS gesendet. Beim Empfänger erhält eine EMail. "
            hint += "Das Senden der SMS verursacht Kosten einer 'SMS to eMail'. Die Preise entnehmen "
            hint += "Sie von Ihrem jeweiligen Anbieter. " & ret & ret
            hint += "Beim Start des Programms wird laut eingestelltem GPS-Port die Position abgefragt. "
            hint += "Dies kann ein paar Sekunden dauern, je nach Standort (Freier Himmel, Bäume, Gebäude...). "
            hint += "Sobald die Position ermittelt wurde, wird ein Text und Link generiert, den Sie versenden können. "
            hint += "Der Empfänger erhält eine eMail mit einem Link zu Google Maps. Bei Aufruf sieht er Ihre Position in einer Kartendarstellung. "
            hint += "Dies kann an jedem PC weltweit erfolgen. Die Google-Maps Darstellung funktioniert nicht im Pocket PC Browser." & ret & ret
            hint += "POI66.com:" & ret
            hint += "Zu dieser Webseite können Sie Ihre Position senden. Diese ist dann für andere sichtbar. Weitere Informationen unter www.poi66.com"
            MsgBoxB(hint, MsgBoxStyle.Question, "Hilfe/Hinweise...")
        Else
            hint = "The Position will be sent over SMS. The Receiver gets a e-mail. "
            hint += "The Sending of a SMS causes costs for 'SMS to e-mail'. You can extract the prizes "
            hint += "from your Provider. " & ret & ret
            hint += "At starting of the program the integrated or external (BT) GPS-Receiver with GPS Port Settings detected and the positon retrieved. "
            hint += "This can take a few seconds, depending on the location (free sky, Trees, Buildings...). "
            hint += "When the position is detected a text and link will be generated, which you can send. "
            hint += "The Receiver gets a e-mail with a link to Google Maps. On Activation he sees your position on a map. "
            hint += "This can made on every PC worldwide. The Google-Maps viewing does not work on Pocket PC Browser."
            hint += "POI66.com:" & ret
            hint += "You can send your location to this website. It is then viewable for public. More information at www.poi66.com"
            MsgBoxB(hint, MsgBoxStyle.Question, "Help/Hints...")
        End If

    End Sub

    ''' <summary>
    ''' Restarts acquisition. With the library driver, it closes the port, waits two seconds and
    ''' reopens it. In helper mode it only rewrites the flags file with the same True, False, port
    ''' lines as Load and does not launch gpsx.exe again. Either way sx is cleared so the next fix
    ''' rebuilds the message.
    ''' </summary>
    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        On Error Resume Next
        mouse(11)
        If checkport Then
            gps.Close()
            Sleep(2000)
            gps.Open()
            sx = False
            tx1.Enabled = True
        Else
            Pfad = apath()
            Dim fa As StreamWriter = File.CreateText(Pfad & "gps10\gpsx.txt")
            fa.WriteLine(True)
            fa.WriteLine(False)
            fa.WriteLine(comport)
            fa.Flush()
            fa.Close()
            sx = False
            tx2.Enabled = True
        End If
        mouse(0)
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        Programminfo()
    End Sub

    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        wwwTorvirel()
    End Sub

    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        mailTorvirel()
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        display()
    End Sub

    ''' <summary>
    ''' The provider list only matters for SMS-to-mail, so the provider label and list are hidden
    ''' when plain SMS (index 0) is selected.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        Select Case ComboBox2.SelectedIndex
            Case 0
                Label2.Visible = False
                ComboBox1.Visible = False
            Case 1
                Label2.Visible = True
                ComboBox1.Visible = True
        End Select
    End Sub

    Private Sub MenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem9.Click
        sx = False
    End Sub

    ''' <summary>
    ''' Toggles automatic mode. The manual Get Position button is hidden while it is on, since each
    ''' tick rebuilds the message anyway.
    ''' </summary>
    Private Sub MenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        MenuItem10.Checked = Not MenuItem10.Checked
        Button1.Visible = Not MenuItem10.Checked
    End Sub

    Private Sub MenuItem11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem11.Click
        Dim f3 As New Form2
        f3.Show()
    End Sub

    ''' <summary>
    ''' Sets the device clock from GPS time after confirmation. In helper mode the time is the
    ''' eighth line of gpsx.txt; the seven lines before it are read only to advance the reader.
    ''' </summary>
    Private Sub MenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem12.Click
        On Error Resume Next
        Dim d As DateTime
        Dim a
        If Sprache = 0 Then a = MsgBox("Wollen Sie Ihr Gerät auf die GPS-Zeit einstellen?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "GPS/Systemzeit...")
        If Sprache = 1 Then a = MsgBox("Would you like set the systemtime of your device to the GPS Time?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "GPS/Systemtime...")
        If a = vbNo Then Exit Sub
        If checkport Then
            d = gps.GetPosition.Time
        Else
            Pfad = apath()
            Dim nr As StreamReader = New StreamReader(Pfad & "gps10\gpsx.txt", Encoding.Default)
            Dim n1 = nr.ReadLine()
            Dim btx = nr.ReadLine()
            Dim port = nr.ReadLine()
            Dim breite = nr.ReadLine()
            Dim laenge = nr.ReadLine()
            Dim hoehe = nr.ReadLine()
            Dim anz = nr.ReadLine()
            d = CDate(nr.ReadLine())
            nr.Close()
        End If


        ' Both tick handlers pass this time through ToLocalTime, treating it as UTC, which matches
        ' what SetSystemTime expects. The value is therefore copied field by field without
        ' conversion.
        Dim st As SYSTEMTIME
        st.wDay = d.Day
        st.wYear = d.Year
        st.wMonth = d.Month
        st.wHour = d.Hour
        st.wMinute = d.Minute
        st.wSecond = d.Second
        st.wMilliseconds = d.Millisecond
        SetSystemTime(st)
    End Sub

    ''' <summary>
    ''' Helper-mode counterpart of Timer1_Tick. It re-reads gpsx.txt on every tick, expecting flag,
    ''' flag, port, latitude, longitude, altitude, satellites and time on lines one to eight.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        On Error Resume Next
        Label6.Text = comport
        Dim ret = vbNewLine
        Dim breite
        Dim laenge
        Dim hoehe
        Dim sats
        Dim zeit
        Dim pos
        Dim n1
        Dim n2

        Pfad = apath()
        Dim nr As StreamReader = New StreamReader(Pfad & "gps10\gpsx.txt", Encoding.Default)
        n1 = nr.ReadLine()
        n2 = nr.ReadLine()
        Dim port = nr.ReadLine()
        breite = nr.ReadLine()
        laenge = nr.ReadLine()
        hoehe = nr.ReadLine()
        sats = nr.ReadLine()
        zeit = nr.ReadLine()
        nr.Close()

        If Sprache = 0 Then
            ' breite is the text of line four. Comparing it with 0 converts it to a number, so a
            ' line of 0 means no fix, and so does a missing line, because Nothing compares equal
            ' to 0.
            If breite = 0 Then TextBox1.Text = "Bitte warten..." & ret
            If comport = "" And checkport = False Then TextBox1.Text = "Bitte stellen Sie den COM Port ein. Siehe Menü > Einstellungen."
            pos = "Breitengrad: " & FormatNumber(breite, 5) & ret
            pos += "Längengrad: " & FormatNumber(laenge, 5) & ret
            pos += "Höhe: " & hoehe & "m " & ret
            pos += "Zeit: " & TimeZone.CurrentTimeZone.ToLocalTime(CDate(zeit)) & ret
            pos += "Satelliten: " & sats
        Else
            If breite = 0 Then TextBox1.Text = "Please wait..." & ret
            If comport = "" And checkport = False Then TextBox1.Text = "Please set a valid GPS Port. See Menu > GPS Port."
            pos = "Latitude: " & FormatNumber(breite, 5) & ret
            pos += "Longitude: " & FormatNumber(laenge, 5) & ret
            pos += "Altitude: " & hoehe & "m " & ret
            pos += "Time: " & TimeZone.CurrentTimeZone.ToLocalTime(CDate(zeit)) & ret
            pos += "Satellites: " & sats
        End If

        Label5.Text = pos
        Label7.Text = FormatNumber(breite, 5) & ret
        Label7.Text += FormatNumber(laenge, 5)
        ' Same once-per-sx and automatic-mode logic as Timer1_Tick, but the builders called here
        ' read the file instead of the driver.
        Select Case breite
            Case 0
            Case Else
                If sx = False Then
                    sx = True
                    msgBeep(64)
                    If MenuItem15.Checked Then
                        poi66b()
                    ElseIf MenuItem17.Checked Then
                        poi66i()
                    Else
                        posb()
                    End If
                End If
                If MenuItem10.Checked Then
                    If MenuItem15.Checked Then
                        poi66b()
                    ElseIf MenuItem17.Checked Then
                        poi66i()
                    Else
                        posb()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the POI66 SMS text "gp &lt;lat&gt; &lt;lon&gt;" from the driver with six decimals.
    ''' Replacing commas with periods makes the text independent of locale: under a decimal-comma
    ''' culture, 52,123456 becomes 52.123456. latx and lonx keep the last formatted pair in shared
    ''' state.
    ''' </summary>
    Sub poi66a()
        On Error Resume Next
        Dim breite
        Dim laenge
        Dim hoehe
        breite = gps.GetPosition.Latitude
        laenge = gps.GetPosition.Longitude
        hoehe = gps.GetPosition.SeaLevelAltitude
        If breite <> 0 Then
            breite = FormatNumber(breite, 6)
            laenge = FormatNumber(laenge, 6)
            breite = Replace(breite, ",", ".")
            laenge = Replace(laenge, ",", ".")
            latx = breite
            lonx = laenge
            TextBox1.Text = "gp " & breite & " " & laenge
        End If
    End Sub

    ''' <summary>
    ''' Uses the same formatting as poi66a, but the text is a waypoint URL carrying imeiNumber(1)
    ''' and the coordinates as query values. MenuItem1_Click opens it in the browser.
    ''' </summary>
    Sub poi66h()
        On Error Resume Next
        Dim breite
        Dim laenge
        Dim hoehe
        breite = gps.GetPosition.Latitude
        laenge = gps.GetPosition.Longitude
        hoehe = gps.GetPosition.SeaLevelAltitude
        If breite <> 0 Then
            breite = FormatNumber(breite, 6)
            laenge = FormatNumber(laenge, 6)
            breite = Replace(breite, ",", ".")
            laenge = Replace(laenge, ",", ".")
            latx = breite
            lonx = laenge
            TextBox1.Text = "http://www.poi66.com/maps/addwpt?imei=" & imeiNumber(1) & "&lat=" & breite & "&lon=" & laenge
        End If
    End Sub

    ''' <summary>
    ''' File-based version of poi66h. The coordinates come from lines four and five of gpsx.txt; the
    ''' other lines are read only to reach them.
    ''' </summary>
    Sub poi66i()
        On Error Resume Next
        Dim breite
        Dim laenge
        Dim hoehe

        Pfad = apath()
        Dim nr As StreamReader = New StreamReader(Pfad & "gps10\gpsx.txt", Encoding.Default)
        Dim n1 = nr.ReadLine()
        Dim btx = nr.ReadLine()
        Dim port = nr.ReadLine()
        breite = nr.ReadLine()
        laenge = nr.ReadLine()
        hoehe = nr.ReadLine()
        Dim anz = nr.ReadLine()
        Dim zeit = nr.ReadLine()
        nr.Close()

        If breite <> 0 Then
            breite = FormatNumber(breite, 6)
            laenge = FormatNumber(laenge, 6)
            breite = Replace(breite, ",", ".")
            laenge = Replace(laenge, ",", ".")
            latx = breite
            lonx = laenge
            TextBox1.Text = "http://www.poi66.com/maps/addwpt?imei=" & imeiNumber(1) & "&lat=" & breite & "&lon=" & laenge
        End If
    End Sub

    ''' <summary>
    ''' File-based version of poi66a, reading the same gpsx.txt lines as poi66i.
    ''' </summary>
    Sub poi66b()
        On Error Resume Next
        Dim breite
        Dim laenge
        Dim hoehe

        Pfad = apath()
        Dim nr As StreamReader = New StreamReader(Pfad & "gps10\gpsx.txt", Encoding.Default)
        Dim n1 = nr.ReadLine()
        Dim btx = nr.ReadLine()
        Dim port = nr.ReadLine()
        breite = nr.ReadLine()
        laenge = nr.ReadLine()
        hoehe = nr.ReadLine()
        Dim anz = nr.ReadLine()
        Dim zeit = nr.ReadLine()
        nr.Close()

        If breite <> 0 Then
            breite = FormatNumber(breite, 6)
            laenge = FormatNumber(laenge, 6)
            breite = Replace(breite, ",", ".")
            laenge = Replace(laenge, ",", ".")
            latx = breite
            lonx = laenge
            TextBox1.Text = "gp " & breite & " " & laenge
        End If
    End Sub

    ''' <summary>
    ''' Builds the map-link message from the driver: a greeting line, the link from google with five
    ''' decimals, and a closing plus absender when a sender name is set. With MenuItem10 checked the
    ''' same text is built a second time. This method has no error handler of its own, so an error
    ''' ends it and Timer1_Tick's On Error Resume Next continues after the call.
    ''' </summary>
    Sub posa()
        Dim breite
        Dim laenge
        breite = gps.GetPosition.Latitude
        laenge = gps.GetPosition.Longitude
        Dim ret = vbNewLine
        If breite <> 0 Then
            breite = FormatNumber(breite, 5)
            laenge = FormatNumber(laenge, 5)
            breite = Replace(breite, ",", ".")
            laenge = Replace(laenge, ",", ".")
            latx = breite
            lonx = laenge
                If Sprache = 0 Then TextBox1.Text = "Ich bin hier: " & ret
                If Sprache = 1 Then TextBox1.Text = "I am here: " & ret
                TextBox1.Text += google(breite, laenge)
                If Not absender = "" Then
                    If Sprache = 0 Then TextBox1.Text += "Viele Gruesse..." & ret
                    If Sprache = 1 Then TextBox1.Text += "Best regards..." & ret

                    TextBox1.Text += absender
                End If
            If MenuItem10.Checked Then
                If Sprache = 0 Then TextBox1.Text = "Ich bin hier: " & ret
                If Sprache = 1 Then TextBox1.Text = "I am here: " & ret
                TextBox1.Text += google(breite, laenge)
                If Not absender = "" Then
                    If Sprache = 0 Then TextBox1.Text += "Viele Gruesse..." & ret
                    If Sprache = 1 Then TextBox1.Text += "Best regards..." & ret
                    TextBox1.Text += absender
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the map link for latitude y and longitude z, followed by two line breaks so the
    ''' closing starts its own paragraph. land picks the domain suffix and hl language: 0 gives
    ''' .de/de, 1 gives .com/us, and so on up to 5, which gives .dk/dk. Any other value leaves both
    ''' empty, so the host ends at "maps.google".
    ''' </summary>
    Function google(ByVal y, ByVal z)
        Dim ret = vbNewLine
        Dim wwwCountry, wwwLanguage

        Select Case land
            Case 0
                wwwCountry = ".de"
                wwwLanguage = "de"
            Case 1
                wwwCountry = ".com"
                wwwLanguage = "us"
            Case 2
                wwwCountry = ".co.uk"
                wwwLanguage = "gb"
            Case 3
                wwwCountry = ".fr"
                wwwLanguage = "fr"
            Case 4
                wwwCountry = ".es"
                wwwLanguage = "es"
            Case 5
                wwwCountry = ".dk"
                wwwLanguage = "dk"
        End Select

        ' y and z are inserted exactly as given, so callers pass strings with a period as decimal
        ' mark. A raw Double under a decimal-comma culture would put extra commas into the ll and
        ' q values.
        Dim maps = "http://maps.google" & wwwCountry & "/maps?ll=" & y & "," & z & "&z=199&hl=" & wwwLanguage & "&t=h&q=" & y & "," & z & ret & ret
        google = maps
    End Function

    ''' <summary>
    ''' File-based version of posa with six decimals. Both branches build the same greeting, link
    ''' and optional signature.
    ''' </summary>
    Sub posb()
        On Error Resume Next
        Dim breite
        Dim laenge
        Dim hoehe

        Pfad = apath()
        Dim nr As StreamReader = New StreamReader(Pfad & "gps10\gpsx.txt", Encoding.Default)
        Dim n1 = nr.ReadLine()
        Dim btx = nr.ReadLine()
        Dim port = nr.ReadLine()
        breite = nr.ReadLine()
        laenge = nr.ReadLine()
        hoehe = nr.ReadLine()
        Dim anz = nr.ReadLine()
        Dim zeit = nr.ReadLine()
        nr.Close()

        If breite <> 0 Then
            breite = FormatNumber(breite, 6)
            laenge = FormatNumber(laenge, 6)
            breite = Replace(breite, ",", ".")
            laenge = Replace(laenge, ",", ".")
            latx = breite
            lonx = laenge
            Dim ret = vbNewLine

            If Sprache = 0 Then
                If Sprache = 0 Then TextBox1.Text = "Ich bin hier: " & ret
                If Sprache = 1 Then TextBox1.Text = "I am here: " & ret
                TextBox1.Text += google(breite, laenge)

                If Not absender = "" Then
                    If Sprache = 0 Then TextBox1.Text += "Viele Gruesse..." & ret
                    If Sprache = 1 Then TextBox1.Text += "Best regards..." & ret
                    TextBox1.Text += absender
                End If
            Else
                If Sprache = 0 Then TextBox1.Text = "Ich bin hier: " & ret
                If Sprache = 1 Then TextBox1.Text = "I am here: " & ret
                TextBox1.Text += google(breite, laenge)
                If Not absender = "" Then
                    If Sprache = 0 Then TextBox1.Text += "Viele Gruesse..." & ret
                    If Sprache = 1 Then TextBox1.Text += "Best regards..." & ret

                    TextBox1.Text += absender
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles POI66 SMS mode. Turning it on switches off HTTP mode and automatic mode, forces
    ''' plain SMS, saves the current target in oldnumber and puts a fixed destination number in
    ''' TextBox2. Turning it off restores oldnumber. Clearing sx lets the next fix write the "gp"
    ''' text.
    ''' </summary>
    Private Sub MenuItem15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem15.Click
        MenuItem15.Checked = Not MenuItem15.Checked
        MenuItem17.Checked = False
        Label2.Visible = Not MenuItem15.Checked
        ComboBox1.Visible = Not MenuItem15.Checked
        Button2.Visible = Not MenuItem15.Checked

        If MenuItem15.Checked Then
            Label1.Text = "Position/Message: (POI66 SMS)"
            MenuItem10.Checked = False
            sx = False
            ComboBox2.SelectedIndex = 0
            oldnumber = TextBox2.Text
            TextBox2.Text = "0031 638157313"
        Else
            Label1.Text = "Position/Message:"
            TextBox2.Text = oldnumber
        End If
        Button1.Visible = Not MenuItem10.Checked
    End Sub

    Private Sub MenuItem16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem16.Click
        Dim f4 As New Form4
        f4.Show()
    End Sub

    ''' <summary>
    ''' One-shot timer: it disables itself on its first tick and calls mouse(0).
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        mouse(0)
    End Sub

    ''' <summary>
    ''' POI66 HTTP mode hides every target and provider control, because the message itself becomes
    ''' the address. Turning the mode off also hides the browser that MenuItem1_Click may have
    ''' shown.
    ''' </summary>
    Private Sub MenuItem17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem17.Click
        MenuItem17.Checked = Not MenuItem17.Checked
        MenuItem15.Checked = False
        Label2.Visible = Not MenuItem17.Checked
        Label3.Visible = Not MenuItem17.Checked
        Label4.Visible = Not MenuItem17.Checked
        ComboBox1.Visible = Not MenuItem17.Checked
        ComboBox2.Visible = Not MenuItem17.Checked
        Button2.Visible = Not MenuItem17.Checked
        TextBox2.Visible = Not MenuItem17.Checked
        If MenuItem17.Checked Then
            Label1.Text = "Position/Message: (POI66 HTTP)"
            MenuItem10.Checked = False
            sx = False
        Else
            Label1.Text = "Position/Message:"
            WebBrowser1.Visible = False
        End If
        Button1.Visible = Not MenuItem10.Checked
    End Sub

    ''' <summary>
    ''' Copies the message to the clipboard and starts tmail.exe so the text can be pasted into a
    ''' mail.
    ''' </summary>
    Private Sub MenuItem18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem18.Click
        Clipboard.SetDataObject(TextBox1.Text)
        Shellx("tmail.exe", "")
    End Sub

    Private Sub MenuItem19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem19.Click
        Me.Close()
    End Sub

    Private Sub Label2_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label2.ParentChanged

    End Sub

    Private Sub MenuItem20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem20.Click
        Dim f5 As New Form5
        f5.Show()
    End Sub
End Class
