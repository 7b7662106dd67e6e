' Stand-in for the GPS Intermediate Driver and its wrapper: the position comes from the NMEA source
' that the setting GPS_NMEA names (a serial device, a FIFO or a file), read by the shared NMEA
' reader; without a source the driver answers no fix.
Namespace GPS
    Public Class Gps
        Private reader As NmeaReader

        Public Sub Open()
            Dim source = Environment.GetEnvironmentVariable("GPS_NMEA")
            If source <> "" Then reader = New NmeaReader(source)
        End Sub

        Public Sub Close()
            If reader IsNot Nothing Then reader.Stop()
            reader = Nothing
        End Sub

        Public Function GetPosition() As GpsPosition
            Return New GpsPosition(reader)
        End Function
    End Class

    Public Class GpsPosition
        ' Decimal degrees, metres above sea level, knots and UTC.
        Public ReadOnly Latitude As Double
        Public ReadOnly Longitude As Double
        Public ReadOnly SeaLevelAltitude As Double
        Public ReadOnly Speed As Double
        Public ReadOnly Time As DateTime
        Public ReadOnly SatelliteCount As Integer
        Public ReadOnly SatellitesInViewCount As Integer

        Friend Sub New(ByVal reader As NmeaReader)
            If reader Is Nothing Then Return
            Latitude = reader.Latitude
            Longitude = reader.Longitude
            SeaLevelAltitude = reader.Altitude
            Speed = reader.Speed
            Time = reader.Time
            SatelliteCount = reader.SatellitesUsed
            SatellitesInViewCount = reader.SatellitesInView
        End Sub
    End Class
End Namespace
