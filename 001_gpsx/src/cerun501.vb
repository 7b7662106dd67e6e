' Gathers shared helpers for a Windows CE program. Module-level variables hold settings that other
' code reads: the language flag Sprache, the install folder Pfad, and the program name, version
' and purchase texts. apath supplies the executable's folder with a trailing backslash, and most
' file and launch helpers append a fixed file name to it. The sender text and COM port are stored
' in absender.txt and loaded back from it. Native Coredll calls start processes, beep, reset the
' device, play sounds and send key events, with Shellx as the common launcher, while Sprache picks
' German or English texts.
Imports System
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.IO
Module cerun501

        ''' <summary>
        ''' absender and comport are kept as the first and second line of absender.txt, so the
        ''' reader and the writer below must keep the same line order.
        ''' </summary>
        Public absender As String
		Public comport As String
        Public Power As Object
        Public Pfad As String
        Public Sprache As Object
        Public app As Object
        Public exe As Object
        Public ver As Object
        ''' <summary>
        ''' buy0 and buy1 are the two language variants written as the third line of About.ini;
        ''' Share chooses the Demo or Full tag there.
        ''' </summary>
        Public buy0 As Object
        Public buy1 As Object
        Public Share As Object
        Public Save As Object
        Public dropfile As Object
        Public sx As Boolean
        Public cx As Boolean

         ''' <summary>
         ''' On Error Resume Next swallows a missing or unreadable file, so the function then
         ''' returns Nothing, absender becomes Nothing and comport keeps its earlier value.
         ''' </summary>
         Public Function absenderlesen()
            On Error Resume Next
            Pfad = apath()
            Dim strCurLine As String
            Dim line As String
            Dim Dateiname As String
            Dateiname = Pfad & "absender.txt"
            Dim objReader As New StreamReader(Dateiname, System.Text.Encoding.Default)
            strCurLine = objReader.ReadLine
            comport = objReader.ReadLine

            objReader.Close()
                absender = strCurLine
            Return strCurLine
        End Function
        ''' <summary>
        ''' Rewrites absender.txt from scratch on every call, in the same two-line layout that
        ''' absenderlesen expects.
        ''' </summary>
        Public Sub absenderspeichern()
            On Error Resume Next
           Pfad = apath()
            Dim objX As StreamWriter
            Dim Datei As Object
            Datei = Pfad & "absender.txt"
            objX = File.CreateText(Datei)
            objX.WriteLine(absender)
            objX.WriteLine(comport)
            objX.Flush()
            objX.Close()
        End Sub
        ''' <summary>
        ''' Has no error handler, so a missing file throws to the caller. A length beyond the
        ''' Integer range overflows in CInt before the number is returned as a String.
        ''' </summary>
        Public Function fileLen(ByVal Dateiname As String) As String

            Dim stream As FileStream
            stream = New FileStream(Dateiname, FileMode.Open, FileAccess.Read)

            Dim reader As BinaryReader
            reader = New BinaryReader(stream)
            Dim Dateigröße As Object

            Dateigröße = reader.BaseStream.Length
            reader.Close()
            fileLen = CInt(Dateigröße)
        End Function
        ''' <summary>
        ''' Starts the control panel host with "cplmain.cpl,Option1,Option2" as its command line, so
        ''' the two options select the applet and its page.
        ''' </summary>
        Public Sub ControlPanel(ByVal Option1, ByVal Option2)
            Shellx("ctlpnl.exe", "cplmain.cpl," & Option1 & "," & Option2)
        End Sub

        ''' <summary>
        ''' Eight Short fields in this exact order, because the structure is passed by reference to
        ''' the native SetSystemTime.
        ''' </summary>
        Public Structure SYSTEMTIME
            Public wYear As Short
            Public wMonth As Short
            Public wDayOfWeek As Short
            Public wDay As Short
            Public wHour As Short
            Public wMinute As Short
            Public wSecond As Short
            Public wMilliseconds As Short
        End Structure


        Public Declare Function SetSystemTime Lib "Coredll" (ByRef lpSystemTime As SYSTEMTIME) As Integer
        Public Declare Function KernelIoControl Lib "Coredll" (ByVal dwIoControlCode As Integer, ByVal lpInBuf As String, ByVal nInBufSize As Integer, ByVal lpOutBuf As String, ByVal lnOutBufferSize As Integer, ByVal lpBytesReturned As Integer) As Boolean
        ''' <summary>
        ''' Passes empty buffers with zero sizes, since the reboot control code needs no input or
        ''' output data.
        ''' </summary>
        Public Sub SoftReset()
            Dim KERNEL_IOCTL_REBOOT As Integer = &H101003C
            Dim MyRead As String, MyReadReturnBytes As Boolean
            Dim MyActualBytesAtReturn As Integer, MyWriteBytesAtInput As Integer
            Dim MyOutBuffer As String
            MyRead = "" : MyWriteBytesAtInput = 0
            MyOutBuffer = ""
            MyReadReturnBytes = KernelIoControl(KERNEL_IOCTL_REBOOT, MyRead, MyWriteBytesAtInput, MyOutBuffer, 0, MyActualBytesAtReturn)
        End Sub
        Declare Function MessageBeep Lib "Coredll" (ByVal wType As Integer) As Integer
        ' MessageBeep Konstanten '
        Public Const MB_ICONHAND As Integer = &H10 ' Fehler '
        Public Const MB_ICONQUESTION As Integer = &H20 ' Fragezeichen '
        Public Const MB_ICONEXCLAMATION As Integer = &H30 ' Ausrufezeichen '
        Public Const MB_ICONASTERISK As Integer = &H40 ' Infoicon '
        ''' <summary>
        ''' Only the four MB_ constants are passed through. Any other value leaves strState empty,
        ''' which converts to 0 for the native call.
        ''' </summary>
        Public Sub msgBeep(ByVal MB As Integer)
            Dim strState
            Dim lState
            If MB = MB_ICONHAND Then strState = MB_ICONHAND
            If MB = MB_ICONQUESTION Then strState = MB_ICONQUESTION
            If MB = MB_ICONEXCLAMATION Then strState = MB_ICONEXCLAMATION
            If MB = MB_ICONASTERISK Then strState = MB_ICONASTERISK
            lState = MessageBeep(strState)
        End Sub
        ''' <summary>
        ''' Example: for "\a\test.txt", datei12 gives "test.txt" (8 chars) and datei3 gives "txt"
        ''' (3). Z = 8 - 3 - 2 = 3, where one is subtracted for the dot and one for the first
        ''' character taken by Left. Left gives "t" and Mid gives "est", so the result is "test".
        ''' </summary>
        Public Function datei8(ByVal dateipfad)
            On Error Resume Next
            ' liest den Dateinamen ohne Endung aus dem Pfad '
            Dim Rückgabe8
            Dim Dateiname As Object
            Dim Y As Object
            Dim Z As Object
            Dateiname = datei12(dateipfad)
            Y = Len(datei3(dateipfad))
            ' hier ohne Punkt '
            Z = Len(Dateiname) - Y - 2
            Rückgabe8 = Left(Dateiname, 1) & Mid(Dateiname, 2, Z)
            If Rückgabe8 = " " Then Rückgabe8 = ""
            datei8 = Rückgabe8
        End Function
        Public Function datei12(ByVal dateipfad)
            On Error Resume Next
            ' liest den Dateinamen aus dem Pfad '
            Dim Rückgabe12
            Dim X As Object
            Dim Z As Object
            ' Every backslash overwrites the result, so the text after the last one wins. The loop
            ' stops one character early, so a backslash in the final position is not counted.
            For Z = 1 To Len(dateipfad) - 1
                If Mid(dateipfad, Z, 1) = "\" Then Rückgabe12 = Mid(dateipfad, Z + 1, Len(dateipfad))
            Next
            If Rückgabe12 = " " Then Rückgabe12 = ""
            datei12 = Rückgabe12
        End Function
        Public Function datei3(ByVal dateipfad)
            On Error Resume Next
            'Dateiendung '
            Dim Rückgabe3
            Dim X As Object
            Dim Z As Object
            ' Like datei12, the last dot wins, so "a.b.txt" yields "txt". A path without a dot
            ' yields empty.
            For Z = 1 To Len(dateipfad) - 1
                If Mid(dateipfad, Z, 1) = "." Then Rückgabe3 = Mid(dateipfad, Z + 1, Len(dateipfad))
            Next
            If Rückgabe3 = " " Then Rückgabe3 = ""
            datei3 = Rückgabe3
        End Function
        Public Function verz12(ByVal dateipfad As String) As String
            On Error Resume Next
            'verwandelt Datei in Verzeichnis '
            Dim Rückgabe12
            Dim X
            Dim Z
            ' Keeps everything up to and including the last backslash, e.g. "\a\b.txt" becomes
            ' "\a\". Without any backslash the result is empty.
            For Z = 1 To Len(dateipfad)
                If Mid(dateipfad, Z, 1) = "\" Then Rückgabe12 = Mid(dateipfad, 1, Z)
            Next
            verz12 = Mid(Rückgabe12, 1, Len(Rückgabe12))
        End Function
        Public Declare Function GetUserDefaultLangID Lib "Coredll" () As Integer

        Public Sub readSprache()
            Dim strState
            Dim lState
            ' Only the low byte, the primary language part of the ID, is tested. The value 7
            ' selects Sprache 0, the German texts, and anything else selects 1, the English texts.
            strState = GetUserDefaultLangID() And 255
            If strState = 7 Then Sprache = 0 : Exit Sub
            Sprache = 1
        End Sub
        ''' <summary>
        ''' Writes a one-line link file in the form length#"target". The length counts the target
        ''' plus its two quotes, e.g. "\Windows\a.exe" (14 chars) becomes 16#"\Windows\a.exe".
        ''' </summary>
        Public Sub shortCUT(ByVal Ziel, ByVal Anwendung)
            Dim charw As String
            charw = Len(Anwendung) + 2
            Dim datei
            datei = charw & "#" & Chr(34) & Anwendung & Chr(34)
            Dim objX As StreamWriter
            objX = File.CreateText(Ziel)
            objX.WriteLine(datei)
            objX.Flush()
            objX.Close()
        End Sub
        ''' <summary>
        ''' Sends a key-down and then a key-up event (flag 2) for the same virtual key. Both are
        ''' needed so that the key is not left pressed.
        ''' </summary>
        Public Sub turnOFF()
            keybd_event(&HDF, 0, 0, 0)
            keybd_event(&HDF, 0, 2, 0)
        End Sub
        ''' <summary>
        ''' Picks the message text by Sprache and shows version ver. Only the Sprache 0 text
        ''' includes the phone line, and MB_ICONEXCLAMATION is passed as the MsgBox style.
        ''' </summary>
        Public Sub ProgrammInfo()
            ' Funktion zu progInfo2()
            Dim strURL
            Dim strCurLine
            Dim space
            Dim Nachricht
            Dim Info3
            Dim info4
            space = vbCrLf
            Info3 = "Mail: info@softwareshop.example"
            info4 = "Tel: 00000 000000000"
            If Sprache = 0 Then
                strURL = "Internet: www.softwareshop.example"
                Nachricht = "© 2004 Softwareshop.example" & space & "Autor: Max Mustermann" & space & "Berlin (Deutschland)" & space & "Version: " & ver & space & Info3 & space & strURL & space & info4
            Else
                strURL = "Web: www.softwareshop.example/en"
                Nachricht = "© 2004 Softwareshop.example" & space & "Author: Max Mustermann" & space & "Berlin (Germany)" & space & "Version: " & ver & space & Info3 & space & strURL
            End If
            MsgBox(Nachricht, MB_ICONEXCLAMATION)
        End Sub
        ''' <summary>
        ''' Writes the program name with a Demo or Full tag, then the version with the short
        ''' creation date of Pfad &amp; exe, then the purchase text. It closes the file before
        ''' launching about.exe from the same folder. If Sprache is neither 0 nor 1, the third line
        ''' stays empty.
        ''' </summary>
        Public Sub Programminfo2()
            On Error Resume Next
            Pfad = apath()

            Dim datei As Object
            Dim datei2 As Object
            Dim datei3 As Object
            Dim app1 As Object
            Dim date1 As Object
            Dim Sprache2 As Object
            app1 = app
            date1 = ver & " Time: " & FormatDateTime(File.GetCreationTime(Pfad & exe), DateFormat.ShortDate)
            If Sprache = 0 Then Sprache2 = buy0
            If Sprache = 1 Then Sprache2 = buy1


            If Share = True Then
                app1 = app & " [Demo]"
            Else
                app1 = app & " [Full]"
            End If
            datei = Pfad & "About.ini"
            Dim objX As StreamWriter
            objX = File.CreateText(datei)
            objX.WriteLine(app1)
            objX.WriteLine(date1)
            objX.WriteLine(Sprache2)
            objX.Flush()
            objX.Close()
            Shellx(Pfad & "about.exe", "")

        End Sub
        ''' <summary>
        ''' The trailing backslash is guaranteed because callers append file names directly, e.g.
        ''' apath() &amp; "absender.txt".
        ''' </summary>
        Public Function apath()

            Dim strings As Object
            strings = System.IO.Path.GetDirectoryName( _
          System.Reflection.Assembly.GetExecutingAssembly().Location)
            If Mid(strings, Len(strings)) <> "\" Then ' Verzeichnis getroffen '
                apath = strings & "\" '  Dateipfad + Backslash '
            Else
                apath = strings
            End If

        End Function
        ''' <summary>
        ''' Only the value 11 shows the wait cursor; any other value restores the default cursor.
        ''' </summary>
        Public Sub mouse(ByVal strState)
            On Error Resume Next
            If strState = 11 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Else
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            End If

        End Sub
        Public Sub Sleep(ByVal zeit)
            System.Threading.Thread.Sleep(zeit)
        End Sub
        ''' <summary>
        ''' Pads a single character to two, e.g. "7" becomes "07". Empty and longer strings are
        ''' returned unchanged.
        ''' </summary>
        Public Function lenX(ByVal x As String)
            If Len(x) = 1 Then x = "0" & x
            lenX = x
        End Function
        Public Sub BeendenXP()
            Pfad = apath()
            Shellx(Pfad & "TurnOff.net.exe", "")
        End Sub
 Declare Function CreateProcess Lib "Coredll.dll" Alias "CreateProcessW" (ByVal lpApplicationName As String, ByVal lpCommandLine As String, ByVal lpProcessAttributes As Integer, ByVal lpThreadAttributes As Integer, ByVal bInheritHandles As Integer, ByVal dwCreationFlags As Integer, ByVal lpEnvironment As Integer, ByVal lpCurrentDirectory As Integer, ByVal lpStartupInfo As Integer, ByVal lpProcessInformation As Integer) As Integer
        Public Declare Function SHELLEXECUTEINFO Lib "coredll" (ByVal size As Integer, ByVal hwnd As Integer, ByVal lpverb As String, ByVal lpfile As String, ByVal para As String, ByVal lpdir As String, ByVal show As Integer, ByVal hinst As Integer) As Integer
        ''' <summary>
        ''' Every process-creation argument other than the program name and command line is passed
        ''' as 0. Errors are swallowed, so the result is the native return value or empty.
        ''' </summary>
        Public Function Shellx(ByVal Dateiname As String, ByVal optionx As String)
            On Error Resume Next
            Dim x
            x = CreateProcess(Dateiname, optionx, 0, 0, 0, 0, 0, 0, 0, 0)
            Shellx = x
        End Function
        Public Declare Sub keybd_event Lib "Coredll.dll" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
        ''' <summary>
        ''' Uses Pfad as it currently stands, without calling apath, so Pfad must already have been
        ''' set by one of the helpers that call apath. Sprache 1 opens mail-en.htm and any other
        ''' value opens mail.htm.
        ''' </summary>
        Public Sub mailTorvirel()
            Dim Sprache2
            If Sprache = 1 Then Sprache2 = "-en" Else Sprache2 = ""
            Shellx("iexplore.exe", Pfad & "mail" & Sprache2 & ".htm")
        End Sub
        Public Sub wwwTorvirel()
            ' Sprache 0 opens the first address, and any other value opens the English one.
            If Sprache = 0 Then openInternet("http://www.softwareshop-net.example") Else openInternet("http://www.softwareshop-net.example/asp/en")
        End Sub
        Public Sub openInternet(ByVal URL As String)
            Shellx("iexplore.exe", URL)

        End Sub
        ''' <summary>
        ''' Adds "mailto:" and hands the result to the browser as its command line.
        ''' </summary>
        Public Sub openMail(ByVal URL)
            URL = "mailto:" & URL
            Dim x
            x = CreateProcess("iexplore", URL, 0, 0, 0, 0, 0, 0, 0, 0)

        End Sub

    ''' <summary>
    ''' Each test can overwrite the previous result, so their order matters. Version 5.2 passes the
    ''' last two tests and ends at 2006, and version 4.20 gives 2003. Versions matching none of the
    ''' tests return 0.
    ''' </summary>
    Public Function VersionOS() As Integer
            Dim Major
            Dim Minor
            Dim Revision
            Dim Build
            Major = System.Environment.OSVersion.Version.Major
            Minor = System.Environment.OSVersion.Version.Minor
            Revision = System.Environment.OSVersion.Version.Revision
            Build = System.Environment.OSVersion.Version.Build
            VersionOS = 0
            If Major = 3 And Minor = 0 Then VersionOS = 2002
            If Major >= 4 And Minor >= 20 Then VersionOS = 2003
            If Major >= 5 And Minor >= 1 Then VersionOS = 2005
            If Major >= 5 And Minor >= 2 Then VersionOS = 2006

        End Function

    #Region "Dateien kopieren"
        ' hiermit wird eine Datei erstellt '
        Declare Function CreateFile Lib "Coredll" Alias "CreateFileW" _
        (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, _
        ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, _
        ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, _
        ByVal hTemplateFile As Integer) As Integer

        Declare Function WideCharToMultiByte Lib "Coredll" _
        (ByVal CodePage As Integer, ByVal dwFlags As Integer, _
       ByVal lpWideCharStr As String, ByVal cchWideChar As Integer, _
       ByRef lpMultiByteStr As String, ByVal cchMultiByte As Integer, _
        ByVal lpDefaultChar As String, ByVal lpUsedDefaultChar As Integer) As _
        Integer

        Declare Function CloseHandle Lib "Coredll" (ByVal hObject As _
          Integer) As Integer
        Declare Function WriteFile Lib "Coredll" (ByVal hfile As Integer, ByVal _
        lpBuffer As String, ByVal nNumberOfBytesToWrite As Integer, _
        ByVal lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As _
        Integer) As Integer

        ''' <summary>
        ''' Access and creation-disposition values intended for CreateFile's dwDesiredAccess and
        ''' dwCreationDisposition arguments.
        ''' </summary>
        Public Const GENERIC_READ = &H80000000
        Public Const GENERIC_WRITE = &H40000000
        Public Const OPEN_EXISTING = 3
        Public Const OPEN_ALWAYS = 4
        Declare Function MoveFile Lib "Coredll" Alias "MoveFileW" (ByVal _
         Quelle As String, ByVal Ziel As String) As Integer


    #End Region
    #Region "SOUND"
        ''' <summary>
        ''' Holds the native PlaySound declaration and its flag values so that subclasses can call
        ''' it without qualification.
        ''' </summary>
        Public Class Helpers
            Public Declare Function PlaySound Lib "coredll.dll" (ByVal szSound() As Char, ByVal hMod As IntPtr, ByVal flags As PlaySoundFlags) As Integer

            ''' <summary>
            ''' The Flags attribute allows values to be combined with Or, e.g. SND_FILENAME Or
            ''' SND_ASYNC.
            ''' </summary>
            <Flags()> _
            Public Enum PlaySoundFlags As Integer
                SND_SYNC = &H0
                SND_ASYNC = &H1
                SND_NODEFAULT = &H2
                SND_MEMORY = &H4
                SND_LOOP = &H8
                SND_NOSTOP = &H10
                SND_NOWAIT = &H2000
                SND_ALIAS = &H10000
                SND_ALIAS_ID = &H110000
                SND_FILENAME = &H20000
                SND_RESOURCE = &H40004
            End Enum
        End Class

        ''' <summary>
        ''' Inherits Helpers so that Play can reach PlaySound and PlaySoundFlags directly.
        ''' </summary>
        Public Class Sound
            Inherits Helpers

            Public Sub Play(ByVal strFileName As String)
                ' SND_ASYNC is not set, so Play blocks until the sound has finished. The native call
                ' reads the name up to its terminating null.
                PlaySound(strFileName & vbNullChar, IntPtr.Zero, PlaySoundFlags.SND_FILENAME)
            End Sub
        End Class

    #End Region
End Module
