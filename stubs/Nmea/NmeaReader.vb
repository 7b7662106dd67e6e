' NMEA reading shared by the GPS stand-ins (OpenNETCF's serial GPS and the GPS Intermediate
' Driver): a path (a serial device, a FIFO or a plain file of NMEA sentences) is read in the
' background; $GPGGA gives position, satellites used and altitude, $GPRMC time and date (UTC) and
' speed in knots, $GPGSV satellites in view. Decimal degrees, south and west negative.
Friend Class NmeaReader
    Public Latitude As Double
    Public Longitude As Double
    Public Altitude As Double
    Public Speed As Double
    Public Time As DateTime
    Public SatellitesUsed As Integer
    Public SatellitesInView As Integer
    Private ReadOnly reader As StreamReader
    Private running As Boolean = True

    Public Sub New(ByVal path As String)
        reader = New StreamReader(New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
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
                    Latitude = Degrees(f(2), f(3))
                    Longitude = Degrees(f(4), f(5))
                End If
                SatellitesUsed = Val(f(7))
                If f(9) <> "" Then Altitude = Val(f(9))
            Case "$GPRMC"
                Time = DateTime.ParseExact(f(9) & Left(f(1), 6), "ddMMyyHHmmss", CultureInfo.InvariantCulture)
                Speed = Val(f(7))
            Case "$GPGSV"
                SatellitesInView = CInt(f(3))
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
