/*
 * Builds the list of Poco folders in one directory and walks it through the CollectionEnumerator
 * base.
 */
using System.Collections;
using System.IO;
using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// Each name.mbx file of a folder is a Poco folder; its subfolders are in the folder "name"
    /// beside it.
    /// </summary>
    public class PocoFoldersEnumerator : CollectionEnumerator, IFoldersEnumerator
    {
        public void EnumFolders(string path)
        {
            ArrayList folders = new ArrayList();
            // A null or missing path still leads to SetCollection, with an empty list.
            if (path != null && Directory.Exists(path))
            {
                string[] files = Directory.GetFiles(path, "*.mbx");
                // Directory.GetFiles guarantees no order, and an ordinal sort makes the folder
                // order fixed and independent of culture.
                System.Array.Sort(files, System.StringComparer.Ordinal);
                foreach (string file in files)
                {
                    PocoFolder folder = new PocoFolder();
                    folder.SetFolderName(Path.GetFileNameWithoutExtension(file));
                    // For data\Inbox.mbx, the name is Inbox and the path is data\Inbox, which is
                    // the directory that holds its subfolders.
                    folder.SetFolderPath(Path.Combine(path, Path.GetFileNameWithoutExtension(file)));
                    folders.Add(folder);
                }
            }
            SetCollection(folders);
        }

        public IFolder Current
        {
            get { return (IFolder)CurrentItem; }
        }
    }
}
