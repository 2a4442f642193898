/*
 * Represents one Poco mail folder by a base path. Folders builds a child collection from that same
 * path. Messages parses the mailbox file formed by appending .mbx to the path, creating a fresh
 * result on every access.
 */
using System;
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoFolder : IFolder
    {
        private string folderName;
        private int itemCount = 0;
        private string folderID;
        private string folderPath;

        public PocoFolder()
        {
        }

        public void SetFolderPath(string path)
        {
            folderPath = path;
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
                PocoFolders folders = new PocoFolders();
                folders.SetFolderMailPath(folderPath);
                return folders;
            }
        }

        /// <summary>
        /// For a path ending in Inbox, the file read is Inbox.mbx. SetFolderPath must run first.
        /// </summary>
        public IMessages Messages
        {
            get 
            {    
                PocoMessages messages = new PocoMessages();
                messages.ProcessMessageFolder(folderPath + ".mbx");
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

        public event System.EventHandler<Valvalin.Common.ImportEventArgs> FolderChangedEvent;

        /// <summary>
        /// Unlike most members, this count is settable, and nothing here updates it from the parsed
        /// messages.
        /// </summary>
        public int ItemCount
        {
            get { return itemCount; }
            set { itemCount = value; }
        }

        #endregion
    }
}
