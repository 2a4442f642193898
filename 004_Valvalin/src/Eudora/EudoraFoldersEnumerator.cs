/*
 * Walks a Eudora folder collection as one sequence, first the folders in list order and then the
 * mailbox entries, and hands each out from Current as a fresh folder or mailbox wrapper.
 * SetCollection has to run before MoveNext or Current, since both read the stored collection and
 * its data location. MoveNext keeps its position in foldersIndex, efolder and info. The folderEnd
 * flag switches it from folders to mailboxes, and infoProcessed marks whether the preloaded first
 * mailbox has been handed out yet. Current picks the wrapper kind from efolder, which is null once
 * the walk is in mailbox mode.
 */
using System;
using System.Collections.Generic;
using ManagedOffice;
using Valvalin.Common;
namespace Valvalin.Eudora
{
    public class EudoraFoldersEnumerator : IFoldersEnumerator
    {
        #region IFoldersEnumerator Members
        private string dataLocation;
        EFolder efolder = null;
        Data info;
        EudoraFolders eFolders = null;
        public void SetCollection(EudoraFolders flds)
        {
            this.eFolders = flds;
            dataLocation = flds.GetDataLocation();
        }
        
        
        /// <summary>
        /// Position in FolderItems; -1 until the first MoveNext.
        /// </summary>
        int foldersIndex = -1;
        /// <summary>
        /// True once the last folder is reached; later MoveNext calls then step through
        /// MailBoxItems.
        /// </summary>
        bool folderEnd = false;
        /// <summary>
        /// False while a preloaded first mailbox still has to be returned by the next MoveNext.
        /// </summary>
        bool infoProcessed = false;
        List<EFolder> mfolders = new List<EFolder>();
        List<Data> mboxes = new List<Data>();
        public IFolder Current
        {
            get 
            {
              if (beforeFirst)
                    throw new ArgumentException("Reading Eudora Folders error occurred.");
               
                // efolder is null in mailbox mode, so this branch wraps the current mailbox entry
                // instead of a folder.
                if ( ( eFolders.FolderItems.IndexOf(efolder) > eFolders.FolderItems.Count - 1) || efolder == null)
                {
                    EudoraMbox mbox = new EudoraMbox();
                    mbox.SetInfo(info);
                    mbox.SetEmbedLocation(dataLocation);
                    return mbox;
                }
                EudoraFolder folder = new EudoraFolder();
                // Progress notices from the folder are written to the console by
                // folder_OnNewMessage.
                folder.OnNewMessage += new FolderEvents_Handler.FolderEvents_OnNewMessageHandler(folder_OnNewMessage);
            
                folder.SetEmbedLocation(dataLocation);
                folder.SetFolder(efolder);

                // A folder with no items is given default(Data).
                if (efolder.GetItems.Count > 0)
                    folder.SetItem(efolder.GetItems[0]);
                else
                    folder.SetItem(default(Data));

                return folder;
            }
        }

        private void folder_OnNewMessage(string msg)
        {
            Console.WriteLine(msg);
        }

        /// <summary>
        /// With two folders and two mailboxes, successive calls return true for folder 0, folder 1
        /// (which sets folderEnd and preloads mailbox 0), mailbox 0 (setting infoProcessed),
        /// mailbox 1, and then false because mailbox 1 is the last index.
        /// </summary>
        public bool MoveNext()
        {
            // On the first call, index 0 is selected; the later folder branch walks the others.
            if (beforeFirst)
            {
                beforeFirst = false;
                if (eFolders.FolderItems.Count > 0)
                {
                    foldersIndex = 0;
                    efolder = eFolders.FolderItems[0];

                    // A single folder is already the last one, so mailbox mode starts at once and
                    // the first mailbox, if any, is preloaded for the next call.
                    if (eFolders.FolderItems.IndexOf(efolder) ==
                        eFolders.FolderItems.Count - 1)
                    {
                        folderEnd = true;
                        if (eFolders.MailBoxItems.Count > 0)
                        {
                            info = eFolders.MailBoxItems[0];
                        }
                        else info.file = null;
                    }

                }
                else
                {
                    // With no folders the walk starts at the first mailbox, if there is one.
                    folderEnd = true;
                    if (eFolders.MailBoxItems.Count == 0)
                        return false;
                    info = eFolders.MailBoxItems[0];
                    // This call itself returns the mailbox, so it is marked as handed out.
                    infoProcessed = true;
                }
            }
            else
            {
                if (folderEnd)
                {
                    // Clearing efolder makes Current return mailbox wrappers from here on.
                    efolder = null;
                    if (info.name != null)
                    {
                        // Returns the mailbox preloaded when the last folder was reached, without
                        // advancing.
                        if (!infoProcessed)
                        {
                            infoProcessed = true;
                            return true;
                        }

                        // Stops when the current mailbox is the last in the list.
                        if ((eFolders.MailBoxItems.IndexOf(info) + 1) > eFolders.MailBoxItems.Count - 1)
                            return false;

                        info = eFolders.MailBoxItems[eFolders.MailBoxItems.IndexOf(info) + 1];
                        infoProcessed = true;
                        return true;

                    }
                    // A null mailbox name ends the walk.
                    return false;
                }
                if (foldersIndex < eFolders.FolderItems.Count - 1)
                {
                    ++foldersIndex;
                    efolder = eFolders.FolderItems[foldersIndex];

                    // Reaching the last folder preloads the first mailbox and switches to mailbox
                    // mode.
                    if (foldersIndex == eFolders.FolderItems.Count - 1)
                    {
                        folderEnd = true;
                        if (eFolders.MailBoxItems.Count > 0)
                        {
                            info = eFolders.MailBoxItems[0];
                        }
                    }

                    return true;
                }
                else
                {
                    return false;
                }

            }


            // Reached only from the first-call branch, after a folder or mailbox was selected.
            return true;
        }

        public void Reset()
        {
            // Sets beforeFirst to true, so after a Reset the first-call setup in MoveNext runs
            // again.
            beforeFirst = true;
            foldersIndex = -1;
            folderEnd = false;
            infoProcessed = false;
           
        }

        public string GetEmbeddedLocation()
        {
            return dataLocation;
        }
        #endregion

        /// <summary>
        /// Starts true so Current throws until the first MoveNext.
        /// </summary>
        bool beforeFirst = true;
    }
}
