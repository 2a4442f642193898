/*
 * Subclasses receive Outlook distribution lists one at a time through OnDistributionList.
 */
namespace Valvalin.OutLook
{
    public abstract class OutLookDistributionListEvent
    {
        public abstract void OnDistributionList(OutLookDistributionListInfo list);
    }
}
