/*
 * Exposes one account's POP3 and SMTP settings through IAccount by reading them from an
 * OutLookAccountInfo. SetAccountInfo must come first, because every property reads the stored
 * info. The same call also registers the account's addresses and user names with the AccountEmail
 * base, and IsEmailMatch later checks against those.
 */
namespace Valvalin.OutLook
{
    using System;
    using Valvalin.Common;

    public class OutLookAccount : AccountEmail, IAccount
    {
        private OutLookAccountInfo info;

        public OutLookAccount() { }

        /// <summary>
        /// Stores the info and then registers its identifiers, so the info must be set before
        /// BuildAccountMatches reads it.
        /// </summary>
        public void SetAccountInfo(OutLookAccountInfo accountInfo)
        {
            info = accountInfo;
            BuildAccountMatches();
        }
        #region IAccount Members

        public string DisplayAs
        {
            get { return info.POP3DisplayName; }
        }

        public bool POP3LeaveOnServer
        {
            get { return info.POP3LeaveOnServer;}
        }

        public ulong POP3Port
        {
            get { return info.POP3Port; }
        }

        public bool POP3SecureConnection
        {
            get { return info.POP3SecureConnection; }
        }

        public string POP3Server
        {
            get { return info.POP3Server; }
        }

        public ulong POP3Timeout
        {
            get { return info.POP3Timout; }
        }

        public string POP3UserName
        {
            get { return info.POP3UserName; }
        }

        public string SMTPDisplayName
        {
            get { return info.SMTPDisplayName; }
        }

        public string SMTPEmailAddress
        {
            get {  return info.SMTPEmailAddress; }
        }

        public ulong SMTPPort
        {
            get  { return info.SMTPPort; }
        }

        public bool SMTPSecureConnection
        {
            get { return info.SMTPSecureConnection;  }
        }

        public string SMTPServer
        {
            get { return info.SMTPServer;  }
        }

        public ulong SMTPTimeout
        {
            get { return info.SMTPTimeout; }
        }

        public string SMTPUserName
        {
            get { return info.SMTPUserName; }
        }

        public string POP3EmailAddress
        {
            get { return info.POP3EmailAddress; }
        }

        public string ReplyToAddress
        {
            get { return info.ReplyToAddress; }
        }

        public bool IncludeWhenCheckingMail
        {
            get { return info.IncludeWhenCheckingMail; }
        }

        public bool IsDefaultAccount
        {
            get { return info.IsDefaultAccount; }
        }

        /// <summary>
        /// Compares trimmed, upper-cased text, so case and surrounding spaces are ignored; returns
        /// false when no registered identifier matches.
        /// </summary>
        public bool IsEmailMatch(string account)
        {
            foreach (string email in emailAccounts)
            {
                if (email.ToUpper().Trim() == account.ToUpper().Trim())
                    return true;
            }

            return false;
        }

        #endregion

        /// <summary>
        /// Registers four identifiers, the POP3 and SMTP addresses and both user names, so
        /// IsEmailMatch accepts any of them.
        /// </summary>
        protected override void BuildAccountMatches()
        {
            AddEmailAccount(info.POP3EmailAddress);
            AddEmailAccount(info.SMTPEmailAddress);
            AddEmailAccount(info.POP3UserName);
            AddEmailAccount(info.SMTPUserName);
        }
    }
}
