/*
 * Splits a mailbox text file into Chilkat.Email messages, starting a new message at every line
 * that begins with "From ". ProcessMailBox drives the read. Each From_ line supplies a date,
 * ReadHeader gathers the header lines into writer, and BuildHeader maps them onto the shared
 * header object before SetHeaderInfo copies that object onto the current message. The lines that
 * follow become attachments, inline images with rewritten references, or body text cached in sb
 * until the next message starts. Finished messages collect in emails, which GetEmails returns and
 * ExportEmails saves as .eml files.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text;
using System.IO;

namespace Valvalin.Common
{
    public class MailBoxParser
    {
        /// <summary>
        /// Content ID returned by the most recent AddRelatedFile call in AddInlineImage.
        /// </summary>
        protected string cidText;
        /// <summary>
        /// Folder that inline image names are resolved against; AddInlineImage embeds only files
        /// that resolve inside it.
        /// </summary>
        protected string embeddedPath;
        /// <summary>
        /// The message being filled; null until the first From_ line, and replaced each time
        /// another one starts.
        /// </summary>
        protected Chilkat.Email message = null;
        /// <summary>
        /// The collection of Chilkat.Email messages parsed from the From_ delimited
        /// </summary>
        protected List<Chilkat.Email> emails = new List<Chilkat.Email>();
        protected MimeHeader header = new MimeHeader();
        /// <summary>
        /// A temporary writer to hold the To: info for proper To-Bcc-Cc 
        /// sequential writing
        /// </summary>
        protected System.Collections.Specialized.StringCollection writer = new System.Collections.Specialized.StringCollection();
        /// <summary>
        /// String builder to cache the text for the body of the message.
        /// </summary>
        protected StringBuilder sb = new StringBuilder();

        /// <summary>
        /// The date of the message retrieved from the From_ minus the From_ from the message string.
        /// </summary>
        protected string emailDate = string.Empty;

        /// <summary>
        /// The path given here is only the inline image folder; the mailbox file itself is passed
        /// to ProcessMailBox.
        /// </summary>
        public MailBoxParser(string path)
        {
            embeddedPath = path;
        }

        public List<Chilkat.Email> GetEmails()
        {
            return emails;
        }

        /// <summary>
        /// Responsible for taking the file and breaking up individual messages by the delimiter From_.
        /// </summary>
        public virtual void ProcessMailBox(string messageContentFile)
        {
            string s;
            bool b;
            // open mailbox file based on path name
            StreamReader sr = new StreamReader(messageContentFile);

            // read content of file line by line
            while ((s = sr.ReadLine()) != null)
            {
                // A line starting with "From " closes any message in progress and opens the next
                // one.
                if (MessageBegin(s))
                {
                    b = SetEmailDate(s);
                    if (message == null)
                    {
                        message = CreateMimeMessage();
                        SetCurrentMessage(message);
                    }                
                    else
                    {
                        //already processing a message, so save the current string builder
                        //    message, then clear it for new message contents
                        message.SetHtmlBody(sb.ToString());
                        sb.Length = 0;
                        
                        // add old message to list, create new message
                        emails.Add(message);
                        message = CreateMimeMessage();
                        SetCurrentMessage(message);
                        //set the date located in the From_ line.
                        b = SetEmailDate(s);
                    }

                    // Consumes the header block up to and including the blank line that ends it,
                    // so the loop resumes at the first body line.
                    s = ReadHeader(s, sr);
                    // The From_ date is the default; BuildHeader replaces it when a Date: header
                    // parses.
                    header.Date = emailDate;	//detected date from the From_ line
					BuildHeader(message, header, writer);
					writer.Clear();
                }
                else
                {
                    string att;
                    string image;
                    
                    // Checked in order: an attachment note wins over an inline image reference,
                    // and plain text comes last.
                    if ((att = CheckForAttachments(s)) != string.Empty)
                        AddAttachment(att);
                    else if ( (image = CheckForInlineImage(s)) != string.Empty)
                    {
                        AddInlineImage(image, s);
                    }
                    else
                    {
                        // add content to body of the message
                        if (!s.StartsWith("Embedded Content:"))
                        {
                            sb.Append(s);
                            sb.Append("\n");
                        }
                    }
                }
            }

			sr.Close();
			// The last message has no following From_ line to close it, so its body is set and it
			// is added here; a file with no From_ line leaves message null and adds nothing.
			if (message != null)
			{
				message.SetHtmlBody(sb.ToString());
				AddMessage(message);
			}
        }

        /// <summary>
        /// Stops at the first empty line or at end of file; lines starting with "From " inside the
        /// block are skipped and the rest go to writer for BuildHeader.
        /// </summary>
        public virtual string ReadHeader(string line, StreamReader sr)
        {
            while ((line = sr.ReadLine()) != null && line != String.Empty)
            {
                if (!line.StartsWith("From "))
                    writer.Add(line);
            }
            return line;
        }

		/// <summary>
		/// Embeds the image as a related part and swaps the span from the image name to the next
		/// double quote, or to the line's end, for the returned content ID. Example: in
		/// src="cid:pic.gif@x" the name starts at 9 and the next quote is at 18, so the nine
		/// characters pic.gif@x are replaced by cidText.
		/// </summary>
		public virtual void AddInlineImage(string imageFileName, string line)
        {
			string convertedLine = line;
            string inlineImagePath = embeddedPath + "\\" + imageFileName;
            int startingIndex, count, length;

            // A name that resolves outside the folder is not embedded, and its line is not added
            // to the body either.
            if (!IsInsideFolder(embeddedPath, inlineImagePath))
                return;

            FileInfo fi = new FileInfo(inlineImagePath);
            if (fi.Exists)
            {
                Chilkat.Email cMsg = GetCurrentMessage();
                cidText = cMsg.AddRelatedFile(inlineImagePath);
                startingIndex = line.IndexOf(imageFileName);
				count = line.IndexOf('"', startingIndex + 1);
                if (count < 0) count = line.Length;	//no closing quote: the name runs to the line's end
                length = count - startingIndex;
                
                convertedLine = line.Remove(startingIndex, length);
                convertedLine = convertedLine.Insert(startingIndex, cidText);
                sb.Append(convertedLine);
                sb.Append("\n");
            }
            else
            {
                sb.Append(line);	//a missing image leaves its line as it is
                sb.Append("\n");
            }
        }

        /// <summary>
        /// Both paths are made absolute, which resolves ".." segments. The base gets a trailing
        /// separator, so a sibling folder whose name merely starts with the same text does not
        /// pass. The comparison ignores case, and the folder itself, being no longer than the base,
        /// does not count as inside.
        /// </summary>
        private static bool IsInsideFolder(string folder, string filePath)
        {
            string basePath = Path.GetFullPath(folder + "\\");
            string fullPath = Path.GetFullPath(filePath);
            return fullPath.Length > basePath.Length
                && fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Saves each message to the temp folder as clientName_N.eml, with N counting from 0 in
        /// list order.
        /// </summary>
        public virtual void ExportEmails(string clientName)
        {
            int counter = 0;
            foreach (Chilkat.Email msg in emails)
            {
                string emailFilePath = Path.GetTempPath() + "\\" + clientName + "_" + counter.ToString() + ".eml";
                msg.SaveEml(emailFilePath);
                counter++;
            }
        }

        protected virtual void AddMessage(Chilkat.Email msg)
        {
            emails.Add(msg);
        }

        public virtual void AddAttachment(string fileAttachmentName)
        {
            Chilkat.Email msg = GetCurrentMessage();
            msg.AddFileAttachment(fileAttachmentName);
        }

        protected virtual Chilkat.Email CreateMimeMessage()
        {
            Chilkat.Email msg = new Chilkat.Email();
            msg.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE");
            return msg;
        }

        /// <summary>
        /// Tests use StartsWith in the order shown, so the first matching name wins; lines with
        /// none of these names are ignored.
        /// </summary>
        protected virtual void BuildHeader(Chilkat.Email msg, MimeHeader header, StringCollection sr)
        {
            string[] values;
            foreach (string header_string in sr)
            {
                // Splitting into at most two parts keeps later colons in the value: "Date:
                // 10:15:00" gives the value " 10:15:00", leading space included.
                values = header_string.Split(new char[] { ':' }, 2);	//the value is all after the name's colon
                if (header_string.StartsWith("From")) header.From = values[1];
                else if (header_string.StartsWith("To")) header.To = values[1];
                else if (header_string.StartsWith("Date")) header = BuildHeaderDate(header, values);
                else if (header_string.StartsWith("Subject")) header.Subject = values[1];
                else if (header_string.StartsWith("Bcc")) header.Bcc = values[1];
                else if (header_string.StartsWith("Cc")) header.Cc = values[1];
            }
            SetHeaderInfo(header);
        }

        /// <summary>
        /// A Date: header that parses gives the message's date, written in the From_ line's form;
        /// else the From_ line's date stays.
        /// </summary>
        protected virtual MimeHeader BuildHeaderDate(MimeHeader header, string[] values)
        {
            // The output pattern is the one SetHeaderInfo parses back, so the two must change
            // together.
            DateTime date;
            if (DateTime.TryParse(values[1], System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out date))
                header.Date = date.ToString("ddd MMM dd HH:mm:ss yyyy", System.Globalization.CultureInfo.InvariantCulture);
            return header;
        }

        /// <summary>
        /// Constructs the MIME message
        /// </summary>
        protected virtual void SetHeaderInfo(MimeHeader header)
        {
            // The "F" specifier below means this FullDateTimePattern, so ParseExact accepts only
            // the From_ line form; the new format object carries invariant English day and month
            // names.
            System.Globalization.DateTimeFormatInfo format = new System.Globalization.DateTimeFormatInfo();
            format.FullDateTimePattern = "ddd MMM dd HH:mm:ss yyyy";

            System.Globalization.CultureInfo provider = new System.Globalization.CultureInfo("en-US");
            provider.DateTimeFormat = format;
            Chilkat.Email msg = GetCurrentMessage();

            if (msg == null)
            {
                msg = new Chilkat.Email();
                SetCurrentMessage(msg);
            }
            try
            {
                // A date not in exactly that form raises FormatException, and the message is
                // stamped with the current time instead.
                DateTime dt = DateTime.ParseExact(header.Date, "F", provider.DateTimeFormat);
                msg.EmailDate = dt;
            }
            catch (FormatException fEx)
            {
                // Couldn't get the date or the date is mangled
                msg.EmailDate = DateTime.Now;
            }
            msg.AddBcc("", header.Bcc);
            msg.AddCC("", header.Cc);
            msg.From = header.From;
            msg.AddTo("", header.To);
            msg.Subject = header.Subject;
        }

        /// <summary>
        /// Returns the text between "cid:" and the next '@', or an empty string. A "cid:" at the
        /// very start of the line, or one with no later '@', also yields empty.
        /// </summary>
        protected virtual string CheckForInlineImage(string line)
        {
            string cidText = "cid:";
            string imageName = string.Empty;
            int startIndex, cidEndIndex;
            if (line.ToUpper().Contains(cidText.ToUpper()))
            {
                startIndex = line.IndexOf(cidText);
                if (startIndex > 0)
                {
                    cidEndIndex = line.IndexOf('@', startIndex + 4);
                    if (cidEndIndex > 0)
                    {
                        // The length works out to cidEndIndex - startIndex - 4: in
                        // src="cid:pic.gif@x", "cid:" is at 5 and '@' is at 16, which gives the 7
                        // characters pic.gif.
                        imageName = line.Substring(startIndex + 4, (cidEndIndex - 1) - (startIndex + 3));
                    }
                    else
                        imageName = string.Empty;
                }
            }
            return imageName;
        }

        /// <summary>
        /// Matches "attachment converted: " in any case and returns the text between the first and
        /// last double quote; with fewer than two quotes the result is empty.
        /// </summary>
        protected virtual string CheckForAttachments(string line)
        {
            string attachText = "attachment converted: ";
            string filename = string.Empty;
            if (line.ToUpper().Contains(attachText.ToUpper()))
            {
                int startIndex = line.IndexOf('"');
                int endIndex = line.LastIndexOf('"');
                if (endIndex > startIndex)
                    filename = line.Substring(startIndex + 1, (endIndex - startIndex) - 1);
            }
            return filename;
        }

        /// <summary>
        /// Case-sensitive, and the space after From keeps a "From:" header line from matching.
        /// </summary>
        protected virtual bool MessageBegin(string line)
        {
            if (line.StartsWith("From "))
                return true;
            return false;
        }

        /// <summary>
        /// Looks for the first text shaped like ddd MMM dd HH:mm:ss yyyy, with any one character
        /// allowed between month and day and between time and year; the day must be two digits. On
        /// a match, the whole match becomes emailDate; otherwise the method returns false and
        /// emailDate keeps its earlier value.
        /// </summary>
        protected virtual bool SetEmailDate(string line)
        {
            System.Text.RegularExpressions.Regex reg = new System.Text.RegularExpressions.Regex(@"([a-zA-z]{3}) ([a-zA-Z]{3}).([0-9]{2}) ([0-9]{2}:[0-9]{2}:[0-9]{2}).([0-9]{4})");
            System.Text.RegularExpressions.MatchCollection dates = reg.Matches(line);
            if (dates.Count > 0)
            {
                emailDate = dates[0].Groups[0].Value;
                return true;
            }
            return false;
        }

        protected Chilkat.Email GetCurrentMessage()
        {
            return message;
        }

        protected void SetCurrentMessage(Chilkat.Email msg)
        {
            message = msg;
        }
    }
}
