/*
 * Reads Outlook's mail accounts from the current user's registry into OutLookAccountInfo records.
 * EnumAccounts walks the account subkeys, copies the known values into a record and hands each to
 * OnAccount, which stores it and raises AccountAdded. GetEnumerator then hands the stored list to
 * an OutLookAccountsEnumerator, so EnumAccounts must run first for the enumerator to see anything.
 * Calling EnumAccounts twice adds each account again.
 */
using System;
using System.Collections;
using Microsoft.Win32;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    /// <summary>
    /// Outlook's mail accounts, one for each subkey of the Internet Account Manager's Accounts
    /// key, whose values name its servers, user and ports as for Outlook Express.
    /// </summary>
    public class OutLookAccounts : OutLookAccountEvent, IAccounts
    {
        private const string AccountsKey = "Software\\Microsoft\\Internet Account Manager\\Accounts";
        private ArrayList accountsCollection = new ArrayList();

        public event AccountsDelegate AccountAdded;

        public void EnumAccounts()
        {
            string[] names;
            // A missing Accounts key yields no accounts rather than an error.
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(AccountsKey))
                names = key == null ? new string[0] : key.GetSubKeyNames();
            foreach (string name in names)
            {
                // Each account subkey is read on its own through AccountsRegistryReader.
                AccountsRegistryReader reader = new AccountsRegistryReader(AccountsKey + "\\" + name, AccountsRegistryReader.subKeyState.READ_KEY);
                reader.ReadRegistryKey();
                OutLookAccountInfo info = new OutLookAccountInfo();
                foreach (DictionaryEntry entry in reader.GetRegistryInfo())
                {
                    // Values are matched as text by name; names not in the switch are ignored, and
                    // an account with none of them still gets an empty record.
                    string value = entry.Value.ToString();
                    switch (entry.Key.ToString())
                    {
                        case "Account Name": info.Name = info.POP3DisplayName = value; break;
                        case "POP3 Server": info.POP3Server = value; break;
                        case "POP3 User Name": info.POP3UserName = value; break;
                        // Convert.ToUInt64 throws on text that is not a non-negative number, which
                        // ends the whole enumeration.
                        case "POP3 Port": info.POP3Port = Convert.ToUInt64(value); break;
                        // Any value other than "0" leaves mail on the server.
                        case "Leave Mail on Server": info.POP3LeaveOnServer = value != "0"; break;
                        case "SMTP Server": info.SMTPServer = value; break;
                        case "SMTP Port": info.SMTPPort = Convert.ToUInt64(value); break;
                        case "SMTP Display Name": info.SMTPDisplayName = value; break;
                        // One registry value sets both the SMTP and the POP3 address.
                        case "SMTP Email Address": info.SMTPEmailAddress = info.POP3EmailAddress = value; break;
                    }
                }
                OnAccount(info);
            }
        }

        public override void OnAccount(OutLookAccountInfo info)
        {
            accountsCollection.Add(info);
            // Handlers attached after an account is added do not hear about it.
            if (AccountAdded != null)
                AccountAdded(this, new AccountEventArgs(info.Name));
        }

        public IAccountsEnumerator GetEnumerator()
        {
            OutLookAccountsEnumerator enumerator = new OutLookAccountsEnumerator();
            enumerator.SetCollection(accountsCollection);
            return enumerator;
        }
    }

    public class OutLookAccountsEnumerator : CollectionEnumerator, IAccountsEnumerator
    {
        public IAccount Current
        {
            get
            {
                // A new OutLookAccount is made on every read of Current.
                OutLookAccount account = new OutLookAccount();
                account.SetAccountInfo((OutLookAccountInfo)CurrentItem);
                return account;
            }
        }
    }
}
