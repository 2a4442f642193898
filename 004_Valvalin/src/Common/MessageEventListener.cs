/*
 * Callback base that receives each message's text and, separately, its read flag.
 */
namespace Valvalin.Common
{
    public abstract class MessageEventListener
    {
        public abstract void OnMessage(string msg);
        public abstract void SetReadFlag(bool flag);
    }
}
