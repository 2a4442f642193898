/*
 * Runs EudoraClientBuilder and PocoClientBuilder against a private copy of a folder under data
 * beside the test assembly. ClientDataFolder copies that folder to a new temporary folder and
 * writes the copy's location as the Path value of a registry key, which the builders then find.
 * Dispose removes both the key tree and the copy. The Folders and Mime helpers drain the client's
 * enumerables into lists, so the tests can count and index them in enumeration order. xUnit
 * creates a new instance for each test, so changes such as appending to a mailbox file stay within
 * that one test.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Valvalin.Eudora;
using Valvalin.Poco;
using Xunit;

namespace Valvalin.Tests
{
    /// <summary>
    /// A copy of a data folder, named in the registry where the client's builder looks for it.
    /// </summary>
    public abstract class ClientDataFolder : IDisposable
    {
        /// <summary>
        /// A new GUID for each instance, formatted without hyphens by "N", gives every test its own
        /// folder under the temp path, so one test's changes never meet another's.
        /// </summary>
        protected readonly string folder = Path.Combine(Path.GetTempPath(), "valvalin-" + Guid.NewGuid().ToString("N"));
        private readonly RegistryKey root;
        private readonly string keyPath;

        /// <summary>
        /// data names a subfolder of the data folder next to the test assembly. root and keyPath
        /// are kept because Dispose must delete the same key that is written here.
        /// </summary>
        protected ClientDataFolder(string data, RegistryKey root, string keyPath)
        {
            ThunderBirdTests.CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", data), folder);
            this.root = root;
            this.keyPath = keyPath;
            // CreateSubKey opens the key if it already exists, so a key left behind by an earlier
            // run is pointed at this copy instead of causing a failure.
            using (RegistryKey key = root.CreateSubKey(keyPath))
                key.SetValue("Path", folder);
        }

        /// <summary>
        /// Deletes the whole key tree, not just the Path value, and then the copy with all its
        /// subfolders. DeleteSubKeyTree without a second argument throws if the key is already
        /// gone.
        /// </summary>
        public void Dispose()
        {
            root.DeleteSubKeyTree(keyPath);
            Directory.Delete(folder, true);
        }

        /// <summary>
        /// Copies an IFolders enumeration into a list in the builder's own order, which the
        /// assertions check. It is internal so the other test classes can reuse it.
        /// </summary>
        internal static List<IFolder> Folders(IFolders folders)
        {
            var list = new List<IFolder>();
            foreach (IFolder folder in folders)
                list.Add(folder);
            return list;
        }

        /// <summary>
        /// Collects the unparsed Mime text of every message in one folder, in enumeration order.
        /// Tests either search this text for header lines or hand it to MimeKit.
        /// </summary>
        protected static List<string> Mime(IFolder folder)
        {
            var list = new List<string>();
            foreach (IMessage message in folder.Messages)
                list.Add(message.Mime);
            return list;
        }
    }

    /// <summary>
    /// Uses the eudora data copy, registered under the local machine's App Paths key for the
    /// program.
    /// </summary>
    public class EudoraTests : ClientDataFolder
    {
        public EudoraTests() : base("eudora", Registry.LocalMachine, @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Eudora.exe") { }

        [Fact]
        public void Folders_AllFoldersThenAllMailBoxes_WithMessagesAttachmentAndInlineImage()
        {
            // Appends a second message to the copied In.mbx before the builder reads it. The
            // message has a From separator line, two Cc addresses, a body with a cid reference and
            // an Attachment Converted line. That line holds an absolute path into this copy's
            // Attach folder, which is why it is built here rather than stored with the data.
            File.AppendAllText(Path.Combine(folder, "In.mbx"), "From ???@??? Tue Jan 16 21:05:00 2024\nFrom: carl@example.com\nTo: anna@example.com\nCc: dora@example.com, ed@example.com\nSubject: Report\n\nThe report is attached.\nChart: cid:photo.png@1\n"
                + "Attachment Converted: \"" + Path.Combine(folder, "Attach", "report.txt") + "\"\n");
            IClient eudora = new EudoraClientBuilder();

            List<IFolder> folders = Folders(eudora.Folders);
            // Order matters: the two folders come before the Inbox and Outbox mailboxes.
            Assert.Equal(new[] { "Work", "Family", "Inbox", "Outbox" }, folders.Select(f => f.Name));
            // A folder shows its first mailbox's messages and has its other mailboxes as folders.
            Assert.Contains("Subject: Project plan", Assert.Single(Mime(folders[0])));
            IFolder clients = Assert.Single(Folders(folders[0].Folders));
            Assert.Equal("Clients", clients.Name);
            Assert.Contains("Subject: Order", Assert.Single(Mime(clients)));

            // The first Inbox message comes from the copied In.mbx, and the second is the one
            // appended above.
            List<string> inbox = Mime(folders[2]);
            Assert.Equal(2, inbox.Count);
            // Parses the Mime text with MimeKit so the structure can be checked: a single From
            // mailbox, a single To mailbox, the date and an inline image part.
            MimeKit.MimeMessage photo = MimeKit.MimeMessage.Load(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(inbox[0])));
            Assert.Equal(new[] { "Photo", "ben@example.com", "anna@example.com" }, new[] { photo.Subject, photo.From.Mailboxes.Single().Address, photo.To.Mailboxes.Single().Address });
            // photo.Date is a DateTimeOffset, and its DateTime property is clock time without the
            // offset, so only the wall-clock value is compared.
            Assert.Equal(new DateTime(2024, 1, 15, 14, 30, 0), photo.Date.DateTime);
            // Single throws unless exactly one body part has a Content-Id, so the inline image
            // must appear once and only once.
            MimeKit.MimeEntity image = photo.BodyParts.Single(part => part.ContentId != null);
            Assert.Equal("photo.png", ((MimeKit.MimePart)image).FileName);
            // The HTML body must refer to the image by its Content-Id, and the Embedded Content
            // placeholder text must be gone.
            Assert.Contains("src=\"cid:" + image.ContentId + "\"", photo.HtmlBody);
            Assert.DoesNotContain("Embedded Content", photo.HtmlBody);

            MimeKit.MimeMessage report = MimeKit.MimeMessage.Load(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(inbox[1])));
            Assert.Equal("Report", report.Subject);
            // Both Cc addresses survive, in the order they were written.
            Assert.Equal(new[] { "dora@example.com", "ed@example.com" }, report.Cc.Mailboxes.Select(m => m.Address));
            // The appended text has no Date header, so this date must come from its From separator
            // line.
            Assert.Equal(new DateTime(2024, 1, 16, 21, 5, 0), report.Date.DateTime);
            // The Attachment Converted line becomes a real attachment, named after the last
            // segment of the file's path.
            Assert.Equal("report.txt", report.Attachments.OfType<MimeKit.MimePart>().Single().FileName);
            Assert.Contains("The report is attached.", report.HtmlBody);
            // The cid reference in the body text must match the Content-Id of the message's only
            // part that has one.
            Assert.Contains("Chart: cid:" + report.BodyParts.Single(part => part.ContentId != null).ContentId, report.HtmlBody);
        }

        [Fact]
        public void FoldersEnumerator_ReturnsLooseMailBoxesWhenThereIsNoFolder()
        {
            // Builds EudoraFolders by hand, with no data folder, to check how loose mailboxes are
            // named when there are no folder entries; the mailbox In is shown as Inbox.
            EudoraFolders single = new EudoraFolders();
            single.MailBoxItems.Add(new Data { name = "In", file = "In.mbx" });
            Assert.Equal(new[] { "Inbox" }, Folders(single).Select(f => f.Name));

            // With two loose mailboxes, Trash gets an Eudora- prefix while Drafts keeps its name,
            // and insertion order is kept.
            EudoraFolders two = new EudoraFolders();
            two.MailBoxItems.Add(new Data { name = "Trash", file = "Trash.mbx" });
            two.MailBoxItems.Add(new Data { name = "Drafts", file = "Drafts.mbx" });
            Assert.Equal(new[] { "Eudora-Trash", "Drafts" }, Folders(two).Select(f => f.Name));
        }

        [Fact]
        public void Contacts_ComeFromTheNicknameFile()
        {
            var contacts = new List<IContact>();
            foreach (IContact contact in new EudoraClientBuilder().Contacts)
                contacts.Add(contact);

            Assert.Equal(2, contacts.Count);
            IContact anna = contacts[0];
            Assert.Equal(new[] { "anna", "Anna", "Berg", "anna@example.com" }, new[] { anna.Nickname, anna.FirstName, anna.LastName, anna.Email1Address });
            Assert.Equal(new[] { "Main Street 1", "Springfield", "555-0101", "Acme", "555-0202", "http://anna.example.com" },
                new[] { anna.HomeStreet, anna.HomeCity, anna.HomePhone, anna.Company, anna.BusinessPhone, anna.WebPage });
            Assert.Equal(new[] { "Ben", "Cole", "ben@example.com", "555-0303" }, new[] { contacts[1].FirstName, contacts[1].LastName, contacts[1].Email1Address, contacts[1].MobilePhone });
        }

        [Fact]
        public void Accounts_ComeFromEudoraIni_SettingsAndPersonas()
        {
            var accounts = new List<IAccount>();
            foreach (IAccount account in new EudoraClientBuilder().Accounts)
                accounts.Add(account);

            Assert.Equal(2, accounts.Count);
            IAccount dominant = accounts[0], work = accounts[1];
            Assert.Equal(new[] { "pop.example.com", "anna", "anna@example.com", "Anna Berg", "smtp.example.com" },
                new[] { dominant.POP3Server, dominant.POP3UserName, dominant.POP3EmailAddress, dominant.DisplayAs, dominant.SMTPServer });
            Assert.True(dominant.IsDefaultAccount && dominant.POP3LeaveOnServer);
            // LoginName names the user apart from POPAccount.
            Assert.Equal(new[] { "mail.work.example", "anna.berg", "aberg@mail.work.example", "smtp.work.example" },
                new[] { work.POP3Server, work.POP3UserName, work.POP3EmailAddress, work.SMTPServer });
            Assert.False(work.IsDefaultAccount || work.POP3LeaveOnServer);
            // IsEmailMatch accepts the login name even when the letter case differs.
            Assert.True(work.IsEmailMatch("Anna.Berg"));
        }
    }

    /// <summary>
    /// Uses the poco data copy, registered by a Path value directly on a key under the current
    /// user.
    /// </summary>
    public class PocoTests : ClientDataFolder
    {
        public PocoTests() : base("poco", Registry.CurrentUser, @"SOFTWARE\Poco Systems Inc") { }

        [Fact]
        public void Folders_MailBoxAndSubfolder_FirstMessageKeepsAllItsHeaders()
        {
            // Expects exactly one top-level Inbox with two messages and one Archive subfolder.
            IClient poco = new PocoClientBuilder();

            IFolder inbox = Assert.Single(Folders(poco.Folders));
            Assert.Equal("Inbox", inbox.Name);
            List<string> messages = Mime(inbox);
            Assert.Equal(2, messages.Count);
            // The first message keeps its Return-Path line and its body but holds nothing of the
            // second message, which shows that messages are split at the right boundary.
            Assert.Contains("Return-Path: <ben@example.com>", messages[0]);
            Assert.Contains("Subject: Lunch", messages[0]);
            Assert.Contains("Lunch at noon?", messages[0]);
            Assert.DoesNotContain("Report", messages[0]);
            Assert.Contains("Subject: Report", messages[1]);

            IFolder archive = Assert.Single(Folders(inbox.Folders));
            Assert.Equal("Archive", archive.Name);
            Assert.Contains("Subject: Old plan", Assert.Single(Mime(archive)));
        }

        [Fact]
        public void ContactsAndAccounts_ComeFromTheirIniFiles()
        {
            // One builder supplies both the contacts and the single account. The ports are ulong,
            // so the expected array is typed ulong[].
            IClient poco = new PocoClientBuilder();
            var contacts = new List<IContact>();
            foreach (IContact contact in poco.Contacts)
                contacts.Add(contact);
            Assert.Equal(new[] { "Anna Berg anna@example.com Main Street 1 Springfield 555-0101", "Ben Cole ben@example.com Acme 555-0202" },
                new[] { string.Join(" ", contacts[0].FirstName, contacts[0].LastName, contacts[0].Email1Address, contacts[0].HomeStreet, contacts[0].HomeCity, contacts[0].HomePhone),
                        string.Join(" ", contacts[1].FirstName, contacts[1].LastName, contacts[1].Email1Address, contacts[1].Company, contacts[1].BusinessPhone) });

            var accounts = new List<IAccount>();
            foreach (IAccount account in poco.Accounts)
                accounts.Add(account);
            IAccount anna = Assert.Single(accounts);
            Assert.Equal(new[] { "pop.example.com", "anna", "anna@example.com", "Anna Berg", "smtp.example.com" },
                new[] { anna.POP3Server, anna.POP3UserName, anna.POP3EmailAddress, anna.DisplayAs, anna.SMTPServer });
            Assert.Equal(new ulong[] { 995, 587 }, new[] { anna.POP3Port, anna.SMTPPort });
            Assert.True(anna.POP3SecureConnection && anna.IsDefaultAccount);
        }
    }
}
