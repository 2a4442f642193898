/*
 * IMessage that holds one message's MIME text, set through SetMimeContent and empty until then.
 * Its status flags are fixed values.
 */
namespace Valvalin
{
    public class ThunderBirdMessage : IMessage
    {
        private string mime = string.Empty;

        public ThunderBirdMessage()
        {
        }

        public string Mime
        {
            get
            {
                return mime;
            }
        }
        public void SetMimeContent(string content)
        {
            mime = content;
        }

        /// <summary>
        /// Every message reports read, not forwarded and not replied to, whatever its MIME content
        /// says.
        /// </summary>
        public bool MarkedRead
        {
            get
            {
                return true;
            }
        }

        public bool Forwarded
        {
            get
            {
                return false;
            }
        }

        public bool RepliedTo
        {
            get
            {
                return false;
            }
        }
    }
}
