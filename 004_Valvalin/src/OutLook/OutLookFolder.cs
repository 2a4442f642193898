/*
 * Wraps one Outlook MAPIFolder. The caller sets the name, session and folder. On each read,
 * Folders and Messages build fresh OutLookFolders and OutLookMessages wrappers from the session
 * and folder. Message-added notifications from a messages wrapper are relayed to this folder's
 * MessageAdded subscribers, with the folder as sender.
 */
using System;
using System.Runtime.CompilerServices;
using ManagedOffice;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    public class OutLookFolder : IFolder
    {
        private string folderName;
        private string folderID;

        private MAPIFolder folder;
        private Application session;
        private int itemCount = 0;
        private FolderDelegate ap = null;
        /// <summary>
        /// Add and remove combine delegates under a lock on this instance via Synchronized, so
        /// concurrent subscriptions do not lose handlers.
        /// </summary>
        public event FolderDelegate MessageAdded
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                ap = ap + value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                ap = ap - value;
            }
        }

        public OutLookFolder()
        {
        }

        public void SetFolderName(string name)
        {
            folderName = name;
        }

        public void SetSession(Application app)
        {
            session = app;
        }

        public void SetFolder(MAPIFolder fld)
        {
            folder = fld;
        }

        public IFolders Folders
        {
            get
            {
                // SetFolder and SetSession must have run first; otherwise the new collection
                // receives null.
                OutLookFolders coll = new OutLookFolders();            
                coll.SetFolder(folder);
                coll.SetSession(session);
                return coll;
            }
        }

        public IMessages Messages
        {
            get
            {
                OutLookMessages msg = new OutLookMessages();
                // Only wrappers obtained through this property are wired to relay their events
                // here.
                msg.MessageAddedEvent += new FolderDelegate(messages_MessageAddedEvent);
                msg.SetSession(session);
                msg.SetFolder(folder);
                return msg;
            }
        }

        void messages_MessageAddedEvent(object sender, EventArgs e)
        {
 	         if(ap != null)
             {
                 // The cast throws InvalidCastException if the wrapper raises any other EventArgs
                 // type.
                 MessageEventArgs args = (MessageEventArgs)e;
                 ap(this, args);
             }
        }
 
        public string Name
        {
            get
            {
                return folderName;
            }
        }

        public string FolderID
        {
            get
            {
                return folderID;
            }
            set
            {
                folderID = value;
            }
        }

        public int ItemCount
        {
            get
            {
                // Not updated by this class; it holds only what a caller assigned, 0 by default.
                return itemCount;
            }
            set
            {
                itemCount = value;
            }
        }
    }
}
