/*
 * Presents Thunderbird as an import source: each IClient property creates a fresh reader for
 * folders, contacts, distribution lists or accounts, pointed at paths from the shared
 * ClientProfile, and starts parsing at once where the reader offers it. Appointments return null.
 * Installation is detected from the Thunderbird entry under the App Paths registry key.
 */
using System;
using System.Collections.Generic;
using Valvalin.Common;
using Valvalin.ThunderBird;
using Microsoft.Win32;

namespace Valvalin
{
    public class ThunderBirdClientBuilder : ClientBuilder, IClient
    {
        private string name = "ThunderBird";
        /// <summary>
        /// Static, so the processed flag is shared by every instance in the process.
        /// </summary>
        private static bool hasRan = false;
        private List<IDistList> importDistLists = new List<IDistList>();
        private ClientProfile clientInfo = new ClientProfile();

        public ThunderBirdClientBuilder()
        {
           
        }

        public ClientProfile GetProfile
        {
            get
            {
                return clientInfo;
            }
        }

        public void SetProcessedStatus(bool flag)
        {
            hasRan = flag;
        }

        #region IClient Members

        /// <summary>
        /// Explicit implementation, reachable only through an IClient reference; a new reader
        /// rooted at the profile's root folder path is built on each access.
        /// </summary>
        IFolders IClient.Folders
        {
            get
            {
                ThunderBirdFolders folders = new ThunderBirdFolders();
                folders.SetFolderPath(clientInfo.RootFolderPath);

                return folders;
            }
        }


        IContacts IClient.Contacts
        {
            get 
            {
                ThunderBirdContacts contactInfo = new ThunderBirdContacts();
                contactInfo.ParseAddressBook(clientInfo.AddressBookPath);
                return contactInfo;
            }
        }

        public IDistLists DistributionLists
        {
            get 
            {
                ThunderBirdDistLists distLists = new ThunderBirdDistLists();
                distLists.ParseDistributionLists(this, clientInfo.AddressBookPath);
                return distLists; 
            }
        }

        public IAccounts Accounts
        {
            get
            {
                ThunderBirdAccounts acctInfo = new ThunderBirdAccounts();
                acctInfo.SetProfile(clientInfo);
                // The returned enumerator is discarded; the call runs on every read of this
                // property.
                acctInfo.GetEnumerator();
                return acctInfo;
            }
        }

        public IAppointments Appointments
        {
            get { return null; }
        }

        #endregion

        #region ClientBuilder Members

        public override void Process()
        {
        }

        #endregion

        #region IClient Members

        public string ClientName
        {
            get { return name; }
        }

        /// <summary>
        /// Returns true only when the HKLM App Paths entry for THUNDERBIRD.EXE has a non-empty Path
        /// value; a missing key or value leaves rk or GetValue null, the resulting
        /// NullReferenceException is caught, and false is returned.
        /// </summary>
        public bool isInstalled()
        {
            RegistryKey rk;
            const String inHKLM = @"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\THUNDERBIRD.EXE";
            try
            {
                rk = Registry.LocalMachine.OpenSubKey(inHKLM);
                if (rk.GetValue("Path").ToString().Length > 0)
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }
            return false;
        }

        public bool HasProcessed
        {
            get { return hasRan; }
        }

        #endregion
    }
}
