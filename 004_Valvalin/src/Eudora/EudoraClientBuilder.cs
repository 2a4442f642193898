using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using Valvalin.Common;

namespace Valvalin.Eudora
{
    /// <summary>
    /// Gives access to Eudora's folders, contacts and accounts in its data folder, which the Path
    /// value of Eudora.exe's App Paths key names: the mailbox list descmap.pce (one
    /// "name,file,type,flag" line a mailbox, type F for a folder with its own descmap.pce),
    /// Nickname\Contacts.txt and Eudora.ini.
    /// </summary>
    public class EudoraClientBuilder : ClientBuilder, IClient
    {
        /// <summary>
        /// Static, so the processed flag is shared by every instance of this builder.
        /// </summary>
        private static bool hasRan = false;
        private string dataLocation;

        public EudoraClientBuilder()
        {
            RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Eudora.exe");
            if (key != null && key.GetValue("Path") != null)
                dataLocation = key.GetValue("Path").ToString();
        }

        public void SetProcessedStatus(bool flag)
        {
            hasRan = flag;
        }

        public override void Process()
        {
        }

        /// <summary>
        /// Reads a descmap.pce into folders and mailboxes, each with its file's full path; a
        /// folder's own list is read into its children.
        /// </summary>
        private static void ReadMailBoxList(string location, List<EFolder> folderItems, List<Data> mailBoxItems)
        {
            string list = Path.Combine(location, "descmap.pce");
            if (!File.Exists(list))
                return;
            foreach (string line in File.ReadAllLines(list))
            {
                string[] fields = line.Split(',');
                if (fields.Length < 4)
                    continue;
                Data data = new Data();
                data.name = fields[0].Trim();
                data.file = Path.Combine(location, fields[1].Trim());
                data.type = fields[2].Trim();
                data.flag = fields[3].Trim();
                if (data.type == "F")
                {
                    EFolder folder = new EFolder(data);
                    ReadMailBoxList(data.file, folder.GetFolders, folder.GetItems);
                    folderItems.Add(folder);
                }
                else
                    mailBoxItems.Add(data);
            }
        }

        #region IClient Members

        public IFolders Folders
        {
            get
            {
                EudoraFolders folders = new EudoraFolders();
                folders.SetDataLocation(dataLocation);
                ReadMailBoxList(dataLocation, folders.FolderItems, folders.MailBoxItems);
                return folders;
            }
        }

        public IContacts Contacts
        {
            get
            {
                EudoraContacts contacts = new EudoraContacts();
                contacts.EnumContacts(dataLocation);
                return contacts;
            }
        }

        /// <summary>
        /// Distribution lists and appointments are not offered for this client, and callers get
        /// null.
        /// </summary>
        public IDistLists DistributionLists
        {
            get { return null; }
        }

        public IAccounts Accounts
        {
            get
            {
                EudoraAccounts accounts = new EudoraAccounts();
                accounts.EnumAccounts(dataLocation);
                return accounts;
            }
        }

        public IAppointments Appointments
        {
            get { return null; }
        }

        public string ClientName
        {
            get { return "Eudora"; }
        }

        public bool isInstalled()
        {
            return dataLocation != null && dataLocation.Length > 0;
        }

        public bool HasProcessed
        {
            get { return hasRan; }
        }

        #endregion
    }
}
