/*
 * Checks OutLookExpressBuilder, which reads folders from the directory named by OESTORE_ROOT and
 * contacts from the file named by NKTWAB_FILE. Accounts come from a numbered subkey under the
 * current user's Internet Account Manager key. The constructor sets both variables before each
 * test, and Dispose clears them and deletes the account key tree. Messages are parsed with MimeKit
 * so subjects, senders, text bodies and attachments can be compared.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Valvalin.OutLookExpress;
using Xunit;

namespace Valvalin.Tests
{
    /// <summary>
    /// The store (data/oestore) and address book (data/wab.txt) through the stand-ins' settings,
    /// and an account in the current user's registry.
    /// </summary>
    public class OutLookExpressTests : IDisposable
    {
        /// <summary>
        /// This is the only account subkey written, so exactly one account is expected.
        /// </summary>
        private const string AccountKey = @"Software\Microsoft\Internet Account Manager\Accounts\00000001";
        /// <summary>
        /// The builder is created before the constructor sets the variables, so it must read them
        /// only when it is enumerated.
        /// </summary>
        private readonly IClient client = new OutLookExpressBuilder();

        public OutLookExpressTests()
        {
            Environment.SetEnvironmentVariable("OESTORE_ROOT", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "oestore"));
            Environment.SetEnvironmentVariable("NKTWAB_FILE", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "wab.txt"));
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("OESTORE_ROOT", null);
            Environment.SetEnvironmentVariable("NKTWAB_FILE", null);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\Microsoft\Internet Account Manager", false);
        }

        /// <summary>
        /// Parses every message of one folder in enumeration order.
        /// </summary>
        private static List<MimeKit.MimeMessage> Messages(IFolder folder)
        {
            var list = new List<MimeKit.MimeMessage>();
            foreach (IMessage message in folder.Messages)
                list.Add(MimeKit.MimeMessage.Load(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(message.Mime))));
            return list;
        }

        [Fact]
        public void Folders_AllTopLevelFoldersAndTheirSubfolders_WithTheirMessages()
        {
            // Only top-level folders are listed here; subfolders are reached through each folder's
            // own Folders.
            List<IFolder> folders = ClientDataFolder.Folders(client.Folders);
            // Local Folders is left out; the folder after one with subfolders is not skipped.
            Assert.Equal(new[] { "Archive", "Inbox", "Sent Items" }, folders.Select(f => f.Name));

            List<MimeKit.MimeMessage> inbox = Messages(folders[1]);
            Assert.Equal(new[] { "Lunch", "Report" }, inbox.Select(m => m.Subject));
            Assert.Equal("ben@example.com", inbox[0].From.Mailboxes.Single().Address);
            // TextBody may end with a line break, so it is trimmed before comparing.
            Assert.Equal("Lunch at noon?", inbox[0].TextBody.Trim());
            Assert.Equal("The report is attached.", inbox[1].TextBody.Trim());
            // Only MimePart attachments are considered, and Single requires exactly one of them.
            Assert.Equal("report.txt", inbox[1].Attachments.OfType<MimeKit.MimePart>().Single().FileName);

            // Projects sits under Inbox, not at the top level.
            IFolder projects = Assert.Single(ClientDataFolder.Folders(folders[1].Folders));
            Assert.Equal("Projects", projects.Name);
            Assert.Equal("Project plan", Assert.Single(Messages(projects)).Subject);
            Assert.Equal("Thanks", Assert.Single(Messages(folders[2])).Subject);
        }

        [Fact]
        public void Contacts_ComeFromTheAddressBook_FirstToLast()
        {
            var contacts = new List<IContact>();
            foreach (IContact contact in client.Contacts)
                contacts.Add(contact);

            Assert.Equal(2, contacts.Count);
            IContact anna = contacts[0], ben = contacts[1];
            Assert.Equal(new[] { "Anna", "Maria", "Berg", "Anna Berg", "anna@example.com", "anna.berg@home.example" },
                new[] { anna.FirstName, anna.MiddleName, anna.LastName, anna.EmailDisplayName, anna.Email1Address, anna.Email2Address });
            Assert.Equal(new[] { "Main Street 1", "Springfield", "12345", "555-0101", "555-0111" },
                new[] { anna.HomeStreet, anna.HomeCity, anna.HomePostalCode, anna.HomePhone, anna.MobilePhone });
            Assert.Equal(new[] { "Ben", "Acme", "Sales", "Mill Road 7", "Shelbyville", "555-0202" },
                new[] { ben.FirstName, ben.Company, ben.Department, ben.BusinessStreet, ben.BusinessCity, ben.BusinessPhone });

            // An empty address book has no contacts.
            string empty = Path.GetTempFileName();
            // GetTempFileName creates a zero-length file, which gives the reader an existing but
            // empty address book.
            Environment.SetEnvironmentVariable("NKTWAB_FILE", empty);
            // finally deletes the temporary file even when the assertion fails; Dispose then
            // clears the variable.
            try
            {
                contacts.Clear();
                foreach (IContact contact in client.Contacts)
                    contacts.Add(contact);
                Assert.Empty(contacts);
            }
            finally
            {
                File.Delete(empty);
            }
        }

        [Fact]
        public void Accounts_ComeFromTheInternetAccountManagerKey()
        {
            // The account is written before enumeration, with the ports and the leave-mail flag
            // stored as DWORDs.
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(AccountKey))
            {
                key.SetValue("Account Name", "Anna's mail");
                key.SetValue("POP3 Server", "pop.example.com");
                key.SetValue("POP3 User Name", "anna");
                key.SetValue("POP3 Port", 995, RegistryValueKind.DWord);
                key.SetValue("Leave Mail on Server", 1, RegistryValueKind.DWord);
                key.SetValue("SMTP Server", "smtp.example.com");
                key.SetValue("SMTP Port", 587, RegistryValueKind.DWord);
                key.SetValue("SMTP Email Address", "anna@example.com");
            }

            var accounts = new List<IAccount>();
            foreach (IAccount account in client.Accounts)
                accounts.Add(account);

            IAccount anna = Assert.Single(accounts);
            // DisplayAs comes from the Account Name value, and SMTPEmailAddress from the SMTP
            // Email Address value.
            Assert.Equal(new[] { "Anna's mail", "pop.example.com", "anna", "smtp.example.com", "anna@example.com" },
                new[] { anna.DisplayAs, anna.POP3Server, anna.POP3UserName, anna.SMTPServer, anna.SMTPEmailAddress });
            Assert.Equal(new ulong[] { 995, 587 }, new[] { anna.POP3Port, anna.SMTPPort });
            // A Leave Mail on Server value of 1 reads as true.
            Assert.True(anna.POP3LeaveOnServer);
            Assert.True(anna.IsEmailMatch("anna@example.com"));
        }
    }
}
