/*
 * Enumerators over the Eudora collections' lists; each takes its walk from CollectionEnumerator
 * and only turns the current entry into the interface the caller expects.
 */
using Valvalin.Common;

namespace Valvalin.Eudora
{
    public class EudoraMessagesEnumerator : CollectionEnumerator, IMessagesEnumerator
    {
        public IMessage Current
        {
            get { return (IMessage)CurrentItem; }
        }
    }

    public class EudoraContactsEnumerator : CollectionEnumerator, IContactsEnumerator
    {
        public IContact Current
        {
            get
            {
                // A new EudoraContact is made on every read of Current, so two reads give two
                // distinct objects over the same info.
                EudoraContact contact = new EudoraContact();
                contact.SetContactInfo((EudoraContactInfo)CurrentItem);
                return contact;
            }
        }
    }

    public class EudoraAccountsEnumerator : CollectionEnumerator, IAccountsEnumerator
    {
        public IAccount Current
        {
            get
            {
                EudoraAccount account = new EudoraAccount();
                account.SetAccountInfo((EudoraAccountInfo)CurrentItem);
                return account;
            }
        }
    }
}
