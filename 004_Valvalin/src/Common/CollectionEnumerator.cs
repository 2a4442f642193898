using System.Collections;

namespace Valvalin.Common
{
    /// <summary>
    /// The walk over a list that the clients' enumerators share: SetCollection hands in the live
    /// list, MoveNext and Reset move through it, and each enumerator's Current wraps CurrentItem.
    /// </summary>
    public abstract class CollectionEnumerator
    {
        private int index = -1;
        private ArrayList collection = new ArrayList();

        public void SetCollection(ArrayList items)
        {
            collection = items;
        }

        protected object CurrentItem
        {
            get { return collection[index]; }
        }

        public bool MoveNext()
        {
            if (index < collection.Count - 1)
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
