/*
 * Poco-named ContactInfo that adds nothing, so all its fields come from the base class.
 */
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoContactInfo : ContactInfo
    {
        public PocoContactInfo()
        {
        }
    }
}
