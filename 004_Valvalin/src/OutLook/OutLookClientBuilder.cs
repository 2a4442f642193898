using System;
using ManagedOffice;
using Microsoft.Win32;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    /// <summary>
    /// Gives access to Outlook's folders, contacts and distribution lists through ManagedOffice,
    /// and to its accounts from the registry. Outlook is started when one of them is first read.
    /// </summary>
    public class OutLookClientBuilder : ClientBuilder, IClient
    {
        /// <summary>
        /// Static, so the processed flag is shared by every instance of this builder.
        /// </summary>
        private static bool hasRan = false;
        private Application session;

        public event FolderDelegate MailFolderProcessed;
        public event FolderDelegate MailMessageAdded;
        public event AccountsDelegate AccountAdded;

        public void SetProcessedStatus(bool flag)
        {
            hasRan = flag;
        }

        public override void Process()
        {
        }

        private Application Session
        {
            get
            {
                if (session == null)
                    session = OutlookApplication.Create();
                return session;
            }
        }

        #region IClient Members

        public IFolders Folders
        {
            get
            {
                OutLookFolders folders = new OutLookFolders();
                folders.SetSession(Session);
                folders.FolderProcessed += delegate(object sender, EventArgs e) { if (MailFolderProcessed != null) MailFolderProcessed(this, e); };
                folders.MessageProcessed += delegate(object sender, EventArgs e) { if (MailMessageAdded != null) MailMessageAdded(this, e); };
                return folders;
            }
        }

        public IContacts Contacts
        {
            get
            {
                OutLookContacts contacts = new OutLookContacts();
                contacts.SetSession(Session);
                return contacts;
            }
        }

        public IDistLists DistributionLists
        {
            get
            {
                OutLookDistributionLists lists = new OutLookDistributionLists();
                lists.SetSession(Session);
                return lists;
            }
        }

        public IAccounts Accounts
        {
            get
            {
                OutLookAccounts accounts = new OutLookAccounts();
                accounts.AccountAdded += delegate(object sender, EventArgs e) { if (AccountAdded != null) AccountAdded(this, e); };
                accounts.EnumAccounts();
                return accounts;
            }
        }

        /// <summary>
        /// Appointments are not provided for this client and callers get null.
        /// </summary>
        public IAppointments Appointments
        {
            get { return null; }
        }

        public string ClientName
        {
            get { return "Outlook"; }
        }

        /// <summary>
        /// Installed when the App Paths entry of OUTLOOK.EXE has a non-empty Path value.
        /// </summary>
        public bool isInstalled()
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\OUTLOOK.EXE"))
                return key != null && key.GetValue("Path") != null && key.GetValue("Path").ToString().Length > 0;
        }

        public bool HasProcessed
        {
            get { return hasRan; }
        }

        #endregion
    }
}
