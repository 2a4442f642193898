/*
 * Plain record of one found Outlook folder: its display name, session and item count.
 */
using ManagedOffice;

namespace Valvalin.OutLook
{
    public class OutLookFolderInfo
    {
        public MAPIFolder folder = null;
        public string name = null;
        public Application session = null;
        public int itemCount = 0;
    }
}
