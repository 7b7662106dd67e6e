/*
 * Exercises the Pocket Outlook wrapper within one OutlookSession. It prints every contact's name,
 * numbers and addresses, stores a task, reopens it by its ItemId and deletes it, and then sends
 * messages. The arguments are read by position, so a later one can only be given with all earlier
 * ones. The using block keeps the session open while contacts, tasks and accounts are used, and
 * releases it at the end.
 */
using System;
using InTheHand.WindowsMobile.PocketOutlook;

// Lists the device's contacts, stores a task and reads it back, then sends two SMS and an e-mail
// twice. Arguments: [task subject] [SMS number] [e-mail address] [message text].
class Example {
    static void Main(string[] args) {
        string subject = args.Length > 0 ? args[0] : "Call the garage";
        string number = args.Length > 1 ? args[1] : "+49 171 1234567";
        string address = args.Length > 2 ? args[2] : "anna.bauer@example.org";
        string text = args.Length > 3 ? args[3] : "I am here.";

        using (OutlookSession session = new OutlookSession()) {
            ContactCollection contacts = session.Contacts.Items;
            // Count is fetched from the native collection on every pass, and the indexer takes
            // zero-based indexes.
            for (int i = 0; i < contacts.Count; i++) {
                Contact c = contacts[i];
                Console.WriteLine("{0}: mobile {1}, home {2}, business {3}, fax {4}, e-mail {5} {6}", c.FileAs, c.MobileTelephoneNumber,
                    c.HomeTelephoneNumber, c.BusinessTelephoneNumber, c.BusinessFaxNumber, c.Email1Address, c.Email2Address);
            }

            Task task = new Task();
            task.Subject = subject;
            task.Body = "Ask about the brakes.";
            task.Categories = "Car";
            task.StartDate = new DateTime(2026, 12, 15);
            task.DueDate = new DateTime(2026, 12, 18);
            task.Complete = true;
            // Add only marks the task as added; Update is what stores it, so the ItemId read next
            // depends on this order.
            session.Tasks.Items.Add(task);
            task.Update();

            // Reopening from the id prints what the store kept, not the fields just set on the
            // first object.
            Task again = new Task(task.ItemId);
            Console.WriteLine("Task {0}: {1} / {2} [{3}] {4:d} to {5:d}, complete {6} on {7:d}", again.ItemId, again.Subject, again.Body,
                again.Categories, again.StartDate, again.DueDate, again.Complete, again.DateCompleted);
            again.Delete();

            // If building a Task from a contact's id throws ArgumentException, its message is
            // printed and the example goes on.
            try {
                new Task(contacts[0].ItemId);
            }
            catch (ArgumentException e) {
                Console.WriteLine("A contact's ItemId: " + e.Message);
            }

            // Two sending paths are used, the message's own Send and the session's SMS account,
            // and the text suffix tells them apart.
            new SmsMessage(number, text).Send();
            session.SmsAccount.Send(new SmsMessage(number, text + " (by the SMS account)"));

            EmailMessage mail = new EmailMessage();
            mail.To.Add(new Recipient(address));
            mail.To.Add(new Recipient("\"Jonas Keller\" <jonas@example.com>"));
            mail.CC.Add(new Recipient("mary@example.net"));
            mail.Subject = subject;
            mail.BodyText = text + " (by account)";
            // One message object is sent twice, first by account object and then by account name,
            // with only the body changed between the sends.
            mail.Send(session.EmailAccounts[0]);
            mail.BodyText = text + " (by account name)";
            mail.Send(session.EmailAccounts[0].Name);
            Console.WriteLine("Sent: {0}, {1}", mail.To, mail.CC);
        }
    }
}
