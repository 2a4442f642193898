/*
 * Immutable event data for one mail message: the folder it belongs to, its recipient, sender,
 * subject and date. Values are fixed at construction and exposed through read-only properties; the
 * OutLook enumerators cast plain EventArgs back to this type when they relay message-added events.
 */
using System;

namespace Valvalin.Common
{ 
    public class MessageEventArgs : EventArgs
    {
        private string mailTo;
        private string mailFrom;
        private DateTime mailDate;
        private string mailSubject;
        private string folderName;

        /// <summary>
        /// Arguments come in the order folder, to, from, subject, date. The four strings share one
        /// type, so swapped arguments still compile.
        /// </summary>
        public MessageEventArgs(string folder, string to, string from, string subject, DateTime dt)
        {
            folderName = folder;
            mailTo = to;
            mailFrom = from;
            mailSubject = subject;
            mailDate = dt;
        }

        public string MailTo
        {
            get { return mailTo; }
        }

        public string MailFrom
        {
            get { return mailFrom; }
        }

        public DateTime MailDate
        {
            get { return mailDate; }
        }

        public string MailSubject
        {
            get { return mailSubject; }
        }

        public string FolderName
        {
            get { return folderName; }
        }
    }
}
