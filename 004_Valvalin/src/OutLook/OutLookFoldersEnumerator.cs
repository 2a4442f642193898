/*
 * Gathers Outlook folders by registering itself with OutLookMigrator, which reports folders back
 * through OnFolder; each one is recorded with its session and item count and announced through
 * FolderAdded. Afterwards MoveNext and Current walk the recorded list, and each Current read
 * builds an OutLookFolder whose mailbox name is mapped through MboxMapping and whose message
 * events are forwarded as MessageAdded.
 */
using System;
using System.Collections.Generic;
using ManagedOffice;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    public class OutLookFoldersEnumerator : FolderEventListener, IFoldersEnumerator
    {
        private Application session;
        private OutLookMigrator migrator = new OutLookMigrator();
        private int index = -1;
        private List<OutLookFolderInfo> folders = new List<OutLookFolderInfo>();
        private MboxMapping mboxMap = new MboxMapping();

        public event FolderDelegate FolderAdded;
        public event FolderDelegate MessageAdded;


        public OutLookFoldersEnumerator()
        {
            
        }

        public override void OnFolder(ManagedOffice.Application app, ManagedOffice.MAPIFolder folder, string name)
        {
            OutLookFolderInfo fInfo = new OutLookFolderInfo();
            fInfo.folder = folder;
            fInfo.name = name;
            fInfo.session = app;
            // Items.Count is read while the folder is being reported and cached for Current.
            fInfo.itemCount = folder.Items.Count;
            folders.Add(fInfo);
            FireFolderCompleteEvent(fInfo);
        }

        private void FireFolderCompleteEvent(OutLookFolderInfo item)
        {
            if (FolderAdded != null)
            {
                FolderEventArgs ev = new FolderEventArgs(item.name, true, false);
                FolderAdded(this, ev);
            }
        }

        public void EnumFolders(Application appSession, MAPIFolder fld)
        {
            session = appSession;
            // A null folder enumerates the session's stores; otherwise the store is opened
            // starting from the given folder.
            if (fld == null)
                migrator.EnumerateStores(session, this);
            else
            {
                string path = fld.FullFolderPath;
                migrator.OpenFolderStore(session, fld, this);
            }
        }

        #region IFolders Member

        public IFolder Current
        {
            get 
            {
                // Each read returns a new OutLookFolder with its own MessageAdded subscription, so
                // two reads at one position yield two objects; reading before MoveNext throws
                // because index is -1.
                OutLookFolder folder = new OutLookFolder();
                folder.MessageAdded += new FolderDelegate(folder_MessageAdded);
                folder.SetFolderName(mboxMap.GetMappedMailBoxName(folders[index].name.ToString()));
                folder.SetFolder(folders[index].folder);
                folder.SetSession(folders[index].session);
                folder.ItemCount = folders[index].itemCount;
                return folder;
            }
        }

        private void folder_MessageAdded(object sender, EventArgs e)
        {
            if (MessageAdded != null)
            {
                MessageEventArgs arg = (MessageEventArgs)e;
                MessageAdded(this, arg);
            }
        }

        public bool MoveNext()
        {
            if (index < folders.Count - 1)
            {
                index++;
                return true;
            }
            return false;
        }

        public void Reset()
        {
            index = -1;
        }

        #endregion
    }
}
