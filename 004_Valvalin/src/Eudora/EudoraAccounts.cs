/*
 * Loads accounts by parsing Eudora.ini in a given folder and hands out enumerators over the parsed
 * list.
 */
namespace Valvalin.Eudora
{
    public class EudoraAccounts : IAccounts
    {
        private EudoraAccountsParser parser = new EudoraAccountsParser();
        private System.Collections.ArrayList accountsCollection = new System.Collections.ArrayList();

        public EudoraAccounts()
        {}

        public void EnumAccounts(string location)
        {
            // location is taken as a folder path: "C:\Data" becomes "C:\Data\Eudora.ini".
            location += @"\Eudora.ini";
            parser.ParseInI(location);
            accountsCollection = parser.GetAccounts();
        }

        public IAccountsEnumerator GetEnumerator()
        {
            EudoraAccountsEnumerator emu = new EudoraAccountsEnumerator();
            // Before EnumAccounts runs, the enumerator gets the empty list created with the field.
            emu.SetCollection(accountsCollection);
            return emu;
        }

    }
}
