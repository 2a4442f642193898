/*
 * Wraps an OESTORE.OEFolder as an IFolder. The OEFolder given through SetFolder is what Folders
 * and Messages pass on, and each read of either builds a fresh wrapper around it. The name, ID and
 * item count are plain stored values set by the caller.
 */
using System;
using Valvalin.Common;

namespace Valvalin.OutLookExpress
{
    public class OutLookExpressFolder : IFolder, IFolderEvents
    {
        private string folderName;
        private string folderID;
        private IFolders expressFolders;
        private OESTORE.OEFolder folder;
        private int itemCount = 0;

        public OutLookExpressFolder() { }

        public void SetFolder(IFolders fld)
        {
            expressFolders = fld;
        }
        /// <summary>
        /// Folders and Messages pass this folder on, so it must be set before either of them is
        /// read.
        /// </summary>
        public void SetFolder(OESTORE.OEFolder f)
        {
            folder = f;
        }
        public void SetFolderName(string name)
        {
            folderName = name;
        }
        #region IFolder Members

        public IFolders Folders
        {
            get
            {
                OutLookExpressFolders folds = new OutLookExpressFolders();
                folds.SetFolder(folder);
                return folds;
            }
        }

        public IMessages Messages
        {
            get 
            {
                OutLookExpressMessages messages = new OutLookExpressMessages();
                messages.SetFolders(folder);
                NewMessage("Test message");
                return messages;
            }
        }

        public string Name
        {
            get { return folderName; }
        }

        public string FolderID
        {
            get { return folderID; }
            set { folderID = value; }
        }

        public int ItemCount
        {
            get { return itemCount; }
            set { itemCount = value; }
        }

        public event EventHandler<ImportEventArgs> FolderChangedEvent;

        public event FolderEvents_Handler.FolderEvents_OnNewMessageHandler OnNewMessage;

        #endregion

        /// <summary>
        /// Raises OnNewMessage with the given text only when a handler is attached.
        /// </summary>
        public void NewMessage(string message)
        {
            if (OnNewMessage != null)
                OnNewMessage(message);
        }
    }
}
