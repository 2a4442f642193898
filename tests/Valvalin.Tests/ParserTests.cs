/*
 * Checks two parsers directly, with no builder. IndexdParser reads the text that MABFormat
 * produces from a mork string and fills ThunderBirdDB with tables of rows of cells; a later group
 * transaction can replace a row. MailBoxParser reads an mbox file from disk and yields one
 * Chilkat.Email per message.
 */
using System;
using System.IO;
using Valvalin;
using Valvalin.Common;
using Xunit;

namespace Valvalin.Tests
{
    public class ParserTests
    {
        [Fact]
        public void IndexdParser_BuildsTablesRowsAndCells_AndATransactionReplacesARow()
        {
            // The mork text has a column dictionary of hex ids, an atom dictionary, a table whose
            // scope refers to id BF and rows 1 and 2, then a group that rewrites row 2. For
            // example, ^83 names column 83, FirstName, so (^83^A0) sets it to atom A0.
            string mork = "// <!-- <mdb:mork:z v=\"1.4\"/> -->\n"
                + "< <(a=c)> // (f=iso-8859-1)\n  (80=ns:addrbk:db:row:scope:card:all)(83=FirstName)\n  (89=PrimaryEmail)(BF=ns:addrbk:db:table:kind:pab)>\n"
                + "<(A0=Anna)(A1=anna@example.com)>\n"
                + "{1:^80 {(k^BF:c)(s=9)}\n  [1(^83^A0)(^89^A1)]\n  [2(^83=Ben)]}\n"
                + "@$${2{@\n[2(^83=Benjamin)(^89=ben@example.com)]\n@$$}2}@\n";

            IndexdParser parser = new IndexdParser();
            // MABFormat reshapes the raw text first, and the parser reads only its formatted
            // result.
            parser.ParseMorkFormatContents(new MABFormat(mork).AddressBookFormattedContents);

            Table table = Assert.Single(parser.ThunderBirdDB.Tables);
            Assert.Equal("ns:addrbk:db:table:kind:pab", table.Scope);
            Assert.Equal(2, table.GetRows.Count);
            Assert.Equal("anna@example.com", table.GetRow("1").GetCell("PrimaryEmail").Atom);
            Row ben = table.GetRow("2");
            // Row 2 holds the group's values and the row count stays 2, so the transaction
            // replaced the row in place instead of adding one.
            Assert.Equal("Benjamin", ben.GetCell("FirstName").Atom);
            Assert.Equal("ben@example.com", ben.GetCell("PrimaryEmail").Atom);

            // A second content is parsed alone, and a row after unparsed text is added once.
            parser.ParseMorkFormatContents("                    [3(^83=Carl)]");
            // Row 3 is appended to the same table after rows 1 and 2, and it appears only once.
            Assert.Equal(new[] { "1", "2", "3" }, table.GetRows.ConvertAll(r => r.ID));
        }

        [Fact]
        public void MailBoxParser_GivesEachMessageOnlyItsOwnHeaders_AndItsDateHeadersDateElseItsFromLines()
        {
            string mbox = Path.GetTempFileName();
            File.WriteAllText(mbox,
                "From ben@example.com Mon Jan 15 14:30:00 2024\nFrom: ben@example.com\nTo: anna@example.com, ed@example.com\nCc: carl@example.com\nSubject: Re: Lunch\nDate: Sat, 09 Mar 2024 17:05:09 +0100\n\nLunch at noon?\n"
                + "From dora@example.com Tue Jan 16 21:05:00 2024\nFrom: dora@example.com\nTo: anna@example.com\n\nNo subject here.\n");
            try
            {
                MailBoxParser parser = new MailBoxParser("");
                parser.ProcessMailBox(mbox);

                Assert.Equal(2, parser.GetEmails().Count);
                Chilkat.Email lunch = parser.GetEmails()[0], second = parser.GetEmails()[1];
                // The whole subject, each To address and the Date header's date.
                Assert.Equal("Re: Lunch", lunch.Subject);
                Assert.Contains("To: anna@example.com, ed@example.com", lunch.GetMime());
                // The Date header takes precedence over the From line. The value is compared after
                // conversion to local time, so the check holds in any time zone.
                Assert.Equal(new DateTimeOffset(2024, 3, 9, 17, 5, 9, TimeSpan.FromHours(1)).LocalDateTime, lunch.EmailDate);
                Assert.Contains("Lunch at noon?", lunch.GetMime());
                Assert.Equal("dora@example.com", second.FromAddress);
                // With no Subject header, the subject is empty.
                Assert.Equal("", second.Subject);
                // The first message's Cc must not leak into the second.
                Assert.DoesNotContain("carl@example.com", second.GetMime());
                // With no Date header, the date comes from the From separator line as plain clock
                // time.
                Assert.Equal(new DateTime(2024, 1, 16, 21, 5, 0), second.EmailDate);
                Assert.Contains("No subject here.", second.GetMime());
            }
            finally
            {
                File.Delete(mbox);
            }
        }
    }
}
