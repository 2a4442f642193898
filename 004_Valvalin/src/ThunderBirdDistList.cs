/*
 * Mutable Thunderbird distribution list: the setters fill the name, nickname, lower-case name and
 * member entries, and IDistList consumers read them back through the properties.
 */
using Valvalin.Common;
using ManagedOffice;
using System.Collections.Specialized;

namespace Valvalin
{
    public class ThunderBirdDistList : IDistList
    {
        private string listName;
        private string listNickName;
        private string listLowerCaseName;
        private StringCollection listItems = new StringCollection();

        public ThunderBirdDistList()
        {
            
        }

        public string ListName
        {
            get { return listName; }
        }

        public string LowerCaseListName
        {
            get { return listLowerCaseName; }
        }

        public string ListNickName
        {
            get { return listNickName; }
        }

        /// <summary>
        /// Returns the live collection, so callers can also add or remove members directly.
        /// </summary>
        public StringCollection ListItems
        {
            get { return listItems; }
        }

        public void SetListName(string name)
        {
            listName = name;
        }

        public void SetListNickName(string name)
        {
            listNickName = name;
        }

        public void SetListLowerCaseName(string name)
        {
            // The lower-case name is stored as given; nothing here derives it from ListName, so
            // the caller must supply the lowered form.
            listLowerCaseName = name;
        }

        /// <summary>
        /// Members keep insertion order, and duplicates are kept because StringCollection does no
        /// checking.
        /// </summary>
        public void AddListItem(string item)
        {
            listItems.Add(item);
        }
    }
}
