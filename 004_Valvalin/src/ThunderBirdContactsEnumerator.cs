namespace Valvalin
{
    /// <summary>
    /// Walks the contacts of a ThunderBirdContacts; it reads the live list, so contacts added
    /// after SetCollection are seen.
    /// </summary>
    public class ThunderBirdContactsEnumerator : IContactsEnumerator
    {
        private int index = -1;
        private ThunderBirdContacts contacts;

        public void SetCollection(ThunderBirdContacts collection)
        {
            contacts = collection;
        }

        public IContact Current
        {
            get
            {
                ThunderBirdContact contact = new ThunderBirdContact();
                contact.SetContactInfo(contacts.ContactsCollection()[index]);
                return contact;
            }
        }

        public bool MoveNext()
        {
            if (index < contacts.ContactsCollection().Count - 1)
            {
                ++index;
                return true;
            }
            return false;
        }

        public void Reset()
        {
            index = -1;
        }
    }
}
