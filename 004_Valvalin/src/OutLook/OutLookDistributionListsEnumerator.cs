/*
 * Collects distribution lists by handing itself to OutLookMigrator as the callback and storing
 * each list it is given, then steps over the stored lists with a cursor that starts before the
 * first item.
 */
using ManagedOffice;
using Valvalin.Common;
using System.Collections;

namespace Valvalin.OutLook
{
    public class OutLookDistributionListsEnumerator : OutLookDistributionListEvent, IDistListsEnumerator
    {

        private int index = -1;
        private ArrayList lists = new ArrayList();
        private OutLookMigrator migrator = new OutLookMigrator();

        #region IDistListsEnumerator Members

        /// <summary>
        /// Builds a new wrapper on every read; reading before MoveNext has returned true leaves
        /// index at -1, and ArrayList throws ArgumentOutOfRangeException.
        /// </summary>
        public IDistList Current
        {
            get 
            {
                OutLookDistributionList distList = new OutLookDistributionList();
                distList.SetOutLookDistributionInfo((OutLookDistributionListInfo)lists[index]);
                return distList; 
            }
        }

        /// <summary>
        /// With two lists, index goes from -1 to 0 to 1, and the third call returns false without
        /// moving.
        /// </summary>
        public bool MoveNext()
        {
            if (index < lists.Count - 1)
            {
                index++;
                return true;
            }
            return false;
        }

        public void Reset()
        {
            index = -1;
        }

        #endregion

        public void EnumDistributionLists(Application session)
        {
            migrator.MigrateDistributionLists(session, this);

        }

        #region DistributionList Event Members

        public override void OnDistributionList(OutLookDistributionListInfo list)
        {
            lists.Add(list);
        }

        #endregion


    }
}
