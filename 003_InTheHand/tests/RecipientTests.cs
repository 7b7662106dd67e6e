/*
 * Checks Recipient parsing and printing, the RecipientCollection of a new SmsMessage, and how
 * ItemId prints, compares, copies and disposes, without opening a session.
 */
using System;
using InTheHand.WindowsMobile.PocketOutlook;
using Xunit;

namespace InTheHand.Tests {
    // The rules the messages rest on: address parsing, recipient lists and item ids.
    public class RecipientTests {
        [Fact]
        public void ParsesAQuotedNameAndBracketedAddress() {
            Recipient r = new Recipient("\"Ann; A\" <ann@example.org>");
            // The semicolon inside the quotes is dropped from the name.
            Assert.Equal("Ann A", r.Name);
            Assert.Equal("ann@example.org", r.Address);
            Assert.Equal("\"Ann A\" <ann@example.org>", r.ToString());
            // A name given separately wins over the quoted name inside the address.
            Assert.Equal("Given", new Recipient("Given", "\"Quoted\" <q@example.org>").Name);
        }

        [Fact]
        public void QuotesWithoutBracketsKeepOnlyTheName() {
            Recipient r = new Recipient("\"Only Name\"");
            Assert.Equal("Only Name", r.Name);
            Assert.Null(r.Address);
        }

        [Fact]
        public void APlainAddressOrANameEqualToItIsWrittenOnce() {
            Assert.Equal("x@example.org", new Recipient("x@example.org").ToString());
            Assert.Equal("x@example.org", new Recipient("x@example.org", "x@example.org").ToString());
        }

        [Fact]
        public void AnEmptyAddressIsRefused() {
            Assert.Throws<ArgumentException>(() => new Recipient("Name", " ; "));
        }

        [Fact]
        public void ACollectionJoinsItsRecipientsAndChecksItsIndex() {
            RecipientCollection to = new SmsMessage().To;
            Assert.Equal("", to.ToString());
            to.Add(new Recipient("a"));
            to.Add(new Recipient("B", "b"));
            to.Add(new Recipient("c"));
            // Remove takes a zero-based index: 2 removes c and leaves two recipients, so index 2
            // is out of range below.
            to.Remove(2);
            Assert.Equal("a; \"B\" <b>", to.ToString());
            Assert.Throws<ArgumentOutOfRangeException>(() => to[-1]);
            Assert.Throws<ArgumentOutOfRangeException>(() => to[2]);
        }

        [Fact]
        public void ItemIdsPrintCompareAndCopy() {
            byte[] bytes = new byte[16];
            bytes[0] = 0x0A;
            bytes[15] = 0xFF;
            ItemId mapi = new ItemId(bytes);
            // Sixteen bytes print as 32 upper-case hex digits: 0A, then 28 zeros for the 14 zero
            // bytes, then FF.
            Assert.Equal("0A" + new string('0', 28) + "FF", mapi.ToString());
            Assert.Equal("12", new ItemId(12).ToString());
            Assert.True(new ItemId(12) == new ItemId(12));
            Assert.False(new ItemId(12) == mapi);
            // 3 is less than 12, and any id is greater than null.
            Assert.Equal(-1, new ItemId(3).CompareTo(new ItemId(12)));
            Assert.Equal(1, new ItemId(3).CompareTo(null));
            ItemId copy = mapi.Copy();
            // The test expects mapi to see this change because it shares the array. The copy keeps
            // 0A and so compares greater.
            bytes[0] = 0;
            Assert.Equal(1, copy.CompareTo(mapi));
            mapi.Dispose();
            Assert.Throws<NullReferenceException>(() => mapi.ToString());
        }
    }
}
