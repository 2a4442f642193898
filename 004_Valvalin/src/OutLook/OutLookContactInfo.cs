/*
 * Outlook contact record that inherits every ContactInfo field, adding nothing.
 */
using Valvalin.Common;

namespace Valvalin.OutLook
{
    public class OutLookContactInfo : ContactInfo
    {
        public OutLookContactInfo()
        {
        }
    }
}
