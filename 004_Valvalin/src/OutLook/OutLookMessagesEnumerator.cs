/*
 * Gathers a folder's messages from the migrator and enumerates them. EnumMessages passes this
 * object as the MessageEventListener, so the migrator's OnMessage and SetReadFlag calls fill two
 * parallel lists. Its MessageAdded events are re-raised as MessageAddedToFolder. Current pairs the
 * message text and read flag at the cursor.
 */
using System;
using ManagedOffice;
using System.Collections;
using Valvalin.Common;

namespace Valvalin.OutLook
{
    public class OutLookMessagesEnumerator : MessageEventListener, IMessagesEnumerator
    {
        private OutLookMigrator migrator = new OutLookMigrator();
        private int index = -1;
        private ArrayList messages = new ArrayList();
        /// <summary>
        /// Indexed alongside messages: entry i is the read flag of message i. SetReadFlag must
        /// therefore be called once for each OnMessage call.
        /// </summary>
        private ArrayList readFlags = new ArrayList();

        public OutLookMessagesEnumerator()
        {
        }

        public void EnumMessages(ManagedOffice.Application session, ManagedOffice.MAPIFolder folder)
        {
            migrator.MessageAdded += new FolderDelegate(migrator_MessageAdded);
            migrator.MigrateMessages(session, folder, this);
        }


        void migrator_MessageAdded(object sender, EventArgs e)
        {
            MessageEventArgs args = (MessageEventArgs)e;

            FireMessageAdded(args);
        } 

        public event FolderDelegate MessageAddedToFolder;


        private void FireMessageAdded(MessageEventArgs ev)
        {
            if (MessageAddedToFolder != null) {
               MessageAddedToFolder(this, ev);
            }        
        }


        public override void OnMessage(string msg)
        {
            messages.Add(msg);
        }

        public override void SetReadFlag(bool flag)
        {
            readFlags.Add(flag);
        }

        #region IMessagesEnumerator Members

        /// <summary>
        /// Builds a new OutLookMessage on each read from the text and flag at index. Reading before
        /// MoveNext, while index is -1, throws from the ArrayList indexer.
        /// </summary>
        public IMessage Current
        {
            get {
                OutLookMessage msg = new OutLookMessage();
                msg.SetMime(messages[index].ToString());
                msg.SetMessageRead(Convert.ToBoolean(readFlags[index]));
                return msg; 
            }
        }

        public bool MoveNext()
        {
            if (index < messages.Count - 1)
            {
                index++;
                return true;
            }
            return false;
        }

        public void Reset()
        {
            index = -1;
        }

        #endregion
    }
}
