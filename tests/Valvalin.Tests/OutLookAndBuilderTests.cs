/*
 * Checks OutLookClientBuilder and Builder. OutLookClientBuilder reads a store folder named by the
 * OUTLOOK_ROOT environment variable, and accounts written under the current user's Internet
 * Account Manager key. Builder decides which clients are installed from App Paths keys under the
 * local machine and from a key under the current user. Each class sets its environment variables
 * in the constructor; Dispose clears them and removes any registry keys a test may have created.
 * Handlers collect the builder's MailMessageAdded and AccountAdded events, so the order of
 * announcements can be checked against the order of enumeration.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using Valvalin.OutLook;
using Xunit;

namespace Valvalin.Tests
{
    /// <summary>
    /// Outlook through ManagedOffice over the stand-in's store (data/outlook).
    /// </summary>
    public class OutLookTests : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor body, so this builder exists before
        /// OUTLOOK_ROOT is set. The tests rely on the variable being read only when folders,
        /// contacts or accounts are enumerated.
        /// </summary>
        private readonly IClient client = new OutLookClientBuilder();

        public OutLookTests()
        {
            Environment.SetEnvironmentVariable("OUTLOOK_ROOT", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "outlook"));
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("OUTLOOK_ROOT", null);
            // The false argument keeps the deletion quiet when the key was never created; only the
            // accounts test creates it.
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\Microsoft\Internet Account Manager", false);
        }

        /// <summary>
        /// Parses each message with MimeKit and appends its MarkedRead flag to the caller's list,
        /// so flags line up with messages by index. The list is shared across calls, which is why
        /// it is cleared before the Inbox is read.
        /// </summary>
        private static List<MimeKit.MimeMessage> Messages(IFolder folder, List<bool> read)
        {
            var list = new List<MimeKit.MimeMessage>();
            foreach (IMessage message in folder.Messages)
            {
                list.Add(MimeKit.MimeMessage.Load(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(message.Mime))));
                read.Add(message.MarkedRead);
            }
            return list;
        }

        [Fact]
        public void Folders_WithItemCounts_AndEachMailAsMimeWithItsReadFlag()
        {
            // The handler records the subject of each announced mail. The event fires while
            // messages are enumerated, so this list fills only during the Messages calls below.
            var added = new List<string>();
            ((OutLookClientBuilder)client).MailMessageAdded += (sender, e) => added.Add(((Common.MessageEventArgs)e).MailSubject);
            List<IFolder> folders = ClientDataFolder.Folders(client.Folders);
            // Each folder is paired with its ItemCount. Contacts counts 3, matching the two
            // contacts and one distribution list read in the next test.
            Assert.Equal(new[] { "Calendar 1", "Contacts 3", "Drafts 1", "Inbox 2", "Sent 1" }, folders.Select(f => f.Name + " " + f.ItemCount));

            var read = new List<bool>();
            // An appointment is no mail; an unsent draft has no sender.
            Assert.Empty(Messages(folders[0], read));
            // The draft has no sender, so its From list is empty rather than missing.
            MimeKit.MimeMessage draft = Assert.Single(Messages(folders[2], read));
            Assert.Equal("Unsent", draft.Subject);
            Assert.Empty(draft.From);
            read.Clear();
            List<MimeKit.MimeMessage> inbox = Messages(folders[3], read);
            // Read flags follow message order: the first Inbox mail is read and the second is not.
            Assert.Equal(new[] { true, false }, read);
            MimeKit.MimeMessage lunch = inbox[0], plan = inbox[1];
            Assert.Equal(new[] { "Lunch", "Ben Cole", "ben@example.com", "anna@example.com", "carl@example.com" },
                new[] { lunch.Subject, lunch.From.Mailboxes.Single().Name, lunch.From.Mailboxes.Single().Address, lunch.To.Mailboxes.Single().Address, lunch.Cc.Mailboxes.Single().Address });
            Assert.Equal(new DateTime(2024, 1, 15, 14, 30, 0), lunch.Date.DateTime);
            Assert.Contains("Lunch at noon?", lunch.HtmlBody);
            Assert.Equal("ed@example.com", plan.Bcc.Mailboxes.Single().Address);
            Assert.Contains("<p>The <b>plan</b>.</p>", plan.HtmlBody);
            // Announcements follow enumeration order, so Drafts comes before Inbox, and the
            // calendar item adds nothing. Project is missing because its subfolder has not been
            // read yet.
            Assert.Equal(new[] { "Unsent", "Lunch", "Plan" }, added);

            IFolder projects = Assert.Single(ClientDataFolder.Folders(folders[3].Folders));
            Assert.Equal("Project", Assert.Single(Messages(projects, read)).Subject);
            // The contacts folder holds no mail.
            Assert.Empty(Messages(folders[1], read));
        }

        [Fact]
        public void ContactsAndDistributionList_ComeFromTheContactsFolder()
        {
            var contacts = new List<IContact>();
            foreach (IContact contact in client.Contacts)
                contacts.Add(contact);
            Assert.Equal(2, contacts.Count);
            Assert.Equal(new[] { "Anna", "Maria", "Berg", "anna@example.com", "Main Street 1", "Springfield", "555-0101" },
                new[] { contacts[0].FirstName, contacts[0].MiddleName, contacts[0].LastName, contacts[0].Email1Address, contacts[0].HomeStreet, contacts[0].HomeCity, contacts[0].HomePhone });
            Assert.Equal(new[] { "Ben", "Acme", "Sales", "Shelbyville", "555-0202" },
                new[] { contacts[1].FirstName, contacts[1].Company, contacts[1].Department, contacts[1].BusinessCity, contacts[1].BusinessPhone });

            var lists = new List<IDistList>();
            foreach (IDistList list in client.DistributionLists)
                lists.Add(list);
            IDistList friends = Assert.Single(lists);
            Assert.Equal("Friends", friends.ListName);
            // ListItems is not a generic collection, so Cast<string> is needed to compare its
            // member addresses in order.
            Assert.Equal(new[] { "anna@example.com", "ben@example.com" }, friends.ListItems.Cast<string>());
        }

        [Fact]
        public void Accounts_OneForEachAccountKey_EachAnnounced()
        {
            // Writes two numbered account subkeys that share an SMTP server and store the POP3
            // port as a DWORD. No SMTP Port value is written.
            foreach (string[] account in new[] { new[] { "00000001", "pop.example.com", "anna" }, new[] { "00000002", "pop.work.example", "aberg" } })
                using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Internet Account Manager\Accounts\" + account[0]))
                {
                    key.SetValue("Account Name", account[1]);
                    key.SetValue("POP3 Server", account[1]);
                    key.SetValue("POP3 User Name", account[2]);
                    key.SetValue("POP3 Port", 995, RegistryValueKind.DWord);
                    key.SetValue("SMTP Server", "smtp.example.com");
                }
            // Each AccountAdded event carries the account's POP3 server as its message, one per
            // key, in key order.
            var announced = new List<string>();
            ((OutLookClientBuilder)client).AccountAdded += (sender, e) => announced.Add(((Common.AccountEventArgs)e).Message);

            var accounts = new List<IAccount>();
            foreach (IAccount account in client.Accounts)
                accounts.Add(account);

            Assert.Equal(new[] { "pop.example.com", "pop.work.example" }, announced);
            // No SMTP Port value was written, so both accounts must report port 25.
            Assert.Equal(new[] { "pop.example.com anna 995 smtp.example.com 25", "pop.work.example aberg 995 smtp.example.com 25" },
                accounts.Select(a => string.Join(" ", a.POP3Server, a.POP3UserName, a.POP3Port, a.SMTPServer, a.SMTPPort)));
        }
    }

    /// <summary>
    /// Builder finds the clients from the registry's App Paths keys (and Poco's own key).
    /// </summary>
    public class BuilderTests : IDisposable
    {
        /// <summary>
        /// The trailing backslash lets a program name be appended directly to form its key path.
        /// </summary>
        private const string AppPaths = @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\";
        private readonly string data = Path.Combine(Path.GetTempPath(), "valvalin-" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// Copies the whole data folder, then duplicates its thunderbird profile into
        /// config/Thunderbird and points XDG_CONFIG_HOME at config. ThunderBirdTests uses the same
        /// layout.
        /// </summary>
        public BuilderTests()
        {
            ThunderBirdTests.CopyFolder(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"), data);
            ThunderBirdTests.CopyFolder(Path.Combine(data, "thunderbird"), Path.Combine(data, "config", "Thunderbird"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(data, "config"));
        }

        /// <summary>
        /// Removes all three App Paths keys and Poco's key whether or not this test created them;
        /// false suppresses the error for a missing key.
        /// </summary>
        public void Dispose()
        {
            foreach (string program in new[] { "THUNDERBIRD.EXE", "Eudora.exe", "OUTLOOK.EXE" })
                Registry.LocalMachine.DeleteSubKeyTree(AppPaths + program, false);
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\\Poco Systems Inc", false);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", null);
            Directory.Delete(data, true);
        }

        private static void Install(string program, string path)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(AppPaths + program))
                key.SetValue("Path", path);
        }

        [Fact]
        public void AvailableClients_AreThoseInstalled_InTheCodesOrder()
        {
            // With nothing registered, no client is available.
            Assert.Empty(new Builder().AvailableClients());

            Install("THUNDERBIRD.EXE", "/opt/thunderbird");
            Install("Eudora.exe", Path.Combine(data, "eudora"));
            Registry.CurrentUser.CreateSubKey("SOFTWARE\\Poco Systems Inc").Close();
            // The order is fixed by Builder, not by the order of registration: ThunderBird was
            // registered first, yet Eudora is listed first. Poco needs only its key to exist, with
            // no values.
            Assert.Equal(new[] { "Eudora", "ThunderBird", "Poco" }, new Builder().AvailableClients().Cast<string>());
        }

        [Fact]
        public void ProcessSelectedClients_GivesTheInstalledOnesReadingTheirStores()
        {
            Install("THUNDERBIRD.EXE", "/opt/thunderbird");
            Install("Eudora.exe", Path.Combine(data, "eudora"));
            Builder builder = new Builder();
            // Outlook is requested but not registered, so it is dropped, while the requested order
            // of ThunderBird before Eudora is kept.
            builder.ProcessSelectedClients(new StringCollection { "ThunderBird", "Outlook", "Eudora" });

            Assert.Equal(new[] { "ThunderBird", "Eudora" }, builder.ProcessedClients.Select(c => c.ClientName));
            IClient thunderBird = builder.ProcessedClients[0], eudora = builder.ProcessedClients[1];
            // ThunderBird shows three folders and Eudora four, each read from its copied data.
            Assert.Equal(3, ClientDataFolder.Folders(thunderBird.Folders).Count);
            Assert.Equal(4, ClientDataFolder.Folders(eudora.Folders).Count);
            var names = new List<string>();
            foreach (IContact contact in thunderBird.Contacts)
                names.Add(contact.FirstName);
            foreach (IContact contact in eudora.Contacts)
                names.Add(contact.FirstName);
            // The contacts of both clients appear, each client's in its own file order.
            Assert.Equal(new[] { "Anna", "Ben", "Anna", "Ben" }, names);
        }
    }
}
