/*
 * Finds Thunderbird mailbox files under a directory and enumerates them as folders. EnumFolders
 * records every extensionless file in the start directory and in each subdirectory, then recurses
 * into grandchild directories. Three parallel lists keep each file's name, its directory path and
 * its directory name. Current turns the entry at the cursor into a ThunderBirdFolder with a mapped
 * display name and a full file path.
 */
using System;
using System.Collections;
using System.IO;
using Valvalin.Common;

namespace Valvalin
{
    public class ThunderBirdFoldersEnumerator : IFoldersEnumerator
    {
        private int index = -1;
        private ArrayList folderNames = new ArrayList();
        /// <summary>
        /// rootFolderPath and rootFolderName grow together with folderNames, one entry per file, so
        /// a single index addresses all three.
        /// </summary>
        private ArrayList rootFolderPath = new ArrayList();
        private ArrayList rootFolderName = new ArrayList();
        MboxMapping mapper = new MboxMapping();
       

        public ThunderBirdFoldersEnumerator()
        {
        }

        public void EnumFolders(string path)
        {
            EnumCurrentFolder(path);
            DirectoryInfo di = new DirectoryInfo(path);
            if (di.Exists)
            {
                DirectoryInfo[] dims = di.GetDirectories();
                foreach (DirectoryInfo dim in dims)
                {
                    FileInfo[] fims = dim.GetFiles();
                    foreach (FileInfo fim in fims)
                    {
                        // Only files without an extension count as mailboxes; any file with a dot
                        // suffix is skipped.
                        if (fim.Extension == "")
                        {
                            folderNames.Add(fim.Name);
                            rootFolderPath.Add(fim.DirectoryName);
                            rootFolderName.Add(dim.Name);
                        }
                    }

                    DirectoryInfo []subDirs = dim.GetDirectories();
                    foreach (DirectoryInfo subDir in subDirs)
                    {
                        // The recursive call starts at the grandchild directory. Its own files are
                        // picked up there by EnumCurrentFolder, and its children by this loop.
                        EnumFolders(path + "//" + subDir.Parent.Name + "//" + subDir.Name);
                    }
                }
            }

        }

        public void EnumCurrentFolder(string path)
        {
            DirectoryInfo di = new DirectoryInfo(path);
            if (di.Exists)
            {
                FileInfo[] fims = di.GetFiles();
                foreach (FileInfo fim in fims)
                {
                    if (fim.Extension == "")
                    {
                        folderNames.Add(fim.Name);
                        rootFolderPath.Add(fim.DirectoryName);
                        rootFolderName.Add(di.Name);

                    }
                }
            }
        }
        #region IFoldersEnumerator Members

        public IFolder Current
        {
            get {
                ThunderBirdFolder folder = new ThunderBirdFolder();
                // Folders whose path contains Local Folders keep the mapped file name alone.
                // Others get their directory name and a dash in front: directory Work with file
                // Inbox gives Work- followed by the mapped Inbox name.
                if (rootFolderPath[index].ToString().Contains("Local Folders"))
                    folder.SetFolderName(mapper.GetMappedMailBoxName(folderNames[index].ToString()));
                else
                {
                    string fname = mapper.GetMappedMailBoxName(folderNames[index].ToString());
                    folder.SetFolderName(rootFolderName[index] + "-" + fname);
                }
                folder.SetMimeFilePath(rootFolderPath[index] + "\\" + folderNames[index].ToString());    

                return folder;
            }
        }

        public bool MoveNext()
        {
            if (index < rootFolderPath.Count - 1)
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
