/*
 * Walks a collection of PocoAccountInfo items, wrapping the current one in a new PocoAccount on
 * each read of Current.
 */
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoAccountsEnumerator : CollectionEnumerator, IAccountsEnumerator
    {
        public IAccount Current
        {
            get
            {
                PocoAccount account = new PocoAccount();
                account.SetAccountInfo((PocoAccountInfo)CurrentItem);
                return account;
            }
        }
    }
}
