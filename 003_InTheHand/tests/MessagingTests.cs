/*
 * Sends SMS and e-mail through the library with the MAPI stub in place of the device, then reads
 * back the lines appended to a temporary outbox file. xUnit builds a new instance for every test,
 * so each test gets its own empty outbox, named through DEVICE_OUTBOX, and a fresh
 * \Windows\cemapi.dll. Dispose deletes the outbox. Each test then compares Sent, the outbox lines
 * in order, with the lines it expects.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using InTheHand.WindowsMobile.PocketOutlook;
using Xunit;

namespace InTheHand.Tests {
    // SMS and e-mail through the MAPI stand-in, which the library opens where \Windows\cemapi.dll
    // exists, as on the device; both land in the device's outbox.
    public class MessagingTests : IDisposable {
        const string Cemapi = @"\Windows\cemapi.dll";
        readonly string outbox = Path.GetTempFileName();

        public MessagingTests() {
            Directory.CreateDirectory(@"\Windows");
            // Rewriting the file in every constructor restores it after
            // WithoutMapiAnSmsCannotBeSent deletes it, whatever order the tests run in.
            File.WriteAllText(Cemapi, "");
            // The variable is process-wide and Outbox.Write reads it on every write. One outbox
            // per test holds only because PocketOutlookTests.cs turns off parallel test runs for
            // the assembly.
            Environment.SetEnvironmentVariable("DEVICE_OUTBOX", outbox);
        }

        public void Dispose() {
            File.Delete(outbox);
        }

        string[] Sent() {
            return File.ReadAllLines(outbox);
        }

        [Fact]
        public void SendsSmsByMessageAndByAccount() {
            using (OutlookSession session = new OutlookSession()) {
                new SmsMessage("+49 171 1", "first").Send();
                session.SmsAccount.Send(new SmsMessage("0049 171 2", "second\r\nline"));
            }
            // Each SMS line has two fields, number then body. The CR LF in the second body is
            // expected as a backslash and n, the way Outbox.Write drops CR and escapes LF.
            Assert.Equal(new[] { "+49 171 1\tfirst", "0049 171 2\tsecond\\nline" }, Sent());
        }

        [Fact]
        public void SendsEmailWithItsRecipientsByAccountAndByAccountName() {
            using (OutlookSession session = new OutlookSession()) {
                EmailMessage mail = new EmailMessage();
                mail.To.Add(new Recipient("a@example.org"));
                mail.To.Add(new Recipient("\"Bea B\" <b@example.org>"));
                mail.CC.Add(new Recipient("c@example.org"));
                mail.Subject = "Position";
                mail.BodyText = "Here";
                mail.Send(session.EmailAccounts[0]);
                mail.Send(session.EmailAccounts[0].Name);
            }
            // The line has five fields: the e-mail store's name from the MAPI stub's stores table,
            // the To recipients joined by "; " with a named one as quoted name and bracketed
            // address, then CC, subject and body.
            string line = "Outlook E-Mail\ta@example.org; \"Bea B\" <b@example.org>\tc@example.org\tPosition\tHere";
            Assert.Equal(new[] { line, line }, Sent());
        }

        [Fact]
        public void EntryIdsCompareThroughTheSession() {
            using (OutlookSession session = new OutlookSession()) {
                Assert.True(new ItemId(new byte[] { 1, 2 }) == new ItemId(new byte[] { 1, 2 }));
                Assert.False(new ItemId(new byte[] { 1, 2 }) == new ItemId(new byte[] { 1, 3 }));
                // Equal ids are equal keys too.
                Assert.True(new HashSet<ItemId> { new ItemId(new byte[] { 1, 2 }) }.Contains(new ItemId(new byte[] { 1, 2 })));
            }
        }

        [Fact]
        public void WithoutMapiAnSmsCannotBeSent() {
            File.Delete(Cemapi);
            using (OutlookSession session = new OutlookSession()) {
                SmsMessage sms = new SmsMessage();
                sms.To.Add(new Recipient("+49 171 3"));
                sms.Body = "nothing";
                PocketOutlookException e = Assert.Throws<PocketOutlookException>(() => sms.Send());
                Assert.Equal("Device does not have SMS capability", e.Message);
            }
            // The File.Exists guard keeps Sent from throwing if the outbox is gone; otherwise the
            // outbox must hold no line.
            Assert.False(File.Exists(outbox) && Sent().Length > 0);
        }
    }
}
