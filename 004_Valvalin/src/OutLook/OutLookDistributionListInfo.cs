/*
 * Plain holder of a list's names and items; ListItems starts empty, the name fields start null.
 */
using System.Collections.Specialized;

namespace Valvalin.OutLook
{
    public class OutLookDistributionListInfo
    {
        public string ListName;
        public string LowerCaseListName;
        public string ListNickName;
        public StringCollection ListItems = new StringCollection();
    }
}
