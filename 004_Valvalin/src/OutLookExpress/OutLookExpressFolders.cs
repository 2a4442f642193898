/*
 * Represents the child folders of one OESTORE.OEFolder; each GetEnumerator call builds a new
 * enumerator, gives it the manager and has it enumerate that folder.
 */
using System;
using System.Collections;
using Valvalin.Common;

namespace Valvalin.OutLookExpress
{
    public class OutLookExpressFolders : IFolders
    {
        private ArrayList folders = new ArrayList();
        private OESTORE.OEFolder folder;
        /// <summary>
        /// Static, so SetManager on any instance sets the manager that every instance uses.
        /// </summary>
        static OESTORE.OEFolderManager manager;

        public OutLookExpressFolders() {  }

        public void SetFolder(OESTORE.OEFolder fld)
        {
            folder = fld;
        }
        public void SetManager(OESTORE.OEFolderManager mgr)
        {
            manager = mgr;
            
        }
        #region IFolders Members

        public IFoldersEnumerator GetEnumerator()
        {
            OutLookExpressFoldersEnumerator enumerator = new OutLookExpressFoldersEnumerator();
            enumerator.SetManager(manager);
            enumerator.EnumFolders(folder);
            return enumerator;
        }

        public event EventHandler<ImportEventArgs> FolderCreatedEvent;
        #endregion
    }
}
