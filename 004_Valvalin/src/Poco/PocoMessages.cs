/*
 * Loads one Poco mailbox file through PocoMailBox and keeps each email as a PocoMessage holding
 * its MIME text. The list is walked with the Eudora messages enumerator.
 */
using System.Collections;
using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// The messages of one Poco mailbox file, each as its MIME text.
    /// </summary>
    public class PocoMessages : IMessages
    {
        /// <summary>
        /// Grows with each ProcessMessageFolder call, so several mailbox files can be merged into
        /// one list.
        /// </summary>
        private ArrayList messageCollection = new ArrayList();

        public void ProcessMessageFolder(string file)
        {
            PocoMailBox mailBox = new PocoMailBox(file);
            mailBox.ProcessMailBox(file);
            foreach (Chilkat.Email email in mailBox.GetEmails())
            {
                PocoMessage message = new PocoMessage();
                message.AddMime(email.GetMime());
                messageCollection.Add(message);
            }
        }

        public IMessagesEnumerator GetEnumerator()
        {
            // The enumerator is given this object's message list.
            Eudora.EudoraMessagesEnumerator enumerator = new Eudora.EudoraMessagesEnumerator();
            enumerator.SetCollection(messageCollection);
            return enumerator;
        }
    }
}
