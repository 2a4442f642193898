/*
 * Presents a Thunderbird account record as an IAccount and answers whether a given string belongs
 * to that account. SetAccountInfo stores the record and immediately fills the base class's match
 * list. The properties read the record directly, and IsEmailMatch compares against that list.
 */
using System;
using Valvalin.Common;

namespace Valvalin.ThunderBird
{
    public class ThunderBirdAccount : AccountEmail, IAccount
    {
        private ThunderBirdAccountInfo info;

        #region IAccount Members

        public ThunderBirdAccount()
        {
        }
        /// <summary>
        /// Must be called before any property or IsEmailMatch, because both depend on info and on
        /// the match list built from it.
        /// </summary>
        public void SetAccountInfo(ThunderBirdAccountInfo accountInfo)
        {
            info = accountInfo;
            BuildAccountMatches();
        }

        /// <summary>
        /// DisplayAs reads the POP3 display name, not the SMTP one.
        /// </summary>
        public string DisplayAs
        {
            get { return info.POP3DisplayName; }
        }

        public bool POP3LeaveOnServer
        {
            get { return info.POP3LeaveOnServer; }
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
            get{ return info.POP3Timout; }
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
            get { return info.SMTPEmailAddress; }
        }

        public ulong SMTPPort
        {
            get { return info.SMTPPort; }
        }

        public bool SMTPSecureConnection
        {
            get { return info.SMTPSecureConnection; }
        }

        public string SMTPServer
        {
            get { return info.SMTPServer; }
        }

        public ulong SMTPTimeout
        {
            get { return info.SMTPTimeout; }
        }

        public string SMTPUserName
        {
            get { return info.SMTPUserName; }
        }

        #endregion

        #region IAccount Members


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
        /// Compares after upper-casing and trimming both sides, so " abc " matches "ABC". It
        /// returns true on the first hit and false when nothing matches. With an empty list the
        /// loop never runs, so even a null argument returns false. Once entries exist, a null
        /// argument throws. ToUpper follows the current culture.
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

        #endregion

        /// <summary>
        /// Five values become match candidates: the POP3 address, the SMTP display name, both user
        /// names and the reply-to address. A bare user name or display name therefore also counts
        /// as a match.
        /// </summary>
        protected override void BuildAccountMatches()
        {
            AddEmailAccount(info.POP3EmailAddress);
            AddEmailAccount(info.SMTPDisplayName);
            AddEmailAccount(info.POP3UserName);
            AddEmailAccount(info.SMTPUserName);
            AddEmailAccount(info.ReplyToAddress);
        }
    }
}
