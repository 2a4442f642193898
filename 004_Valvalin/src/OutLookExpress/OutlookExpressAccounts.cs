/*
 * Builds the Outlook Express account list from the registry. EnumAccounts reads the Internet
 * Account Manager accounts key with sub-key reading enabled and copies the recognised value names
 * into one OutLookExpressAccountInfo. AddAccount appends accounts supplied by the caller, and
 * GetEnumerator passes the collection to a new OutLookExpressAccountsEnumerator.
 */
using System;
using System.Collections;

namespace Valvalin.OutLookExpress
{
    public class OutLookExpressAccounts : IAccounts
    {

        ArrayList accountsCollection = new ArrayList();
        AccountsRegistryReader reader = new
            AccountsRegistryReader(
            "Software\\Microsoft\\Internet Account Manager\\Accounts",
            AccountsRegistryReader.subKeyState.READ_SUB_KEYS);


        #region IAccounts Members

        public void EnumAccounts()
        {
            reader.ReadRegistryKey();

            // All table entries go into a single OutLookExpressAccountInfo, so each call adds
            // exactly one account.
            Hashtable hashTable = 
            reader.GetRegistryInfo();
            
            OutLookExpressAccountInfo acctInfo =
                new OutLookExpressAccountInfo();

            foreach( DictionaryEntry entry in hashTable)
            {
                // Key names must match exactly, case included, and unrecognised names are skipped.
                // Convert.ToBoolean makes a numeric 1 true and 0 false. Port and timeout values go
                // through Convert.ToUInt16, which throws on text that is not a whole number from 0
                // to 65535; for example "110" gives 110.
                if (entry.Key.ToString() == "Leave Mail on Server")
                    acctInfo.POP3LeaveOnServer = 
                        Convert.ToBoolean(entry.Value);
                else if (entry.Key.ToString() == "POP3 Server")
                {
                    acctInfo.POP3Server =
                        entry.Value.ToString();
                }
                else if (entry.Key.ToString() == "POP3 User Name")
                    acctInfo.POP3UserName =
                        entry.Value.ToString();
                else if (entry.Key.ToString() == "SMTP Display Name")
                    acctInfo.SMTPDisplayName =
                        entry.Value.ToString();
                else if (entry.Key.ToString() == "SMTP Email Address")
                    acctInfo.SMTPEmailAddress =
                        entry.Value.ToString();
                else if (entry.Key.ToString() == "SMTP Server")
                    acctInfo.SMTPServer =
                        entry.Value.ToString();
                else if (entry.Key.ToString() == "Account Name")
                    acctInfo.POP3DisplayName =
                        entry.Value.ToString();
                else if (entry.Key.ToString() == "SMTP Port")
                    acctInfo.SMTPPort =
                        Convert.ToUInt16(entry.Value.ToString());
                else if (entry.Key.ToString() == "POP3 Port")
                    acctInfo.POP3Port =
                        Convert.ToUInt16(entry.Value.ToString());
                else if (entry.Key.ToString() == "POP3 Timeout")
                    acctInfo.POP3Timout =
                        Convert.ToUInt16(entry.Value.ToString());
                else if (entry.Key.ToString() == "SMTP Timeout")
                    acctInfo.SMTPTimeout =
                        Convert.ToUInt16(entry.Value.ToString());
                // These two flags are set on every pass of the loop, so they are true whenever the
                // table has at least one entry.
                acctInfo.IncludeWhenCheckingMail = true;
                acctInfo.IsDefaultAccount = true;

            }

            // Added even when the table is empty, which gives an account holding only default
            // values.
            accountsCollection.Add(acctInfo);
            
        }

        public void AddAccount(OutLookExpressAccountInfo info)
        {
            accountsCollection.Add(info);
        }
        public IAccountsEnumerator GetEnumerator()
        {
            OutLookExpressAccountsEnumerator enumerator =
                new OutLookExpressAccountsEnumerator();

            enumerator.SetCollection(accountsCollection);

            return enumerator;
        }

        #endregion
    }
}
