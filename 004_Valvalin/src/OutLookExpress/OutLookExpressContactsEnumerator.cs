/*
 * Gathers Outlook Express contacts through callbacks and then walks them by index. EnumContacts
 * has the migrator open the contact store with this object as listener, and each OnContact call
 * appends the item. MoveNext and Current then step through the list, casting each entry to
 * OutLookExpressContactInfo and wrapping it in a new OutLookExpressContact.
 */
using System.Collections;
using Valvalin.Common;
namespace Valvalin.OutLookExpress
{
    public class OutLookExpressContactsEnumerator : ContactEvent, IContactsEnumerator
    {


        #region IContactsEnumerator Members
        int index = -1;
        ArrayList contactsCollection = new ArrayList();
        OutLookExpressMigrator migrator = new OutLookExpressMigrator();
        /// <summary>
        /// Replaces the list with the given one, so later OnContact items go into the caller's
        /// list.
        /// </summary>
        public void SetCollection(ArrayList contCollection)
        {
            this.contactsCollection = contCollection;
        }

        public OutLookExpressContactsEnumerator()
        {
        }

        public IContact Current
        {
            get 
            {
                OutLookExpressContact oltContact =
                    new OutLookExpressContact();

                oltContact.SetContactInfo(
                    (OutLookExpressContactInfo)contactsCollection[index]);


                return oltContact;
            }
        }

        public bool MoveNext()
        {
            if (index < contactsCollection.Count-1)
            {
                ++index;
                return true;
            }else
                return false;
        }

        public void Reset()
        {
            index = -1;
        }

        #endregion

        public void EnumContacts()
        {
            migrator.OpenContactStore(this);
        }

        public override void OnContact(object item)
        {
            contactsCollection.Add(item);
        }
    }
}
