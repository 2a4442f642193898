/*
 * Holds the tables and dictionaries loaded for one database and looks them up by name or ID,
 * ignoring case. Lookups pass instance methods as predicates to List.Exists and List.Find, so the
 * search key is first stored in a field (searchID or dictionaryName) and the predicate reads it
 * back; the setter must run before each scan. The last table ID searched stays stored, which lets
 * GetCurrentTable() without an argument repeat that lookup.
 */
using System.Collections.Generic;

namespace Valvalin
{
    public class Database
    {
        #region Fields
        /// <summary>
        /// Last table ID passed to SetSearchID, already trimmed; null until the first table search.
        /// </summary>
        private string searchID;
        /// <summary>
        /// Name compared by FindDictionary; overwritten by each GetDictionary or DictionaryExists
        /// call.
        /// </summary>
        private string dictionaryName;
        private List<Dictionary> dictionaries = new List<Dictionary>();
        private List<Table> tables = new List<Table>();
        #endregion
        #region Constructor
        public Database()
        {
        }
        #endregion
        #region Methods
        public void AddDictionary(Dictionary dict) { dictionaries.Add(dict); }

        public void AddTable(Table table) { tables.Add(table); }
        #endregion
        #region Property Getters
        public List<Table> Tables { get { return tables; } }
        public List<Dictionary> Dictionaries { get { return dictionaries; } }
        #endregion
        #region Methods
        /// <summary>
        /// Scans twice, Exists then Find; with duplicate names the first match in insertion order
        /// is returned, and null when none matches.
        /// </summary>
        public Dictionary GetDictionary(string name)
        {
            SetSearchDictName(name);
            if (DictionaryExists(name)) {
                return dictionaries.Find(FindDictionary);
            }
            return null;
        }
        private void SetSearchDictName(string s) { dictionaryName = s; }

        public bool DictionaryExists(string s)
        {
            SetSearchDictName(s);
            if (dictionaries.Exists(FindDictionary)) {
                return true;
            }
            return false;
        }
        public bool FindDictionary(Dictionary obj)
        {
            // Both sides are upper-cased, so "Sales" and "SALES" match.
            if (obj.DictionaryName.ToUpper() == GetDictSearchName().ToUpper()) {
                return true;
            }
            return false;
        }

        private string GetDictSearchName() { return dictionaryName; }
        public bool FindCurrentTable(string id)
        {
            SetSearchID(id);
            if (tables.Exists(FindTable)) {
                return true;
            }
            return false;
        }
        public Table GetCurrentTable()
        {
            string id = GetSearchTableID();
            // With no search made yet, this returns null rather than matching a table whose ID is
            // empty.
            if (id == string.Empty) return null;
            else return GetCurrentTable(id);
        }
        public Table GetCurrentTable(string id)
        {
            if (FindCurrentTable(id)) {
                return tables.Find(FindTable);
            }
            return null;
        }
        public bool FindTable(Table obj)
        {
            string tableID = GetSearchTableID().ToString();
            if (obj.ID.ToUpper() == tableID.ToUpper()) {
                return true;
            }
            return false;
        }
        #endregion
        #region Getter
        public void SetSearchID(string id) { searchID = id.Trim(); }

        private string GetSearchTableID() { return searchID == null ? string.Empty : searchID.Trim(); }
        #endregion
    }
}
