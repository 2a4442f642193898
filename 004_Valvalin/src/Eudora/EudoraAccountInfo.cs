/*
 * Eudora account record whose constructor raises POP3Port from the base default of 0 to 110.
 */
using Valvalin.Common;

namespace Valvalin.Eudora
{
    /// <summary>
    /// EudoraAccountInfo
    /// </summary>
    public class EudoraAccountInfo : AccountInfo
    {
        public EudoraAccountInfo()
        {
            POP3Port = 110;
            POP3Timout = 60;
            SMTPTimeout = 60;
            SMTPPort = 25;
        }
    }
}
