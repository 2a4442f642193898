/*
 * Holds a Thunderbird folder path, and each GetEnumerator call creates a
 * ThunderBirdFoldersEnumerator and runs EnumFolders on that path before returning it.
 */
using System;
using ManagedOffice;
using Valvalin.Common;


namespace Valvalin
{
    class ThunderBirdFolders : IFolders
    {
        #region IFolders Members
        private string path;

        public void SetFolderPath( string folderPath)
        {
            this.path = folderPath;
        }

        public IFoldersEnumerator GetEnumerator()
        {
           
             ThunderBirdFoldersEnumerator enumerator =
                new ThunderBirdFoldersEnumerator();

             enumerator.EnumFolders(path);
            return enumerator;
        }
        
        public event System.EventHandler<ImportEventArgs> FolderCreatedEvent;


        #endregion
    }
}
