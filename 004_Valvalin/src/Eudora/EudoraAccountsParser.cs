/*
 * Turns the sections of Eudora.ini, read through IniFile.ReadSections, into a list of
 * EudoraAccountInfo records. ParseInI fills the list and GetAccounts hands it out, so ParseInI
 * must run first or the list is empty. Sections that are neither Settings nor Persona- sections
 * are skipped.
 */
using System.Collections;
using System.Collections.Generic;
using Valvalin.Common;

namespace Valvalin.Eudora
{
    /// <summary>
    /// Reads Eudora.ini: its [Settings] section is the dominant (default) account, each
    /// [Persona-name] section another. POPAccount is user@server; LoginName and PopServer, when
    /// set, name the user and server apart.
    /// </summary>
    public class EudoraAccountsParser
    {
        private ArrayList accounts = new ArrayList();

        public void ParseInI(string path)
        {
            // A fresh list on each call, so parsing twice does not pile up accounts; a list got
            // earlier from GetAccounts keeps its old entries.
            accounts = new ArrayList();
            foreach (KeyValuePair<string, Dictionary<string, string>> section in IniFile.ReadSections(path))
            {
                // An exact, case-sensitive match on the section name; "Persona-" is eight
                // characters, so "Persona-Work" gives the name "Work".
                if (section.Key == "Settings")
                    accounts.Add(ReadAccount("Dominant", section.Value, true));
                else if (section.Key.StartsWith("Persona-"))
                    accounts.Add(ReadAccount(section.Key.Substring(8), section.Value, false));
            }
        }

        public ArrayList GetAccounts()
        {
            return accounts;
        }

        private static EudoraAccountInfo ReadAccount(string name, Dictionary<string, string> values, bool isDefault)
        {
            EudoraAccountInfo info = new EudoraAccountInfo();
            info.Name = name;
            info.IsDefaultAccount = isDefault;
            string popAccount = Value(values, "POPAccount");
            // The last @ splits user from server: "a@b@c" gives user "a@b" and server "c"; with no
            // @ the whole value is the user and the server is empty.
            int at = popAccount.LastIndexOf('@');
            info.POP3UserName = Value(values, "LoginName", at < 0 ? popAccount : popAccount.Substring(0, at));
            info.POP3Server = info.Server = Value(values, "PopServer", at < 0 ? "" : popAccount.Substring(at + 1));
            info.POP3DisplayName = info.SMTPDisplayName = Value(values, "RealName");
            info.ReplyToAddress = Value(values, "ReturnAddress");
            // Falls back to the raw POPAccount value when ReturnAddress is empty.
            info.POP3EmailAddress = info.SMTPEmailAddress = info.ReplyToAddress.Length > 0 ? info.ReplyToAddress : popAccount;
            info.SMTPServer = info.DefaultSMTPServer = Value(values, "SMTPServer");
            // Only the exact text "1" counts as true.
            info.POP3LeaveOnServer = Value(values, "LeaveMailOnServer") == "1";
            return info;
        }

        private static string Value(Dictionary<string, string> values, string key, string otherwise = "")
        {
            string value;
            // An empty value counts as missing, so the fallback is used.
            return values.TryGetValue(key, out value) && value.Length > 0 ? value : otherwise;
        }
    }
}
