/*
 * Holds Poco contacts in one list. EnumContacts parses an ini file and appends each entry, and
 * GetEnumerator walks that same list.
 */
using System.Collections;
using System.Collections.Generic;
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoContacts : IContacts
    {
        private ArrayList contactsCollection = new ArrayList();
        PocoAddressParser parser = new PocoAddressParser();

        public PocoContacts()
        {
        }

        public void AddContact(PocoContactInfo info)
        {
            contactsCollection.Add(info);
        }

        /// <summary>
        /// Returns the live list, not a copy, so changes a caller makes show up here.
        /// </summary>
        public ArrayList GetContacts()
        {
            return contactsCollection;
        }

        /// <summary>
        /// Appends without clearing, so calling this twice with the same file lists every contact
        /// twice.
        /// </summary>
        public void EnumContacts(string iniFile)
        {
            parser.SetPath(iniFile); 
            parser.ParseInI();
            List<PocoContactInfo> contacts = parser.GetContacts();
            foreach(PocoContactInfo info in contacts)
            {
                AddContact(info);
            }
        }

        #region IContacts Members

        public IContactsEnumerator GetEnumerator()
        {
            PocoContactsEnumerator enumerator = new PocoContactsEnumerator();
            enumerator.SetCollection(contactsCollection);
            return enumerator;
        }
        #endregion
    }
}
