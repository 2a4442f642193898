/*
 * Turns a Thunderbird prefs.js into account records. ReadPrefs loads each user_pref line into a
 * name-to-value dictionary. EnumAccounts walks the comma list of account keys, and ReadAccount
 * follows each account's server, first identity and SMTP server keys into a
 * ThunderBirdAccountInfo. Only valid accounts enter the collection walked by the
 * CollectionEnumerator base. Missing prefs read as empty strings, and missing or non-numeric
 * numbers keep the info's current value, so a sparse prefs.js gives empty fields rather than
 * errors. EnumAccounts must run before Current is read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Valvalin.Common;

namespace Valvalin.ThunderBird
{
    /// <summary>
    /// Reads the accounts of a profile's prefs.js: each account of mail.accountmanager.accounts
    /// with its incoming server (mail.server.*), its first identity (mail.identity.*) and that
    /// identity's SMTP server (mail.smtpserver.*). Accounts whose server type is "none" (Local
    /// Folders) are not valid and are left out.
    /// </summary>
    public class ThunderBirdAccountsEnumerator : CollectionEnumerator, IAccountsEnumerator
    {
        private ArrayList accounts = new ArrayList();
        private Dictionary<string, string> prefs = new Dictionary<string, string>();

        public void EnumAccounts(ClientProfile profile)
        {
            // ProfilePath is null when ClientProfile found no profiles.ini, and Path.Combine then
            // throws ArgumentNullException.
            ReadPrefs(Path.Combine(profile.ProfilePath, "prefs.js"));
            string defaultAccount = Pref("mail.accountmanager.defaultaccount");
            // "a1,,a2" yields a1 and a2. A missing pref splits into one empty string, which the
            // check below skips.
            foreach (string name in Pref("mail.accountmanager.accounts").Split(','))
            {
                if (name.Trim().Length == 0)
                    continue;
                ThunderBirdAccountInfo info = ReadAccount(name.Trim());
                // Both default flags are set from one comparison with
                // mail.accountmanager.defaultaccount.
                info.isDefault = info.IsDefaultAccount = info.accountName == defaultAccount;
                if (info.isValid)
                    accounts.Add(info);
            }
            SetCollection(accounts);
        }

        private ThunderBirdAccountInfo ReadAccount(string name)
        {
            ThunderBirdAccountInfo info = new ThunderBirdAccountInfo();
            info.accountName = name;
            info.accountServer = Pref("mail.account." + name + ".server");
            info.Identities = Pref("mail.account." + name + ".identities");
            foreach (string identity in info.Identities.Split(','))
                if (identity.Trim().Length > 0)
                    info.accountIdentities.Add(identity.Trim());

            // A server key of server2 gives prefixes such as mail.server.server2.type.
            string server = "mail.server." + info.accountServer + ".";
            string type = Pref(server + "type");
            // An account with a missing type or the type "none" stays out of the collection.
            info.isValid = type.Length > 0 && type != "none";
            info.Name = Pref(server + "name");
            info.Server = info.POP3Server = Pref(server + "hostname");
            info.POP3UserName = Pref(server + "userName");
            // Number keeps whatever POP3Port the new info already holds when the pref is absent or
            // not a number.
            info.POP3Port = Number(server + "port", info.POP3Port);
            // socketType 0 means plain, and any larger value is taken as secure.
            info.POP3SecureConnection = Number(server + "socketType", 0) > 0;
            info.POP3LeaveOnServer = Pref(server + "leave_on_server") == "true";
            info.IncludeWhenCheckingMail = Pref(server + "check_new_mail") == "true";

            // Read from the global default SMTP server, whatever the identity says.
            info.DefaultSMTPServer = Pref("mail.smtpserver." + Pref("mail.smtp.defaultserver") + ".hostname");
            // An account with no identities keeps its identity and SMTP fields unset.
            if (info.accountIdentities.Count > 0)
            {
                string identity = "mail.identity." + info.accountIdentities[0] + ".";
                info.POP3DisplayName = info.SMTPDisplayName = Pref(identity + "fullName");
                info.POP3EmailAddress = info.SMTPEmailAddress = Pref(identity + "useremail");
                info.ReplyToAddress = Pref(identity + "reply_to");
                string smtpKey = Pref(identity + "smtpServer");
                // An identity without its own smtpServer falls back to the default SMTP server
                // key.
                if (smtpKey.Length == 0)
                    smtpKey = Pref("mail.smtp.defaultserver");
                string smtp = "mail.smtpserver." + smtpKey + ".";
                info.SMTPServer = Pref(smtp + "hostname");
                info.SMTPUserName = Pref(smtp + "username");
                info.SMTPPort = Number(smtp + "port", info.SMTPPort);
                info.SMTPSecureConnection = Number(smtp + "try_ssl", 0) > 0;
            }
            return info;
        }

        /// <summary>
        /// Keeps each user_pref("name", value) line: strings without their quotes, numbers and
        /// true/false as written.
        /// </summary>
        private void ReadPrefs(string prefsPath)
        {
            // Group 1 is the pref name and group 2 the raw value; group 3 matches only a quoted
            // value's inside. user_pref("p", 995); gives 995, and user_pref("p", "a\"b"); gives
            // a"b once Unescape runs.
            Regex userPref = new Regex("^\\s*user_pref\\(\"([^\"]+)\",\\s*(\"((?:[^\"\\\\]|\\\\.)*)\"|[^)\\s]*)\\s*\\);");
            foreach (string line in File.ReadAllLines(prefsPath))
            {
                // Assignment by index means a name that appears again later in the file overwrites
                // the earlier value.
                Match m = userPref.Match(line);
                if (m.Success)
                    prefs[m.Groups[1].Value] = m.Groups[3].Success ? Regex.Unescape(m.Groups[3].Value) : m.Groups[2].Value;
            }
        }

        private string Pref(string name)
        {
            string value;
            // Absent names give an empty string rather than null, so Split and Length never meet
            // null.
            return prefs.TryGetValue(name, out value) ? value : string.Empty;
        }

        private UInt64 Number(string name, UInt64 defaultValue)
        {
            UInt64 value;
            // "993" gives 993. An empty or negative value does not parse as UInt64, so the default
            // is returned.
            return UInt64.TryParse(Pref(name), out value) ? value : defaultValue;
        }

        public IAccount Current
        {
            get
            {
                ThunderBirdAccount account = new ThunderBirdAccount();
                account.SetAccountInfo((ThunderBirdAccountInfo)CurrentItem);
                return account;
            }
        }
    }
}
