/*
 * Subclasses receive reported folders, with session and name, through OnFolder.
 */
using ManagedOffice;

namespace Valvalin.Common
{
    public abstract class FolderEventListener
    {
        public abstract void OnFolder(Application app, MAPIFolder folder, string name);

    }
}
