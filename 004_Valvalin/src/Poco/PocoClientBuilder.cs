using Microsoft.Win32;
using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// Gives access to Poco's folders, contacts and accounts in its data folder, which the Path
    /// value of HKCU\SOFTWARE\Poco Systems Inc names: the mailboxes (name.mbx, subfolders in the
    /// folder of the same name), addressbook.ini and accounts.ini.
    /// </summary>
    public class PocoClientBuilder : ClientBuilder, IClient
    {
        /// <summary>
        /// Static, so the processed flag is shared by every instance of this builder.
        /// </summary>
        private static bool hasRan = false;
        private string dataLocation;

        public PocoClientBuilder()
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey("SOFTWARE\\Poco Systems Inc");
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

        #region IClient Members

        public IFolders Folders
        {
            get
            {
                PocoFolders folders = new PocoFolders();
                folders.SetFolderMailPath(dataLocation);
                return folders;
            }
        }

        public IContacts Contacts
        {
            get
            {
                PocoContacts contacts = new PocoContacts();
                contacts.EnumContacts(System.IO.Path.Combine(dataLocation, "addressbook.ini"));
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
                PocoAccounts accounts = new PocoAccounts();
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
            get { return "Poco"; }
        }

        public bool isInstalled()
        {
            return Registry.CurrentUser.OpenSubKey("SOFTWARE\\Poco Systems Inc") != null;
        }

        public bool HasProcessed
        {
            get { return hasRan; }
        }

        #endregion
    }
}
