/*
 * Collects Outlook Express messages as MIME strings through callbacks, then walks them by index.
 * EnumMessages has the migrator pass each message of the folder to OnMessage, which appends it.
 * Current wraps the string at the current index in a new OutLookExpressMessage.
 */
using ManagedOffice;

using Valvalin;
using Valvalin.Common;
using System.Collections;
namespace Valvalin.OutLookExpress
{
    public class OutLookExpressMessagesEnumerator : MessageEventListener, IMessagesEnumerator
    {
        public OutLookExpressMessagesEnumerator()
        {
        }

        public void EnumMessages(OESTORE.OEFolder folder)
        {
            migrator.MigrateMessages(folder, this);
        }

        public override void OnMessage(string msg)
        {
            messages.Add(msg);
        }
        public override void SetReadFlag(bool flag)
        {
            this.readFlag = flag;
        }

        #region IMessagesEnumerator Members

        bool readFlag = false;
        int index = -1;


        ArrayList messages = new ArrayList();
        OutLookExpressMigrator migrator = new OutLookExpressMigrator();
        public IMessage Current
        {
            get
            {
                OutLookExpressMessage msg =
                   new OutLookExpressMessage();

                msg.SetMime(messages[index].ToString());
               
                return msg;
            }
        }

        /// <summary>
        /// index starts at -1, so Current is usable only after MoveNext has returned true; at the
        /// end index stays on the last entry and further calls return false.
        /// </summary>
        public bool MoveNext()
        {
            if (index < messages.Count - 1)
            {
                ++index;
                return true;
            }else
                return false;
        }

        public void Reset()
        {
            index = -1;
        }

        #endregion
    }
}
