/*
 * Splits one mbox file into ThunderBirdMessage objects and serves them through the Eudora messages
 * enumerator. ParseMBox reads line by line and calls AddMessage to close the message being built
 * whenever a separator appears, and once more at end of file.
 */
using System.Collections;
using System.IO;
using System.Text;

namespace Valvalin
{
    /// <summary>
    /// The messages of one Thunderbird mbox file: each "From " separator line opens a message,
    /// whose raw MIME text is the lines up to the next separator.
    /// </summary>
    public class ThunderBirdMessages : IMessages
    {
        private ArrayList messageCollection = new ArrayList();

        public void ParseMBox(string file)
        {
            // Stays null until the first separator, so any lines before it are dropped.
            StringBuilder mime = null;
            using (StreamReader reader = new StreamReader(file))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    // Any line that starts with "From " counts as a separator, including one
                    // inside a message body.
                    if (line.StartsWith("From "))
                    {
                        AddMessage(mime);
                        mime = new StringBuilder();
                    }
                    else if (mime != null)
                    {
                        // ReadLine strips line endings, so every line is rejoined with "\n".
                        mime.Append(line);
                        mime.Append("\n");
                    }
                }
            }
            // Flushes the last message. For an empty file or one with no separator, mime is still
            // null and nothing is added.
            AddMessage(mime);
        }

        private void AddMessage(StringBuilder mime)
        {
            if (mime == null)
                return;
            ThunderBirdMessage message = new ThunderBirdMessage();
            message.SetMimeContent(mime.ToString());
            messageCollection.Add(message);
        }

        public IMessagesEnumerator GetEnumerator()
        {
            Eudora.EudoraMessagesEnumerator enumerator = new Eudora.EudoraMessagesEnumerator();
            enumerator.SetCollection(messageCollection);
            return enumerator;
        }
    }
}
