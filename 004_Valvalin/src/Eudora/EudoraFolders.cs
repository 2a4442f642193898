/*
 * Holds a data location and two item lists, EFolder and Data, behind settable properties.
 * GetEnumerator hands this whole object to a new EudoraFoldersEnumerator, so the enumerator works
 * from this instance's current state.
 */
using System;
using System.Collections.Generic;

using Valvalin.Common;

namespace Valvalin.Eudora
{
    public class EudoraFolders : IFolders
    {
        /// <summary>
        /// Null until SetDataLocation is called; the value is stored without any check.
        /// </summary>
        private string dataLocation;
        private List<EFolder> folderItems = new List<EFolder>();
        private List<Data> mboxItems = new List<Data>();

        public EudoraFolders()
        {
        }

        public List<EFolder> FolderItems
        {
            get
            {
                return folderItems;
            }
            set
            {
                // Swaps in the caller's list itself. Later changes to that list are visible here.
                folderItems = value;
            }
        }


        public List<Data> MailBoxItems
        {
            get
            {
                return mboxItems;
            }
            set
            {
                mboxItems = value;
            }
        }


        public void SetDataLocation(string loc)
        {
            dataLocation = loc;
        }

        public string GetDataLocation()
        {
            return dataLocation;
        }

        public IFoldersEnumerator GetEnumerator()
        {
            EudoraFoldersEnumerator enumerator = new EudoraFoldersEnumerator();
            // Each call creates a fresh enumerator and gives it this instance, not copies of its
            // lists.
            enumerator.SetCollection(this);
            return enumerator;
        }

        public event EventHandler<ImportEventArgs> FolderCreatedEvent;
    }
}
