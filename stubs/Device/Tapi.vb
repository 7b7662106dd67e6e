' Stand-in for the phone line (TAPI): answers the IMEI that the setting DEVICE_IMEI gives.
Namespace TapiLib
    Public Class Tapi
        Public Function GetIMEI(ByVal line As Integer) As String
            Return Environment.GetEnvironmentVariable("DEVICE_IMEI")
        End Function
    End Class
End Namespace
