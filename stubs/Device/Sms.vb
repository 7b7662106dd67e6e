' Stand-in for OpenNETCF's SMS: sends through the device's sms.dll, as the library does.
Namespace OpenNETCF.Phone.Sms
    Public Class SmsAddress
        Public Address As String

        Public Sub New(ByVal address As String)
            Me.Address = address
        End Sub
    End Class

    Public Class Sms
        <DllImport("sms.dll")>
        Private Shared Function SmsOpen(<MarshalAs(UnmanagedType.LPWStr)> ByVal protocol As String, ByVal modes As Integer, ByRef handle As IntPtr, ByRef messageEvent As IntPtr) As Integer
        End Function

        <DllImport("sms.dll")>
        Private Shared Function SmsSendMessage(ByVal handle As IntPtr, ByVal smsc As IntPtr, ByVal destination As Byte(), ByVal validity As IntPtr, ByVal data As Byte(), ByVal size As Integer, ByVal provider As Byte(), ByVal providerSize As Integer, ByVal encoding As Integer, ByVal options As Integer, ByRef messageId As Integer) As Integer
        End Function

        <DllImport("sms.dll")>
        Private Shared Function SmsClose(ByVal handle As IntPtr) As Integer
        End Function

        ' Returns the message id; a failure throws with the radio's error code.
        Public Function SendMessage(ByVal destination As SmsAddress, ByVal message As String) As Integer
            Dim handle, messageEvent As IntPtr
            Check(SmsOpen("Microsoft Text SMS Protocol", 2, handle, messageEvent))
            Try
                ' An SMS address: its type, then the UTF-16 number at offset 4.
                Dim address(515) As Byte
                Encoding.Unicode.GetBytes(destination.Address).CopyTo(address, 4)
                Dim data = Encoding.Unicode.GetBytes(message)
                Dim provider(163) As Byte
                Dim id As Integer
                Check(SmsSendMessage(handle, IntPtr.Zero, address, IntPtr.Zero, data, data.Length, provider, provider.Length, 0, 0, id))
                Return id
            Finally
                SmsClose(handle)
            End Try
        End Function

        Private Shared Sub Check(ByVal result As Integer)
            If result <> 0 Then Throw New Win32Exception(result, "SMS error")
        End Sub
    End Class
End Namespace
