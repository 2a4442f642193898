/*
 * Presents a distribution list through IDistList by reading each property from the
 * OutLookDistributionListInfo passed to SetOutLookDistributionInfo. That call must come before any
 * property is read, since info starts null and reading it would throw NullReferenceException.
 */
using System.Collections.Specialized;

namespace Valvalin.OutLook
{
    public class OutLookDistributionList : IDistList
    {
        private OutLookDistributionListInfo info;

        #region IDistList Members

        public OutLookDistributionList()
        {

        }

        public void SetOutLookDistributionInfo(OutLookDistributionListInfo outlookInfo)
        {
            // The info object is kept by reference, so later changes to it show through these
            // properties.
            info = outlookInfo;
        }

        public string ListName
        {
            get { return info.ListName; }
        }

        public string LowerCaseListName
        {
            get { return info.LowerCaseListName; }
        }

        public string ListNickName
        {
            get { return info.ListNickName; }
        }

        public StringCollection ListItems
        {
            get { return info.ListItems; }
        }

        public void SetListName(string name)
        {
        }

        public void SetListNickName(string name)
        {
        }

        public void SetListLowerCaseName(string name)
        {
        }

        public void AddListItem(string item)
        {
        }

        #endregion
    }
}
