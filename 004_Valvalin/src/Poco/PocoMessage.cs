/*
 * Holds one message as a MIME string for IMessage and always reports it as read, not forwarded and
 * not replied to, whatever the content.
 */
using System;
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoMessage : IMessage
    {
        private string mime;

        public PocoMessage() { }

        /// <summary>
        /// Replaces any earlier MIME text rather than appending to it.
        /// </summary>
        public void AddMime(string msg)
        {
            mime = msg;
        }

        #region IMessage Members

        public string Mime
        {
            get {  return mime; }
        }

        public bool MarkedRead
        {
            get { return true; }
        }

        public bool Forwarded
        {
            get { return false; }
        }

        public bool RepliedTo
        {
            get { return false; }
        }

        public event EventHandler<ImportEventArgs> MessageAddedEvent;
        #endregion
    }
}
