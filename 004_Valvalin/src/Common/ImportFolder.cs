/*
 * Holds a fixed set of folder names to skip during import; the constructor fills the table, and
 * IsFolderIgnored answers by exact, case-sensitive key lookup.
 */
using System.Collections;

namespace Valvalin.Common
{
    public class ImportFolder
    {
        private Hashtable ht = new Hashtable();
        public ImportFolder()
        {
            LoadIgnoredFolders(ht);
        }

        public bool IsFolderIgnored(string folderName)
        {
            if (ht.ContainsKey(folderName))
                return true;
            return false;
        }

        /// <summary>
        /// Adding the same name twice would make Hashtable.Add throw ArgumentException, so each
        /// entry must stay unique; the "Ignore" value is never read.
        /// </summary>
        private void LoadIgnoredFolders(Hashtable hTable)
        {
            hTable.Add("Local Folders", "Ignore");
            hTable.Add("Contacts", "Ignore");
            hTable.Add("RSS Feeds", "Ignore");
            hTable.Add("Tasks", "Ignore");
            hTable.Add("Calendar", "Ignore");
            hTable.Add("Journal", "Ignore");
            hTable.Add("Notes", "Ignore");
        }
    }
}
