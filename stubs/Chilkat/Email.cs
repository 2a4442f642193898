// Stand-in for the Chilkat library, which no registry serves: class Email with only the members
// that this project's code calls. MimeKit builds and parses the MIME. UnlockComponent always
// refuses: the stand-in unlocks nothing, and the calling code does not depend on it.
using System;
using System.IO;
using MimeKit;
using MimeKit.Utils;

namespace Chilkat
{
    public class Email
    {
        private MimeMessage message = new MimeMessage();
        private string htmlBody = string.Empty;
        private readonly BodyBuilder body = new BodyBuilder();
        private bool bodyChanged;

        public bool UnlockComponent(string unlockCode)
        {
            return false;
        }

        public DateTime EmailDate
        {
            get { return message.Date.LocalDateTime; }
            set { message.Date = new DateTimeOffset(value); }
        }

        public string From
        {
            get { return message.From.ToString(); }
            set
            {
                // A text with no address (an unsent draft's " <>") leaves the message without a From.
                message.From.Clear();
                Add(message.From, string.Empty, value);
            }
        }

        public string FromAddress
        {
            get
            {
                foreach (MailboxAddress mailbox in message.From.Mailboxes)
                    return mailbox.Address;
                return string.Empty;
            }
            set
            {
                message.From.Clear();
                Add(message.From, string.Empty, value);
            }
        }

        public string Subject
        {
            get { return message.Subject ?? string.Empty; }
            set { message.Subject = value == null ? string.Empty : value.Trim(); }
        }

        public void AddTo(string name, string address) { Add(message.To, name, address); }
        public void AddCC(string name, string address) { Add(message.Cc, name, address); }
        public void AddBcc(string name, string address) { Add(message.Bcc, name, address); }

        private static void Add(InternetAddressList list, string name, string address)
        {
            // The text may also write an address with its name, as "Name <address>", and may hold
            // a comma-separated list of addresses: each is added.
            InternetAddressList parsed;
            if (string.IsNullOrWhiteSpace(address) || !InternetAddressList.TryParse(address.Trim(), out parsed))
                return;
            foreach (MailboxAddress mailbox in parsed.Mailboxes)
            {
                if (!string.IsNullOrEmpty(name))
                    mailbox.Name = name;
                list.Add(mailbox);
            }
        }

        public void SetHtmlBody(string html)
        {
            htmlBody = html;
            bodyChanged = true;
        }

        /// <summary>Adds an inline file and returns its content id, as "cid:" links name it.</summary>
        public string AddRelatedFile(string path)
        {
            MimeEntity related = body.LinkedResources.Add(FileName(path), File.ReadAllBytes(path));
            related.ContentId = MimeUtils.GenerateMessageId();
            bodyChanged = true;
            return related.ContentId;
        }

        public void AddFileAttachment(string path)
        {
            body.Attachments.Add(FileName(path), File.ReadAllBytes(path));
            bodyChanged = true;
        }

        /// <summary>The file's name, also from a path written with backslashes.</summary>
        private static string FileName(string path)
        {
            return Path.GetFileName(path.Replace('\\', '/'));
        }

        public string GetMime()
        {
            if (bodyChanged)
            {
                body.HtmlBody = htmlBody;
                message.Body = body.ToMessageBody();
            }
            using (var stream = new MemoryStream())
            {
                message.WriteTo(stream);
                return System.Text.Encoding.UTF8.GetString(stream.ToArray());
            }
        }

        public bool SaveEml(string path)
        {
            File.WriteAllText(path, GetMime());
            return true;
        }

        public bool SetFromMimeText(string mimeText)
        {
            message = MimeMessage.Load(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(mimeText)));
            htmlBody = message.HtmlBody ?? message.TextBody ?? string.Empty;
            bodyChanged = false;
            return true;
        }
    }
}
