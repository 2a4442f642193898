/*
 * Presents an Outlook folder as IMessages. SetSession and SetFolder must be called before
 * GetEnumerator. That method builds a new enumerator, subscribes to its message-added event and
 * fills it from the folder. Those events are forwarded to MessageAddedEvent subscribers, with this
 * object as sender.
 */
using System;
using Valvalin.Common;
using ManagedOffice;

namespace Valvalin.OutLook
{
    public class OutLookMessages : IMessages
    {
        private ManagedOffice.MAPIFolder folder;
        private ManagedOffice.Application session;

        public OutLookMessages()
        {
        }

        public void SetFolder(ManagedOffice.MAPIFolder fld)
        {
            folder = fld;
        }

        public void SetSession(ManagedOffice.Application app)
        {
            session = app;
        }

        public event FolderDelegate MessageAddedEvent;
        #region IMessages Members

        public IMessagesEnumerator GetEnumerator()
        {
            OutLookMessagesEnumerator enumerator = new OutLookMessagesEnumerator();
            enumerator.MessageAddedToFolder += new FolderDelegate(enumerator_MessageAddedToFolder);
            enumerator.EnumMessages(session, folder);
            return enumerator;
         }

        /// <summary>
        /// Passes the same event data on. The cast throws if the enumerator raised anything other
        /// than MessageEventArgs.
        /// </summary>
        void enumerator_MessageAddedToFolder(object sender, EventArgs e)
        {
            if (MessageAddedEvent != null)
            {
                MessageEventArgs args = (MessageEventArgs)e;
                MessageAddedEvent(this, args);
            }
        }
        #endregion
    }
}
