/*
 * Holds a message's MIME text and read flag as set by whoever builds it; until SetMime is called,
 * Mime is the empty string, and Forwarded and RepliedTo are always false.
 */
namespace Valvalin.OutLook
{
    /// <summary>
    /// A mail item as its MIME text, with its read flag.
    /// </summary>
    public class OutLookMessage : IMessage
    {
        private string mime = string.Empty;
        private bool read;

        public void SetMime(string content)
        {
            mime = content;
        }

        public void SetMessageRead(bool flag)
        {
            read = flag;
        }

        public string Mime
        {
            get { return mime; }
        }

        public bool MarkedRead
        {
            get { return read; }
        }

        public bool Forwarded
        {
            get { return false; }
        }

        public bool RepliedTo
        {
            get { return false; }
        }
    }
}
