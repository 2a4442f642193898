/*
 * Presents an EFolder read from descmap.pce as an IFolder. SetFolder, SetItem and SetEmbedLocation
 * must be called before the properties are read, since Folders, Messages and Name use folder and
 * item without null checks. Folders builds a new EudoraFolders view on each read, and Messages
 * parses the mailbox file on each read.
 */
using System;
using Valvalin.Common;

namespace Valvalin.Eudora
{
    /// <summary>
    /// A Eudora folder: its messages are those of the mailbox set through SetItem, its folders
    /// are its subfolders and its other mailboxes.
    /// </summary>
    public class EudoraFolder : IFolder, IFolderEvents
    {
        private EFolder folder;
        private Data item;
        private string embedLocation;
        private string folderID;
        private EudoraMapping mapper = new EudoraMapping();

        public void SetEmbedLocation(string loc)
        {
            embedLocation = loc;
        }

        public void SetFolder(EFolder f)
        {
            folder = f;
        }

        public void SetItem(Data d)
        {
            item = d;
        }

        public IFolders Folders
        {
            get
            {
                EudoraFolders folders = new EudoraFolders();
                folders.SetDataLocation(embedLocation);
                folders.FolderItems = folder.GetFolders;
                // Leaves out the mailbox this folder shows as its own messages, so it is not
                // listed again as a child; Data.Equals decides which entry matches.
                folders.MailBoxItems = folder.GetItems.FindAll(delegate(Data d) { return !d.Equals(item); });
                return folders;
            }
        }

        /// <summary>
        /// A folder with no mailbox has no messages.
        /// </summary>
        public IMessages Messages
        {
            get
            {
                EudoraMessages messages = new EudoraMessages();
                if (item.file != null)
                    messages.ProcessMBox(item.file, embedLocation);
                return messages;
            }
        }

        public string Name
        {
            // The name comes from the folder, not its mailbox, passed through EudoraMapping.
            get { return mapper.GetMappedMailBoxName(folder.Name); }
        }

        public string FolderID
        {
            get { return folderID; }
            // Only stored here; nothing in this class sets it.
            set { folderID = value; }
        }

        public int ItemCount
        {
            // Always 0; the count is not taken from the mailbox.
            get { return 0; }
        }

        public event EventHandler<ImportEventArgs> FolderChangedEvent;
        public event FolderEvents_Handler.FolderEvents_OnNewMessageHandler OnNewMessage;
    }
}
