/*
 * Collects messages for a Eudora mailbox. ProcessMBox parses a mailbox file with
 * EudoraMailBoxParser and wraps the MIME text of each parsed email in an EudoraMessage, while
 * AddMessage appends items directly. GetEnumerator hands this list to a new
 * EudoraMessagesEnumerator.
 */
using System.Collections.Generic;
using ManagedOffice;
using Valvalin;
using System.Collections;
using Valvalin.Common;
namespace Valvalin.Eudora
{
    public class EudoraMessages : IMessages
    {
        EudoraMessage currentMessage;
        ArrayList messageCollection = new ArrayList();
        EudoraMailBoxParser parser;

        #region IMessages Members

        public EudoraMessages() { }
      
        public void AddMessage(IMessage msg)
        {
            messageCollection.Add(msg);
        }

        /// <summary>
        /// Each call builds a new parser and appends to the existing collection rather than
        /// replacing it, so parsing two files yields the messages of both.
        /// </summary>
        public void ProcessMBox(string path,string embedPath)
        {
            // Inline images are looked up in the Embedded folder.
            embedPath = embedPath + "\\Embedded";
            parser = new EudoraMailBoxParser(embedPath);
            parser.ProcessMailBox(path);

            List<Chilkat.Email> parsedCollection = parser.GetEmails();
            
            foreach(Chilkat.Email parsedMsg in parsedCollection)
            {
                EudoraMessage message = new EudoraMessage();
                message.AddMime(parsedMsg.GetMime());
                messageCollection.Add(message);
            }
        }
        private void SetCurrentMessage(EudoraMessage msg)
        {
            currentMessage = msg;
        }

        private EudoraMessage GetCurrentMessage()
        {
            return currentMessage;
        }

        public IMessagesEnumerator GetEnumerator()
        {
            EudoraMessagesEnumerator enumerator =
                new EudoraMessagesEnumerator();

            enumerator.SetCollection(messageCollection);
            return enumerator;
        }


        #endregion
    }
}
