/*
 * Keeps a named string table filled item by item or from "(key=value)" regex matches; lookups use
 * exact, case-sensitive keys, and the first value added for a key wins while later adds for it are
 * silently ignored.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Text.RegularExpressions;

namespace Valvalin
{
    public class Dictionary
    {
        #region Dictionary Members

        private string dictName;
        private Hashtable dataDictionary = new Hashtable();

        public Dictionary(string name)
        {
            dictName = name;
        }

        public string DictionaryName
        {
            get { return dictName; }
        }

        public void AddDictionaryItem(string col, string dataValue)
        {
            if (!dataDictionary.ContainsKey(col))
                dataDictionary.Add(col, dataValue);
        }

        public Hashtable DataDictionary
        {
            get { return dataDictionary; }
        }

        /// <summary>
        /// A match containing "a=c" is skipped. For "(city=Oslo)", splitting on '=' gives "(city"
        /// and "Oslo)"; the parentheses become spaces and are trimmed, storing key "city" with
        /// value "Oslo". Text after a second '=' is dropped, and a match with no '=' throws
        /// IndexOutOfRangeException.
        /// </summary>
        public void AddDictionaryCells(MatchCollection colCells)
        {
            foreach (Match m in colCells)
            {
                if (m.Value.Contains("a=c"))
                {
                }
                else
                {
                    string[] parts = m.Value.Split('=');
                    string col = parts[0];
                    string data = parts[1];
                    AddDictionaryItem(col.Replace('(', ' ').Trim(), data.Replace(')', ' ').Trim());
                }
            }
        }

        public bool FindDictionaryItem(string keyValue)
        {
            if (dataDictionary.ContainsKey(keyValue))
                return true;
            return false;
        }

        /// <summary>
        /// Returns an empty string, not null, for a missing key, so a missing key looks the same as
        /// a stored empty value.
        /// </summary>
        public string GetDictionaryItem(string keyValue)
        {
            string s;
            if (FindDictionaryItem(keyValue))
                s = dataDictionary[keyValue].ToString();
            else
                return "";
            return s;
        }

        #endregion
    }
}
