/*
 * Loads account entries from accounts.ini in a given directory through PocoAccountsParser. It
 * offers them as an ArrayList or through a PocoAccountsEnumerator, and callers can append entries
 * with AddAccount.
 */
using System.IO;
using System.Collections;
using System.Collections.Generic;

using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoAccounts : IAccounts
    {
        private ArrayList accountsCollection = new ArrayList();
        private List<PocoAccountInfo> accounts = new List<PocoAccountInfo>();
        private PocoAccountsParser parser = new PocoAccountsParser();

        public PocoAccounts()
        {
        }

        public ArrayList GetAccounts()
        {
            return accountsCollection;
        }

        public void EnumAccounts(string iniFile)
        {
            // The argument is a directory; for example, C:\data becomes C:\data\accounts.ini.
            iniFile = Path.Combine(iniFile, "accounts.ini");
            parser.ParseInI(iniFile);
            // Replaces the collection with the parser's result, so entries added earlier through
            // AddAccount are no longer held here.
            accountsCollection = parser.GetAccounts();
        }

        public void AddAccount(PocoAccountInfo info)
        {
            accountsCollection.Add(info);
        }

        public IAccountsEnumerator GetEnumerator()
        {
            PocoAccountsEnumerator enumerator = new PocoAccountsEnumerator();
            // The enumerator gets the collection itself, not a copy.
            enumerator.SetCollection(accountsCollection);
            return enumerator;
        }
    }
}
