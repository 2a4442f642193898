using Valvalin.Common;

namespace Valvalin
{
    public class ThunderBirdMessagesEnumerator : CollectionEnumerator, IMessagesEnumerator
    {
        public IMessage Current
        {
            get { return (IMessage)CurrentItem; }
        }
    }
}
