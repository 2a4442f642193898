/*
 * Collects contact records for the IContacts interface. EnumContacts reads the
 * Nickname\Contacts.txt file under a given folder through AddressBookParser and appends every
 * parsed contact, and AddContact adds one directly. Nothing is cleared between calls, and each
 * GetEnumerator call builds a new enumerator over this collection.
 */
using System.Collections;
using System.Collections.Generic;

namespace Valvalin.Eudora
{
    using Common;

    public class EudoraContacts : IContacts
    {
        private IContacts contacts;
        private ArrayList contactsCollection = new ArrayList();
        private AddressBookParser parser = new AddressBookParser();

        public EudoraContacts() { }

        public void AddContact(EudoraContactInfo info)
        {
            contactsCollection.Add(info);
        }

        public void SetContatcs(IContacts cnts)
        {
            contacts = cnts;
        }

        public void EnumContacts(string contactLocation)
        {

            // The caller passes only the folder; this fixed relative file path is appended to it.
            contactLocation += "\\Nickname\\Contacts.txt";
            parser.ParseAddressBook(contactLocation);
            List<EudoraContactInfo> list = parser.GetContactsList();

            foreach (EudoraContactInfo info in list)
            {
                contactsCollection.Add(info);
            }
        }

        #region IContacts Members

        public IContactsEnumerator GetEnumerator()
        {
            EudoraContactsEnumerator enumerator = new EudoraContactsEnumerator();
            enumerator.SetCollection(contactsCollection);
            return enumerator;
        }
        #endregion
    }
}
