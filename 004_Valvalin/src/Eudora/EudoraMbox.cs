/*
 * Wraps a Eudora mailbox's Data record as an IFolder. SetInfo stores the record and replaces its
 * name with the mapped mailbox name, which Name then returns. Messages parses the record's file on
 * each access, using the embed location set beforehand.
 */
using System;
using Valvalin.Common;

namespace Valvalin.Eudora
{
    public class EudoraMbox : IFolder
    {
        private int itemCount = 0;
        private Data info;
        EudoraMapping mapper = new EudoraMapping();
        private string folderID;
        private string embedLocation;

        public EudoraMbox()
        {
        }

        public Data GetInfo()
        {
            return info;
        }

        /// <summary>
        /// Must run before Name or Messages, because both read info.
        /// </summary>
        public void SetInfo(Data data)
        {
            info  = data;
            info.name = mapper.GetMappedMailBoxName(data.name);
        }

        public void SetEmbedLocation(string loc)
        {
            embedLocation = loc;
        }

        #region IFolder Members

        public IFolders Folders
        {
            get
            {
                EudoraFolders folders = new EudoraFolders();
                return folders;
            }
        }

        /// <summary>
        /// Builds and parses a fresh EudoraMessages on every read, so callers should keep the
        /// result rather than read the property repeatedly. embedLocation is passed as it stands,
        /// and is null if SetEmbedLocation was never called.
        /// </summary>
        public IMessages Messages
        {
            get {
                EudoraMessages messages = new EudoraMessages();
                messages.ProcessMBox(info.file, embedLocation);
                return messages;
            }
        }

        public string FolderID {
            get { return folderID; }
            set { folderID = value; }
        }

        #endregion

        #region IFolder Members


        public string Name
        {
            get { return info.name; }
        }

        public event System.EventHandler<Valvalin.Common.ImportEventArgs> FolderChangedEvent;

        public int ItemCount
        {
            get { return itemCount; }
        }

        #endregion
    }
}
