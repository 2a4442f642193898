/*
 * Collects Outlook Express folders by acting as the listener of an OutLookExpressMigrator.
 * EnumFolders asks the migrator for either the store's folders or a folder's children, and
 * OnFolder wraps and appends each reported folder. The filled list is then given to an inner
 * CollectionWalk, which supplies Current, MoveNext and Reset.
 */
using System.Collections;
using Valvalin.Common;

namespace Valvalin.OutLookExpress
{
    /// <summary>
    /// Collects the store's top-level folders, or a folder's children, as OutLookExpressFolders.
    /// </summary>
    public class OutLookExpressFoldersEnumerator : OutLookExpressFolderListener, IFoldersEnumerator
    {
        private OESTORE.OEFolderManager manager;
        /// <summary>
        /// This list is never cleared, so a second EnumFolders call appends to what earlier calls
        /// added.
        /// </summary>
        private ArrayList folders = new ArrayList();
        private OutLookExpressMigrator migrator = new OutLookExpressMigrator();
        private CollectionWalk walk = new CollectionWalk();

        public void SetManager(OESTORE.OEFolderManager mgr)
        {
            manager = mgr;
        }

        /// <summary>
        /// A null folder stands for the store itself.
        /// </summary>
        public void EnumFolders(OESTORE.OEFolder folder)
        {
            if (folder == null)
                migrator.EnumerateStores(this);
            else
                migrator.OpenFolderStores(folder, this);
            // The collection is set only after the migrator returns, so the walk starts over every
            // folder it reported.
            walk.SetCollection(folders);
        }

        public override void OnFolder(OESTORE.OEFolder folder)
        {
            OutLookExpressFolder oeFolder = new OutLookExpressFolder();
            oeFolder.SetFolder(folder);
            oeFolder.SetFolderName(folder.Name());
            folders.Add(oeFolder);
        }

        public IFolder Current
        {
            get { return walk.Current; }
        }

        public bool MoveNext()
        {
            return walk.MoveNext();
        }

        public void Reset()
        {
            walk.Reset();
        }

        private class CollectionWalk : CollectionEnumerator
        {
            public IFolder Current
            {
                // Items are OutLookExpressFolder objects added by OnFolder and cast back to
                // IFolder here.
                get { return (IFolder)CurrentItem; }
            }
        }
    }
}
