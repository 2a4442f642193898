/*
 * Plain record of one mail account's POP3 and SMTP settings, plus extra fields for Eudora and
 * Thunderbird accounts. Every string starts empty rather than null. The ports and timeouts start
 * at fixed numbers that subclasses may overwrite in their constructors.
 */
using System;

namespace Valvalin.Common
{
    /// <summary>
    /// AccountInfo
    /// </summary>
    public class AccountInfo
    {
        public string POP3DisplayName = string.Empty;
        public string POP3EmailAddress = string.Empty;
        public string ReplyToAddress = string.Empty;
        public bool POP3LeaveOnServer = false;
        /// <summary>
        /// Starts at 0 here, unlike SMTPPort; the Eudora and Outlook Express subclasses set it to
        /// 110.
        /// </summary>
        public UInt64 POP3Port = 0;
        public bool POP3SecureConnection = false;
        public string POP3Server = string.Empty;
        /// <summary>
        /// Starts at 60, the same as SMTPTimeout; the subclasses assign 60 again.
        /// </summary>
        public UInt64 POP3Timout = 60;
        public string POP3UserName = string.Empty;
        public string SMTPDisplayName = string.Empty;
        public string SMTPEmailAddress = string.Empty;
        public UInt64 SMTPPort = 25;
        public bool SMTPSecureConnection = false;
        public string SMTPServer = string.Empty;
        public UInt64 SMTPTimeout = 60;
        public string SMTPUserName = string.Empty;

        /***************************************
         * Eudora & ThunderBird only.
         ***************************************/
        public string Name = string.Empty;
        public string Identities = string.Empty;
        public string Server = string.Empty;
        public string DefaultSMTPServer = string.Empty;
        public bool IsDefaultAccount = false;
        public bool IncludeWhenCheckingMail = false;


    }
}
