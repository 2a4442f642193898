/*
 * Walks a collection of PocoContactInfo items, wrapping the current one in a new PocoContact on
 * each read of Current.
 */
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoContactsEnumerator : CollectionEnumerator, IContactsEnumerator
    {
        public IContact Current
        {
            get
            {
                PocoContact contact = new PocoContact();
                contact.SetContactInfo((PocoContactInfo)CurrentItem);
                return contact;
            }
        }
    }
}
