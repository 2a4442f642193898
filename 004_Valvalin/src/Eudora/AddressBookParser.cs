/*
 * Reads an address book file line by line into a list of EudoraContactInfo objects. An "alias"
 * line creates a contact from its nickname and address, and a "note" line for that nickname fills
 * more fields: each "key:value" segment is mapped to a field name through fieldTable and set by
 * reflection. Any other line aborts the parse with ImportException, leaving contacts from earlier
 * lines in the list returned by GetContactsList.
 */
using System;
using System.Collections.Generic;
using Chilkat;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using Valvalin.Common;

namespace Valvalin.Eudora
{
    public class AddressBookParser
    {
        /// <summary>
        /// Maps note keys to public field names of EudoraContactInfo; an empty name marks a key
        /// that is known but not imported.
        /// </summary>
        private Hashtable fieldTable = new Hashtable();
        private List<EudoraContactInfo> contacts = new List<EudoraContactInfo>();
        /// <summary>
        /// Set to the contact last created by an alias line or last found by nickname.
        /// </summary>
        EudoraContactInfo contact = null;

        public AddressBookParser()
        {
            BuildFieldMappingTable();
        }

        #region Contact list

        private void AddContact(EudoraContactInfo cont)
        {
            contacts.Add(cont);
        }

        public List<EudoraContactInfo> GetContactsList()
        {
            return contacts;
        }

        #endregion


        /// <summary>
        /// Lines are handled in file order, so a note is applied only if its alias line came
        /// earlier; an IOException from opening or reading reaches the caller.
        /// </summary>
        public void ParseAddressBook(string addressBook)
        {
            try
            {
                string line;
                using (StreamReader reader = new StreamReader(addressBook))
                {
                    while ((line = reader.ReadLine()) != null)
                    {
                        ParseAddressLine(line);
                    }
                }
            }
            catch (IOException ioex)
            {
                throw ioex;
            }
        }

        private void ParseAddressLine(string line)
        {
            // Prefixes are case-sensitive, and a blank line matches neither, so it throws
            // ImportException.
            if (line.StartsWith("alias"))
                ParseAliasLine(line);
            else if (line.StartsWith("note"))
                ParseNotesLine(line);
            else
                throw new ImportException("Invalid Address book format encountered.");
        }

        /// <summary>
        /// Splitting on single spaces turns "alias bob addr1" into nickname "bob" and address
        /// "addr1"; words after the address are ignored, and fewer than three parts throws
        /// IndexOutOfRangeException.
        /// </summary>
        private void ParseAliasLine(string line)
        {

            string[] parts = line.Split(' ');
            contact = new EudoraContactInfo();
            contact.Nickname = parts[1];
            contact.Email1Address = parts[2];
            SetCurrentContact(contact);
            AddContact(contact);
        }

        private void ParseNotesLine(string line)
        {
            // Runs of characters other than angle brackets split "note bob <first:Bob><last:Lee>"
            // into "note bob ", "first:Bob" and "last:Lee"; the alias is the second
            // space-separated word of the first run.
            Regex p = new Regex("[^<>]+");
            MatchCollection mc = p.Matches(line);
            string alias = mc[0].Value.Split(' ')[1];
            // Notes for a nickname with no earlier alias line are dropped without error.
            EudoraContactInfo con = GetCurrentContact(alias);
            if (con != null)
            {
                foreach (Match m in mc)
                {
                    if (m.Value.Contains(":"))
                    {
                        string[] mdata = m.Value.Split(':');
                        string mappedField = GetMappedField(mdata[0]);
                        // Keys missing from fieldTable also come back empty, so unknown keys and
                        // known but unimported keys are both skipped.
                        if (mappedField != string.Empty)
                        {
                            FieldInfo fld = con.GetType().GetField(mappedField);
                            // A value containing colons, as in "time:10:30", splits into three
                            // parts, so the text after the first colon, "10:30", is stored whole.
                            if (mdata.Length < 3)
                                fld.SetValue(con, mdata[1]);
                            else
                                fld.SetValue(con, m.Value.Substring(m.Value.IndexOf(':') + 1));
                        }
                    }
                }
            }
        }

        private void SetCurrentContact(EudoraContactInfo c)
        {
            contact = c;
        }

        /// <summary>
        /// The first contact with an exactly matching nickname wins and becomes the current
        /// contact.
        /// </summary>
        private EudoraContactInfo GetCurrentContact(string name)
        {
            foreach (EudoraContactInfo con in contacts)
            {
                if (con.Nickname == name)
                {
                    SetCurrentContact(con);
                    return con;
                }
            }
            return null;
        }

        private String GetMappedField(string keyField)
        {
            if (fieldTable.ContainsKey(keyField))
                return (string)fieldTable[keyField];
            return string.Empty;
        }

        /// <summary>
        /// Keys must be unique or Add throws, and they are matched case-sensitively against the
        /// text before the first colon of a note segment.
        /// </summary>
        private void BuildFieldMappingTable()
        {

            fieldTable.Add("otherweb", "");
            fieldTable.Add("otherphone", "OtherPhone");
            fieldTable.Add("otheremail", "Email2Address");
            fieldTable.Add("web2", "");
            fieldTable.Add("mobile2", "");
            fieldTable.Add("fax2", "BusinessFax");
            fieldTable.Add("phone2", "BusinessPhone");
            fieldTable.Add("primary", "");
            fieldTable.Add("web", "WebPage");
            fieldTable.Add("mobile", "MobilePhone");
            fieldTable.Add("fax", "HomeFax");
            fieldTable.Add("address2", "BusinessStreet");
            fieldTable.Add("zip2", "BusinessPostalCode");
            fieldTable.Add("country2", "BusinessCountry");
            fieldTable.Add("state2", "BusinessState");
            fieldTable.Add("city2", "BusinessCity");
            fieldTable.Add("company", "Company");
            fieldTable.Add("title", "Title");
            fieldTable.Add("phone", "HomePhone");
            fieldTable.Add("zip", "HomePostalCode");
            fieldTable.Add("country", "HomeCountry");
            fieldTable.Add("city", "HomeCity");
            fieldTable.Add("address", "HomeStreet");
            fieldTable.Add("last", "LastName");
            fieldTable.Add("first", "FirstName");
            fieldTable.Add("name", "");
            fieldTable.Add("notes", "Notes");
        }
    }
}
