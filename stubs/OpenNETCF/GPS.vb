' Stand-in for OpenNETCF.IO.Serial.GPS: only the members gpsx calls. The port is a path here (a
' serial device, a FIFO or a plain file of NMEA sentences) that is read in the background; every
' value comes from the sentences: $GPGGA position and altitude, $GPRMC time and date (UTC),
' $GPGSV satellites in view.
Imports System.Globalization
Imports System.IO
Imports System.Threading

Namespace OpenNETCF.IO.Serial
    Public Enum BaudRates
        CBR_2400 = 2400
        CBR_4800 = 4800
        CBR_19200 = 19200
    End Enum
End Namespace

Namespace OpenNETCF.IO.Serial.GPS
    Public Class Position
        ' Decimal degrees; south and west are negative.
        Public Latitude_Decimal As Double
        Public Longitude_Decimal As Double
        Public Altitude As Double
        Public SatTime As DateTime
    End Class

    Public Class GPS
        Public MaxBaudRate As BaudRates
        Public MinBaudRate As BaudRates
        Public BaudRate As BaudRates
        Public ComPort As String
        Public AutoDiscovery As Boolean
        Public ReadOnly Pos As New Position
        Public SatInView As Integer
        Private reader As StreamReader
        Private running As Boolean

        Public Sub Start()
            reader = New StreamReader(New FileStream(ComPort, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            running = True
            Dim t As New Thread(AddressOf Read)
            t.IsBackground = True
            t.Start()
        End Sub

        Public Sub [Stop]()
            running = False
        End Sub

        Private Sub Read()
            Do While running
                Dim line = reader.ReadLine()
                If line Is Nothing Then
                    ' A plain file is followed like a receiver: new lines are read as they come.
                    Thread.Sleep(200)
                Else
                    Try
                        Parse(line.Trim())
                    Catch
                        ' A broken sentence is dropped, as a receiver's reader does.
                    End Try
                End If
            Loop
            reader.Close()
        End Sub

        Private Sub Parse(ByVal sentence As String)
            Dim f() As String = sentence.Split("*"c)(0).Split(","c)
            Select Case f(0)
                Case "$GPGGA"
                    If f(2) <> "" Then
                        Pos.Latitude_Decimal = Degrees(f(2), f(3))
                        Pos.Longitude_Decimal = Degrees(f(4), f(5))
                    End If
                    If f(9) <> "" Then Pos.Altitude = Val(f(9))
                Case "$GPRMC"
                    Pos.SatTime = DateTime.ParseExact(f(9) & Left(f(1), 6), "ddMMyyHHmmss", CultureInfo.InvariantCulture)
                Case "$GPGSV"
                    SatInView = CInt(f(3))
            End Select
        End Sub

        ' NMEA writes ddmm.mmmm (dddmm.mmmm for longitude) and a hemisphere letter.
        Private Shared Function Degrees(ByVal value As String, ByVal hemisphere As String) As Double
            Dim v = Val(value)
            Dim d = Math.Floor(v / 100)
            Degrees = d + (v - d * 100) / 60
            If hemisphere = "S" Or hemisphere = "W" Then Degrees = -Degrees
        End Function
    End Class
End Namespace
