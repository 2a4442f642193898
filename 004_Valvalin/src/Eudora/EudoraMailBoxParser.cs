/*
 * Fills the current Chilkat Email from a parsed MIME header, creating one and registering it with
 * the base parser when none is current. The date is tried first against the fixed pattern "ddd MMM
 * dd HH:mm:ss yyyy" in the invariant culture, then by general parsing, and falls back to the
 * current time when that throws FormatException. The chosen date is echoed to the console.
 */
using System;
using Chilkat;
using Valvalin.Common;

namespace Valvalin.Eudora
{
    public class EudoraMailBoxParser : MailBoxParser
    {
        public EudoraMailBoxParser(string mbox)
            : base(mbox)
        {
            
        }

        protected override void SetHeaderInfo(MimeHeader header)
        {
            Email myMail = GetCurrentMessage();
            if (myMail == null)
            {
                myMail = new Email();
                SetCurrentMessage(myMail);
            }
            try
            {
                DateTime dtEmail;
                if (!DateTime.TryParseExact(header.Date, "ddd MMM dd HH:mm:ss yyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out dtEmail))
                    dtEmail = DateTime.Parse(header.Date);
                myMail.EmailDate = dtEmail;
            }
            catch (FormatException)
            {
                myMail.EmailDate = DateTime.Now;
            }
            // Bcc, Cc and To are each added once with an empty display name, taking the whole
            // header text as a single address string.
            myMail.AddBcc("", header.Bcc);      //Warning, there might be multiple cc and bcc
            myMail.AddCC("", header.Cc);
            myMail.From = header.From;
            myMail.AddTo("", header.To);
            myMail.Subject = header.Subject;

            ExportEmailDate(myMail.EmailDate);

        }

        private void ExportEmailDate(DateTime dt)
        {
            Console.WriteLine("ChilKat EmailDate: " + dt.ToString());
        }
    }

}
