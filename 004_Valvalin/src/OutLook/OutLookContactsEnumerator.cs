/*
 * Collects Outlook contacts into a list, then walks it as an IContactsEnumerator. EnumContacts
 * hands this object to the migrator as the callback target. Each OnContact call appends one
 * contact info, and Current wraps the entry at the cursor in a new OutLookContact.
 */
using System.Collections;
using ManagedOffice;

namespace Valvalin.OutLook
{
    public class OutLookContactsEnumerator : OutLookContactEvent, IContactsEnumerator
    {
        private int index = -1;
        private OutLookMigrator mirgrator = new OutLookMigrator();
        private ArrayList contacts = new ArrayList();

        public OutLookContactsEnumerator()
        {
        }
        #region IContactsEnumerator Members

        public IContact Current
        {
            get {
                OutLookContact contact = new OutLookContact();
                contact.SetContactInfo((OutLookContactInfo)contacts[index]);
                return contact;
            }
        }

        /// <summary>
        /// The cursor starts at -1, so the first call moves it to entry 0. With an empty list it
        /// returns false at once.
        /// </summary>
        public bool MoveNext()
        {
            if (index < contacts.Count - 1)
            {
                index++;
                return true;
            }
            return false;
        }

        public void Reset()
        {
            index = -1;
        }

        #endregion

        public void EnumContacts(ManagedOffice.Application app)
        {
            mirgrator.OpenContactsStore(app, this);
        }

        public override void OnContact(OutLookContactInfo contact)
        {
            contacts.Add(contact);
        }
    }
}
