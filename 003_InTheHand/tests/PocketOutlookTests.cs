/*
 * Reads contacts, stores and deletes tasks, and counts logons through OutlookSession against the
 * Pocket Outlook stub. The stub's item store, folders and logon counter are static, so every test
 * in the process shares them. The assembly attribute below runs all tests one at a time. These
 * shared counts depend on that, and so does the process-wide DEVICE_OUTBOX in MessagingTests.
 */
using System;
using System.IO;
using System.Linq;
using InTheHand.WindowsMobile.PocketOutlook;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace InTheHand.Tests {
    // Contacts and tasks through OutlookSession and the Pocket Outlook stand-in.
    public class PocketOutlookTests {
        [Fact]
        public void ListsTheDevicesContactsAndSortsThem() {
            using (OutlookSession session = new OutlookSession()) {
                ContactCollection contacts = session.Contacts.Items;
                // There are three contacts, one for each non-blank data line of contacts.txt. The
                // stub lists them in oid order, which is their order in the file, until Sort is
                // called.
                Assert.Equal(3, contacts.Count);
                Contact keller = contacts[1];
                Assert.Equal("Keller, Jonas", keller.FileAs);
                Assert.Equal("+49 (89) 555-0101", keller.BusinessFaxNumber);
                Assert.Equal("j.keller@example.net", keller.Email2Address);
                Assert.Equal("", keller.MobileTelephoneNumber);
                // The stub strips the brackets and, with true, reverses the ascending order, so
                // the greatest FileAs comes first.
                contacts.Sort("[FileAs]", true);
                Assert.Equal("Smith, Mary", contacts[0].FileAs);
            }
        }

        [Fact]
        public void AnAddedTaskIsSavedFoundAgainByItsIdAndDeleted() {
            using (OutlookSession session = new OutlookSession()) {
                ItemId id;
                using (Task task = new Task()) {
                    task.Subject = "Tyres";
                    task.Body = "Winter ones";
                    task.Categories = "Car";
                    task.DueDate = new DateTime(2026, 12, 20);
                    task.Complete = true;
                    session.Tasks.Items.Add(task);
                    // Update comes after Add here; ATaskNotAddedIsNotStored shows that Update
                    // alone leaves the id at 0.
                    task.Update();
                    id = task.ItemId;
                }
                using (Task again = new Task(id)) {
                    // DateCompleted is expected to be today because the stub dates a task when
                    // Complete is set to true.
                    Assert.Equal(new object[] { "Tyres", "Winter ones", "Car", new DateTime(2026, 12, 20), true, DateTime.Today },
                        new object[] { again.Subject, again.Body, again.Categories, again.DueDate, again.Complete, again.DateCompleted });
                    again.Delete();
                }
                // Delete removed the oid from the stub's item store, so looking the id up again
                // fails.
                Assert.ThrowsAny<Exception>(() => new Task(id));
            }
        }

        [Fact]
        public void ATaskNotAddedIsNotStored() {
            using (Task task = new Task()) {
                task.Subject = "Never stored";
                task.Update();
                Assert.Equal("0", task.ItemId.ToString());
            }
        }

        [Fact]
        public void AContactsIdIsNotATask() {
            using (OutlookSession session = new OutlookSession()) {
                // In the stub, a contact item answers Supports only for the contact interface id,
                // not the task one.
                ArgumentException e = Assert.Throws<ArgumentException>(() => new Task(session.Contacts.Items[0].ItemId));
                Assert.Equal("Item referred to by ItemId is not a Task", e.Message);
            }
        }

        [Fact]
        public void TheStoreIsLoggedOnFromTheFirstSessionToTheLast() {
            // Items that other tests left undisposed give their references back first.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            // The counter is zero only if every earlier session has been disposed or finalized.
            Assert.Equal(0, Stubs.PocketOutlook.Application.LoggedOn);
            OutlookSession first = new OutlookSession();
            OutlookSession second = new OutlookSession();
            // Two open sessions still count as one logon: the first session logs on, and only
            // disposing the last one logs off.
            Assert.Equal(1, Stubs.PocketOutlook.Application.LoggedOn);
            first.Dispose();
            Assert.Equal(1, Stubs.PocketOutlook.Application.LoggedOn);
            second.Dispose();
            Assert.Equal(0, Stubs.PocketOutlook.Application.LoggedOn);
            Assert.Throws<ObjectDisposedException>(() => second.Dispose());
        }
    }
}
