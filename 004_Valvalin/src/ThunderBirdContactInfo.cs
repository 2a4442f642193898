/*
 * Thunderbird contact record that adds nothing to the members inherited from ContactInfo.
 */
using Valvalin.Common;

namespace Valvalin
{
    public class ThunderBirdContactInfo : ContactInfo
    {
        public ThunderBirdContactInfo()
        {
            
        }
    }
}
