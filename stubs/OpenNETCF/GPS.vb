' Stand-in for OpenNETCF.IO.Serial.GPS: only the members gpsx calls. The port is a path here, read
' by the shared NMEA reader (stubs/Nmea).
Namespace OpenNETCF.IO.Serial
    Public Enum BaudRates
        CBR_2400 = 2400
        CBR_4800 = 4800
        CBR_19200 = 19200
    End Enum
End Namespace

Namespace OpenNETCF.IO.Serial.GPS
    Public Class Position
        Private ReadOnly reader As NmeaReader

        Friend Sub New(ByVal reader As NmeaReader)
            Me.reader = reader
        End Sub

        ' Decimal degrees; south and west are negative.
        Public ReadOnly Property Latitude_Decimal As Double
            Get
                Return reader.Latitude
            End Get
        End Property

        Public ReadOnly Property Longitude_Decimal As Double
            Get
                Return reader.Longitude
            End Get
        End Property

        Public ReadOnly Property Altitude As Double
            Get
                Return reader.Altitude
            End Get
        End Property

        Public ReadOnly Property SatTime As DateTime
            Get
                Return reader.Time
            End Get
        End Property
    End Class

    Public Class GPS
        Public MaxBaudRate As BaudRates
        Public MinBaudRate As BaudRates
        Public BaudRate As BaudRates
        Public ComPort As String
        Public AutoDiscovery As Boolean
        Private reader As NmeaReader

        ''' <summary>
        ''' Start ignores BaudRate, MinBaudRate, MaxBaudRate and AutoDiscovery, which the library
        ''' class uses to open the serial port or search ports and speeds; here only ComPort is
        ''' read.
        ''' </summary>
        Public Sub Start()
            reader = New NmeaReader(ComPort)
        End Sub

        Public Sub [Stop]()
            reader.Stop()
        End Sub

        Public ReadOnly Property Pos As Position
            Get
                Return New Position(reader)
            End Get
        End Property

        Public ReadOnly Property SatInView As Integer
            Get
                Return reader.SatellitesInView
            End Get
        End Property
    End Class
End Namespace
