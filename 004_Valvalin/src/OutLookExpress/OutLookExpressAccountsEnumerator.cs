/*
 * Walks a collection of OutLookExpressAccountInfo items and wraps the current one in a new
 * OutLookExpressAccount each time Current is read.
 */
using Valvalin.Common;

namespace Valvalin.OutLookExpress
{
    public class OutLookExpressAccountsEnumerator : CollectionEnumerator, IAccountsEnumerator
    {
        public IAccount Current
        {
            get
            {
                OutLookExpressAccount account = new OutLookExpressAccount();
                account.SetAccountInfo((OutLookExpressAccountInfo)CurrentItem);
                return account;
            }
        }
    }
}
