/*
 * Front for enumerating Outlook folders: the setters store a session and an optional start folder,
 * and GetEnumerator creates an enumerator, subscribes to its folder and message events, then runs
 * the enumeration. Events raised by the enumerator are re-raised as FolderProcessed and
 * MessageProcessed with this object as sender.
 */
using System;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    public class OutLookFolders : IFolders
    {
        private ManagedOffice.MAPIFolder folder;
        private ManagedOffice.Application session;
        private string path;

        public event FolderDelegate FolderProcessed;
        public event FolderDelegate MessageProcessed;

        public OutLookFolders()
        {
            
        }

        public void SetFolder(ManagedOffice.MAPIFolder fld)
        {
            folder = fld;
        }

        public void SetFolderPath(string folderPath)
        {
            path = folderPath;
        }

        public void SetSession(ManagedOffice.Application appSession)
        {
            session = appSession;
        }

        /// <summary>
        /// Handlers are attached before EnumFolders runs because folder events fire during
        /// enumeration and would otherwise be missed; a null folder makes the enumerator walk the
        /// session's stores instead of one folder.
        /// </summary>
        public IFoldersEnumerator GetEnumerator()
        {
            OutLookFoldersEnumerator myEnum = new OutLookFoldersEnumerator();
            myEnum.MessageAdded += new FolderDelegate(enumerator_MessageAdded);
            myEnum.FolderAdded += new FolderDelegate(enumerator_FolderAdded);
            myEnum.EnumFolders(session, folder);
            return myEnum;
        }

        void enumerator_MessageAdded(object sender, EventArgs e)
        {
            if (MessageProcessed != null)
            {
                // The cast requires MessageEventArgs; any other EventArgs throws
                // InvalidCastException.
                MessageEventArgs arg = (MessageEventArgs)e;
                MessageProcessed(this, arg);
            }
        }

        void enumerator_FolderAdded(object sender, EventArgs e)
        {
            FolderEventArgs ev = (FolderEventArgs)e;
            FireFolderProcessedEvent(ev);
        }

        private void FireFolderProcessedEvent(FolderEventArgs ev)
        {
            if (FolderProcessed != null)
            {
                FolderProcessed(this, ev);
            }
        }

    }

}
