/*
 * Builds distribution lists from an address book file. ParseDistributionLists reads the whole
 * file, reformats it through MABFormat and parses it with IndexdParser into a Database of tables,
 * rows and cells. BuildLists then turns each row whose scope contains ":list" into a
 * ThunderBirdDistList. Member cells are resolved to email addresses through the client's contacts,
 * so those contacts must already be loaded. Lists accumulate in lists across calls, and
 * GetEnumerator hands this object to a new enumerator.
 */
using System;
using System.IO;
using System.Collections.Generic;

namespace Valvalin
{
	public class ThunderBirdDistLists : IDistLists
    {
        Database db;
        string addressBookContent;
        IClient ThunderBird;
        List<IDistList> lists = new List<IDistList>();
        IndexdParser parser = new IndexdParser();
        public ThunderBirdDistLists() { }

        #region IDistLists Members

        public List<IDistList> ListCollection()
        {
            return lists;
        }

        public void ParseDistributionLists(IClient client, string addressBookPath)
        {
            ThunderBird = client;
            string bookContent = GetAddressBookContent(addressBookPath);
            MABFormat parse = new MABFormat(bookContent );

            parser.ParseMorkFormatContents(parse.AddressBookFormattedContents);
            db = parser.ThunderBirdDB;
            BuildLists(db);
        }

        /// <summary>
        /// Read errors, such as a missing file, reach the caller as IOException.
        /// </summary>
        private string GetAddressBookContent(string AddressBookPath)
        {
            try
            {
                using (StreamReader isr = new System.IO.StreamReader(AddressBookPath))
                {
                    addressBookContent = isr.ReadToEnd();
                }
            }
            catch (IOException io) { throw io; }
            return addressBookContent;
        }

        public void BuildLists(Database db)
        {
            List<Table> tables = db.Tables;
            foreach (Table tbl in tables)
            {
                List<Row> rows = tbl.GetRows;
                foreach (Row row in rows)
                {
                    // Only rows whose scope contains ":list" describe lists; every other row is
                    // skipped.
                    if (row.Scope.Contains(":list"))
                    {
                        IDistList dList = new ThunderBirdDistList();
                        List<Cell> cells = row.GetCells;
                        foreach (Cell cell in cells)
                        {
                            if (cell.Column == "ListName")
                                dList.SetListName(cell.Atom.Trim());
                            else if (cell.Column == "ListNickName")
                                dList.SetListNickName(cell.Atom.Trim());
                            else if (cell.Column == "LowercaseListName")
                                dList.SetListLowerCaseName(cell.Atom.Trim());
                            else if (cell.Column == "RecordKey")
                            {
                                // Record keys and address counts are not members, so they are
                                // passed over.
                                continue;
                            }
                            else if (cell.Column == "ListTotalAddresses")
                            {
                                continue;
                            }
                            else
                            {
                                // Any other cell's atom is taken as a contact key. The cast
                                // requires the client's Contacts to be a ThunderBirdContacts, keys
                                // with no known contact are left out, and only each contact's
                                // first email address is added.
                                ThunderBirdContacts contacts = (ThunderBirdContacts)ThunderBird.Contacts;
                                if (contacts.FindContact(cell.Atom.Trim()))
                                {
                                    ThunderBirdContactInfo info = contacts.GetContact(cell.Atom.Trim());
                                    if (info != null)
                                    {
                                        dList.AddListItem(info.Email1Address);
                                    }
                                }
                            }
                        }
                        // A list is added even when none of its cells matched a contact.
                        lists.Add(dList);
                    }
                }
            }
        }

        #region IDistLists Members

        public IDistListsEnumerator GetEnumerator()
        {
            ThunderBirdDistListsEnumerator enumerator = new ThunderBirdDistListsEnumerator();
            enumerator.SetCollection(this);
            return enumerator;
        }

        #endregion
        #endregion
    }
}
