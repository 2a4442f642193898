using System.Collections;

namespace Valvalin
{
    public class ThunderBirdMessagesEnumerator : IMessagesEnumerator
    {
        private int index = -1;
        private ArrayList messageCollection = new ArrayList();

        public void SetCollection(ArrayList collection)
        {
            messageCollection = collection;
        }

        public IMessage Current
        {
            get { return (IMessage)messageCollection[index]; }
        }

        public bool MoveNext()
        {
            if (index < messageCollection.Count - 1)
            {
                ++index;
                return true;
            }
            return false;
        }

        public void Reset()
        {
            index = -1;
        }
    }
}
