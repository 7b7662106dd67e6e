/*
 * Sends plain text messages through the native SMS library. The constructor opens an SMS handle
 * and throws Win32Exception on a nonzero result. SendMessage fills the address and provider
 * buffers and returns the native result code without throwing. SmsMessage.Send creates one
 * instance, sends to each recipient, and calls Close both on the first failure and after the loop.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using InTheHand.Runtime.InteropServices;
using System.ComponentModel;









namespace InTheHand.WindowsMobile.PocketOutlook {
    
		internal class Sms {
		
        [DllImport("sms.dll")]
        private static extern int SmsOpen(
            string /*PTCWSTR*/  ptsMessageProtocol, 
            int      dwMessageModes,
            ref IntPtr /*HANDLE**/   psmshHandle,
            ref IntPtr /*HANDLE**/   phMessageAvailableEvent
                        );

        [DllImport("sms.dll")]
        private static extern int SmsClose(
            IntPtr /*HANDLE*/ smshHandle
            );

        [DllImport("sms.dll")]
        private static extern int SmsSendMessage(
            IntPtr /*HANDLE*/ smshHandle,
            byte[] /*PSMS_ADDRESS*/ psmsaSMSCAddress,
            byte[] /*PSMS_ADDRESS*/ psmsaDestinationAddress,
            byte[] /*PSYSTEMTIME*/ pstValidityPeriod,
            byte[]/*PBYTE*/  pbData,
            int /*DWORD*/  dwDataSize,
            byte[] /*PBYTE*/  pbProviderSpecificData,
            int /*DWORD*/  dwProviderSpecificDataSize,
            int /*SMSDATAENCODING*/ smsdeDataEncoding,
            int /*DWORD*/  dwOptions,
            out int /*PDWORD*/  psmsmidMessageID);

        private IntPtr handle = IntPtr.Zero;
        private IntPtr eventHandle = IntPtr.Zero;

        public Sms() {
            int result = SmsOpen("Microsoft Text SMS Protocol",
                            2,
                            ref handle,
                            ref eventHandle);

            if (result != 0) {
                throw new Win32Exception(result, "Error opening SMS");
            }
        }

        public int SendMessage(string destination, string message, bool statusreport, out int messageId) {
            // The destination goes in at byte 4, leaving bytes 0 to 3 zero. As UTF-16 it fits up
            // to 256 characters, since 4 + 256 × 2 = 516; a 257-character destination makes CopyTo
            // throw.
            byte[] dest = new byte[516];
            Encoding.Unicode.GetBytes(destination).CopyTo(dest, 4);
            int providerSize = 164;
            // The provider buffer is 164 bytes, or 688 when Utilities.IsMagneto is true, and that
            // same size is passed with it.
            if (Utilities.IsMagneto) {
                providerSize = 688;
            }
            byte[] providerData = new byte[providerSize];
            BitConverter.GetBytes(1).CopyTo(providerData, 4);  // version
            if (statusreport) {
                BitConverter.GetBytes(2).CopyTo(providerData, 0);  // msgOptions
            }

            // The data size is message.Length × 2, the UTF-16 byte count: "Hi" gives 4 bytes. A
            // nonzero result goes back to the caller instead of being thrown here.
            int result = SmsSendMessage(handle, null, dest, null,
                                             Encoding.Unicode.GetBytes(message),
                                             message.Length * 2,
                                             providerData,
                                             providerSize,
                                             0, // data encoding
                                             0, // options
                                             out messageId);
            return result;
                                          
        }

        public void Close() {
            if (handle != IntPtr.Zero) {
                // If SmsClose fails, the exception leaves handle set. On success the handle is
                // cleared, so a later Close does nothing.
                int result = SmsClose(handle);
                if (result != 0) {
                    throw new Win32Exception(result, "Error closing SMS");
                }
                handle = IntPtr.Zero;
            }
        }
	}	
}
