/*
 * Tests ThunderBirdClientBuilder on a profile copied into a new temporary folder named by
 * XDG_CONFIG_HOME, reading contacts, distribution lists, folders and accounts as a library user
 * would. The assembly attribute turns off parallel test runs. All the test classes need that,
 * because they share process-wide environment variables and registry keys. CopyFolder is the
 * recursive copy that the other test classes reuse.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Valvalin;
using Valvalin.Common;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Valvalin.Tests
{
    /// <summary>
    /// A Thunderbird profile (data/thunderbird) under a temporary application-data folder, read
    /// through ThunderBirdClientBuilder as a library user does.
    /// </summary>
    public class ThunderBirdTests : IDisposable
    {
        /// <summary>
        /// The folder is unique for each instance, so the Thunderbird subfolder is always created
        /// fresh.
        /// </summary>
        private readonly string appData = Path.Combine(Path.GetTempPath(), "valvalin-" + Guid.NewGuid().ToString("N"));
        private readonly IClient client;

        /// <summary>
        /// The variable is set before the builder is created, so the builder finds this copy of the
        /// profile.
        /// </summary>
        public ThunderBirdTests()
        {
            CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "thunderbird"), Path.Combine(appData, "Thunderbird"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", appData);
            client = new ThunderBirdClientBuilder();
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", null);
            Directory.Delete(appData, true);
        }

        /// <summary>
        /// Creates the target folder, copies its files, then recurses into each subfolder.
        /// File.Copy without overwrite throws if a target file already exists, so the target should
        /// be new.
        /// </summary>
        internal static void CopyFolder(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string file in Directory.GetFiles(from))
                File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
            foreach (string folder in Directory.GetDirectories(from))
                CopyFolder(folder, Path.Combine(to, Path.GetFileName(folder)));
        }

        [Fact]
        public void Contacts_ComeFromTheCardsOfTheDefaultProfilesAddressBook()
        {
            var contacts = new List<IContact>();
            foreach (IContact contact in client.Contacts)
                contacts.Add(contact);

            // The card in the deleted-cards table and the list row are no contacts.
            Assert.Equal(2, contacts.Count);
            IContact anna = contacts[0], ben = contacts[1];
            Assert.Equal(new[] { "Anna", "Berg", "Anna Berg", "anna@example.com" }, new[] { anna.FirstName, anna.LastName, anna.EmailDisplayName, anna.Email1Address });
            Assert.Equal(new[] { "Main Street 1", "Springfield", "12345", "555-0101" }, new[] { anna.HomeStreet, anna.HomeCity, anna.HomePostalCode, anna.HomePhone });
            Assert.Equal(new[] { "Ben", "Cole", "ben@example.com" }, new[] { ben.FirstName, ben.LastName, ben.Email1Address });
            // Shelby\<newline>ville is one value continued on the next line.
            Assert.Equal(new[] { "Acme", "Mill Road 7", "Shelbyville", "555-0202" }, new[] { ben.Company, ben.BusinessStreet, ben.BusinessCity, ben.BusinessPhone });
        }

        [Fact]
        public void DistributionList_HasItsNamesAndItsMembersAddresses()
        {
            var lists = new List<IDistList>();
            foreach (IDistList list in client.DistributionLists)
                lists.Add(list);

            IDistList friends = Assert.Single(lists);
            // The name, nickname and lower-case name are compared in that order.
            Assert.Equal(new[] { "Friends", "pals", "friends" }, new[] { friends.ListName, friends.ListNickName, friends.LowerCaseListName });
            Assert.Equal(new[] { "anna@example.com", "ben@example.com" }, friends.ListItems.Cast<string>());
        }

        [Fact]
        public void Folders_IncludeTheOneNestedInAnSbdFolder_AndEachMessageKeepsItsOwnHeaders()
        {
            // Keyed by folder name. Dictionary.Add throws on a duplicate name, so this also checks
            // that folder names are unique.
            var folders = new Dictionary<string, List<string>>();
            foreach (IFolder folder in client.Folders)
            {
                var messages = new List<string>();
                foreach (IMessage message in folder.Messages)
                    messages.Add(message.Mime);
                folders.Add(folder.Name, messages);
            }

            // Local Folders' mailboxes keep their names; other accounts' get their folder's name first.
            Assert.Equal(new[] { "Inbox", "Work", "pop.example.com-Inbox" }, folders.Keys.OrderBy(name => name, StringComparer.Ordinal));
            // The keys were sorted ordinally above, so enumeration order is not checked.
            // StartsWith shows that each message begins with its own header block.
            Assert.Equal(2, folders["Inbox"].Count);
            Assert.StartsWith("From: Ben Cole <ben@example.com>\nTo: Anna Berg <anna@example.com>\nSubject: Lunch\nDate: Mon, 15 Jan 2024 14:30:00 +0100\n", folders["Inbox"][0]);
            Assert.StartsWith("From: Carl Dunn <carl@example.com>\nTo: Anna Berg <anna@example.com>\nSubject: Report\nDate: Tue, 16 Jan 2024 09:05:00 +0100\n", folders["Inbox"][1]);
            // The second message must not contain any of the first message's text.
            Assert.DoesNotContain("Lunch", folders["Inbox"][1]);
            Assert.Contains("Subject: Project plan", Assert.Single(folders["Work"]));
            Assert.Contains("Subject: Welcome", Assert.Single(folders["pop.example.com-Inbox"]));
        }

        [Fact]
        public void Accounts_ComeFromPrefsJs_WithoutLocalFolders()
        {
            var accounts = new List<IAccount>();
            foreach (IAccount account in client.Accounts)
                accounts.Add(account);

            // Local Folders gives no account, which leaves a single one.
            IAccount anna = Assert.Single(accounts);
            Assert.Equal(new[] { "pop.example.com", "anna", "anna@example.com", "Anna Berg", "replies@example.com" },
                new[] { anna.POP3Server, anna.POP3UserName, anna.POP3EmailAddress, anna.DisplayAs, anna.ReplyToAddress });
            Assert.Equal(new[] { "smtp.example.com", "anna.berg" }, new[] { anna.SMTPServer, anna.SMTPUserName });
            Assert.Equal(new ulong[] { 995, 587 }, new[] { anna.POP3Port, anna.SMTPPort });
            Assert.True(anna.POP3SecureConnection && anna.POP3LeaveOnServer && anna.IsDefaultAccount);
            // IsEmailMatch ignores surrounding spaces and letter case, also accepts the SMTP user
            // name, and rejects another address.
            Assert.True(anna.IsEmailMatch(" ANNA@example.com "));
            Assert.True(anna.IsEmailMatch("anna.berg"));
            Assert.False(anna.IsEmailMatch("ben@example.com"));
        }
    }
}
