/*
 * Splits a Poco mailbox file into MIME messages line by line. A line beginning "From " and holding
 * "@" opens a new message: the text gathered so far is parsed into the current message and added,
 * and a new message is created and made current. The separator line itself is kept as the first
 * line of its message. Lines before the first separator are dropped, and every kept line ends with
 * \n.
 */
using System;
using System.Text;
using System.IO;
using Valvalin.Common;
namespace Valvalin.Poco
{
    // Poco mailbox format: each message starts with a "From " line
    // that contains a sender address.
    public class PocoMailBox : MailBoxParser
    {
        public PocoMailBox(string mailBox) : base(mailBox) { }

        public override void ProcessMailBox(string messageContentFile)
        {
            // A message exists up front, so the first separator only starts buffering into it.
            message = CreateMimeMessage();
            SetCurrentMessage(message);
        
            string line = null;

            bool found = false;
            StringBuilder buffer = new StringBuilder();
            StreamReader reader = new StreamReader(messageContentFile);
          
            while ((line = reader.ReadLine()) != null)
            {
                if (line.StartsWith("From ") && line.Contains("@"))
                {
                    if (found)
                    {
                        message.SetFromMimeText(buffer.ToString());
                        AddMessage(message);

                        message = CreateMimeMessage();
                        SetCurrentMessage(message);
                        buffer.Length = 0;
                        
                        buffer.Append(line);
                        buffer.Append("\n");
                    }
                    else
                    {
                        found = true;
                        buffer.Append(line);
                        buffer.Append("\n");
                    }
                }
                else
                {
                    if (found)
                    {
                        buffer.Append(line);
                        buffer.Append("\n");
                    }
                }
            }
            reader.Close();

            // The last message has no separator after it, so it is flushed here; a file with no
            // separator adds nothing.
            if (found)
            {
                message.SetFromMimeText(buffer.ToString());
                AddMessage(message);
            }




        }
    }
}
