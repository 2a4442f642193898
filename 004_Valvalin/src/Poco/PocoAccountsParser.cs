using System.Collections;
using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// Reads accounts.ini: one section an account, whose keys are the names of AccountInfo's
    /// fields (POP3Server, POP3Port, POP3UserName, SMTPServer, ...).
    /// </summary>
    public class PocoAccountsParser
    {
        private ArrayList accounts = new ArrayList();

        public void ParseInI(string file)
        {
            accounts = new ArrayList(IniFile.ReadRecords<PocoAccountInfo>(file));
        }

        public ArrayList GetAccounts()
        {
            return accounts;
        }
    }
}
