' Polls gpsx.txt in the application path about once a second and uses it as a two-way channel. Its
' first three lines carry a restart flag, a stop flag and a COM port name. The program answers by
' rewriting the file with both flags reset, followed by the latest position, altitude, satellites
' in view and satellite time. Main reads the file before the first start so that the port is
' known, then loops reading requests and writing data.
Imports System.IO
Imports OpenNETCF
Imports OpenNETCF.IO.Serial
Imports OpenNETCF.IO.Serial.GPS
Module Module1
    Dim gpsx As OpenNETCF.IO.Serial.GPS.GPS
    ''' <summary>
    ''' Port name from the file's third line; gpsstart does nothing while it is empty.
    ''' </summary>
    Dim comport
    Dim abb
    Sub Main()
        Call lesen()
        Call gpsstart()
        Do

            mouse(0)
            Call lesen()
            ' Runs after lesen, so a request read in this pass is cleared when the flags are
            ' written back as False.
            Call daten()
            Sleep(1000)

        Loop Until abb = True

        If Not gpsx Is Nothing Then gpsx.Stop()
        msgBeep(32)
    End Sub

    Sub lesen()
        On Error Resume Next
        Pfad = apath()
        Dim abbruch, port, neustart
        Dim objStreamReader As StreamReader

        objStreamReader = New StreamReader(Pfad & "gpsx.txt", System.Text.Encoding.Default)

        neustart = objStreamReader.ReadLine
        abbruch = objStreamReader.ReadLine
        port = objStreamReader.ReadLine
        objStreamReader.Close()

        comport = port
        abb = abbruch
        If neustart = True Then
            Call gpsstart()
        End If

    End Sub
    Sub gpsstart()
        Dim ex As Exception
        ' Clearing sx re-arms the first-fix beep in daten after every start or restart.
        sx = False
        If comport <> "" Then
            Try
                ' A restart stops the running receiver first, so that the new one can open the port.
                If Not gpsx Is Nothing Then gpsx.Stop()
                gpsx = New OpenNETCF.IO.Serial.GPS.GPS()
                gpsx.MaxBaudRate = BaudRates.CBR_19200
                gpsx.MinBaudRate = BaudRates.CBR_2400
                gpsx.BaudRate = BaudRates.CBR_4800
                gpsx.ComPort = comport
                gpsx.AutoDiscovery = False
                gpsx.Start()
            Catch ex
                ' A receiver that did not start gives no position: only the flags and the port are written.
                gpsx = Nothing
            End Try

        End If


    End Sub
    Sub daten()
        ' If gpsx is Nothing, each position line fails on its own and is skipped, so Close still
        ' runs.
        On Error Resume Next
        Dim objStreamWriter As StreamWriter
        Pfad = apath()
        objStreamWriter = File.CreateText(Pfad & "gpsx.txt")
        ' Both flags are written as False. A restart request is then acted on only once, and the
        ' next run does not stop at once after a stop request.
        objStreamWriter.WriteLine(False)
        objStreamWriter.WriteLine(False)
        objStreamWriter.WriteLine(comport)
        objStreamWriter.WriteLine(gpsx.Pos.Latitude_Decimal)
        objStreamWriter.WriteLine(gpsx.Pos.Longitude_Decimal)
        objStreamWriter.WriteLine(gpsx.Pos.Altitude)
        objStreamWriter.WriteLine(gpsx.SatInView)
        objStreamWriter.WriteLine(gpsx.Pos.SatTime)
        objStreamWriter.Flush()
        objStreamWriter.Close()

        ' The beep waits for the first fix; without a receiver lat stays 0.
        If sx = False Then
            Dim lat As Double = gpsx.Pos.Latitude_Decimal
            If lat <> 0 Then
                sx = True
                Call msgBeep(64)
            End If
        End If

    End Sub

End Module
