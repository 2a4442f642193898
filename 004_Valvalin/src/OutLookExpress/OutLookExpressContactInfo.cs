using Valvalin.Common;

namespace Valvalin.OutLookExpress
{
    /// <summary>
    /// Contact record filled from the Windows Address Book; adds nothing to ContactInfo.
    /// </summary>
    public class OutLookExpressContactInfo : ContactInfo
    {
    }
}
