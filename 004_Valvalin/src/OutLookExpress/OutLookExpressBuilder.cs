/*
 * Exposes Outlook Express data through the IClient members, building a fresh wrapper on each read
 * of Folders, Contacts or Accounts. Every Folders wrapper shares the one OEFolderManagerClass
 * instance created with the builder, and Accounts enumerates the accounts before returning.
 * Distribution lists and appointments return null, Process does nothing, and isInstalled always
 * returns true. The processed flag is static, so SetProcessedStatus on any instance changes
 * HasProcessed for all of them.
 */
using ManagedOffice;

using Valvalin.Common;
using OESTORE;

namespace Valvalin.OutLookExpress
{
    public class OutLookExpressBuilder : ClientBuilder, IClient
    {

        public OutLookExpressBuilder()
        {
        }

        public void SetProcessedStatus(bool flag)
        {
            hasRan = flag;
        }
        public override void Process()
        {
        }
        #region IClient Members
        private static bool hasRan = false;

        public IFolders Folders
        {
            get 
            {
                OutLookExpressFolders olFolders =
                    new OutLookExpressFolders();

                olFolders.SetManager(fm);

                return olFolders;
            }
        }
        /// <summary>
        /// Created once per builder and shared by every OutLookExpressFolders it hands out.
        /// </summary>
        OEFolderManager fm = new OEFolderManagerClass();
        public IContacts Contacts
        {
            get 
            {
                OutLookExpressContacts olContacts =
                    new OutLookExpressContacts();
               
                return olContacts;
            }
        }

        public IDistLists DistributionLists
        {
            get { return null; }
        }
        public IAccounts Accounts
        {
            get 
            {
                OutLookExpressAccounts olAccounts =
                    new OutLookExpressAccounts();

                // Runs on every read of the property, so each read enumerates the accounts again.
                olAccounts.EnumAccounts();
                return olAccounts;
               
           }
        }

        public IAppointments Appointments
        {
            get { return null; }
        }
        public string ClientName
        {
            get
            {
               return "OutlookExpress";
            }
        }
        #endregion

        #region IClient Members


        public bool isInstalled()
        {
            return true;
        }

        #endregion

        #region IClient Members


        public bool HasProcessed
        {
            get
            {
                return hasRan;
            }
        }

        #endregion
    }
}
