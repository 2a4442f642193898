/*
 * Wraps a PocoAccountInfo as an IAccount, with every property reading straight through to the
 * info. SetAccountInfo also fills the inherited emailAccounts list through BuildAccountMatches.
 * That list lets IsEmailMatch compare a string against the account's addresses and user names.
 */
using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// Exposes a PocoAccountInfo as an IAccount; SetAccountInfo must run before any member is
    /// used.
    /// </summary>
    public class PocoAccount : AccountEmail, IAccount
    {
        private PocoAccountInfo info;

        public void SetAccountInfo(PocoAccountInfo accountInfo)
        {
            info = accountInfo;
            // BuildAccountMatches reads info, so it has to follow the assignment.
            BuildAccountMatches();
        }

        public string DisplayAs { get { return info.POP3DisplayName; } }
        public bool POP3LeaveOnServer { get { return info.POP3LeaveOnServer; } }
        public ulong POP3Port { get { return info.POP3Port; } }
        public bool POP3SecureConnection { get { return info.POP3SecureConnection; } }
        public string POP3Server { get { return info.POP3Server; } }
        public ulong POP3Timeout { get { return info.POP3Timout; } }
        public string POP3UserName { get { return info.POP3UserName; } }
        public string SMTPEmailAddress { get { return info.SMTPEmailAddress; } }
        public string POP3EmailAddress { get { return info.POP3EmailAddress; } }
        public string ReplyToAddress { get { return info.ReplyToAddress; } }
        public ulong SMTPPort { get { return info.SMTPPort; } }
        public bool SMTPSecureConnection { get { return info.SMTPSecureConnection; } }
        public string SMTPServer { get { return info.SMTPServer; } }
        public ulong SMTPTimeout { get { return info.SMTPTimeout; } }
        public string SMTPUserName { get { return info.SMTPUserName; } }
        public bool IncludeWhenCheckingMail { get { return info.IncludeWhenCheckingMail; } }
        public bool IsDefaultAccount { get { return info.IsDefaultAccount; } }

        /// <summary>
        /// Ignores case and surrounding spaces, as the other clients' accounts do.
        /// </summary>
        public bool IsEmailMatch(string account)
        {
            foreach (string acnt in emailAccounts)
            {
                if (acnt.ToUpper().Trim() == account.ToUpper().Trim())
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Registers four values as matches, in this order: POP3 address, POP3 user name, SMTP user
        /// name and reply-to address.
        /// </summary>
        protected override void BuildAccountMatches()
        {
            AddEmailAccount(info.POP3EmailAddress);
            AddEmailAccount(info.POP3UserName);
            AddEmailAccount(info.SMTPUserName);
            AddEmailAccount(info.ReplyToAddress);
        }
    }
}
