/*
 * Walks the live list of a ThunderBirdDistLists by index and returns each element itself from
 * Current, not a wrapper.
 */
namespace Valvalin
{
    /// <summary>
    /// Walks the distribution lists of a ThunderBirdDistLists.
    /// </summary>
    public class ThunderBirdDistListsEnumerator : IDistListsEnumerator
    {
        private int index = -1;
        private ThunderBirdDistLists lists;

        public void SetCollection(ThunderBirdDistLists collection)
        {
            lists = collection;
        }

        public IDistList Current
        {
            get { return lists.ListCollection()[index]; }
        }

        public bool MoveNext()
        {
            // Count is read again on every call. On an empty list, -1 < -1 is false, so MoveNext
            // returns false at once.
            if (index < lists.ListCollection().Count - 1)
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
