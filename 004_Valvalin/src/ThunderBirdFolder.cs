/*
 * IFolder for a Thunderbird mailbox. Setters record the folder name, path and mbox file path. The
 * Messages and Folders properties build new objects from the mbox file path on every read, and
 * until SetMimeFilePath is called they pass null.
 */
using System;
using System.IO;

using Valvalin.Common;
       
namespace Valvalin
{
    public class ThunderBirdFolder : IFolder
    {
        private string folderName;
        private string folderPath;
        private string folderID;
        private string mimeFilePath;
        /// <summary>
        /// Starts at 0 and holds only what callers assign; it is not computed from the mbox.
        /// </summary>
        private int itemCount = 0;

        public ThunderBirdFolder()
        {
        }

        public void SetFolderName(string name)
        {
            folderName = name;
        }

        public void SetFolderPath(string path)
        {
            folderPath = path;
        }

        public void SetMimeFilePath(string mimePath)
        {
            mimeFilePath = mimePath;
        }

        public IMessages Messages
        {
            get
            {
                // Each read builds a new ThunderBirdMessages and calls ParseMBox on mimeFilePath
                // again, so nothing is shared between reads.
                ThunderBirdMessages messages = new ThunderBirdMessages();
                messages.ParseMBox(mimeFilePath);
                return messages;
                                
            }
        }

        public IFolders Folders
        {
            get
            {
                ThunderBirdFolders folders = new ThunderBirdFolders();
                // Subfolders are located from mimeFilePath, not folderPath.
                folders.SetFolderPath(mimeFilePath);
                return folders;
            }
        }
        public string Name
        {
            get
            {
                return folderName;
            }
        } 

        public string Path
        {
            get
            {
                return folderPath;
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
                return itemCount;
            }
            set
            {
                itemCount = value;
            }
        }

        public event EventHandler<ImportEventArgs> FolderChangedEvent;
    }
}
