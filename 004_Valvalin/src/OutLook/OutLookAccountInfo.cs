/*
 * Sets the default ports, 110 for POP3 and 25 for SMTP, and a timeout of 60 for each.
 */
namespace Valvalin.OutLook
{
    using Valvalin.Common;

    public class OutLookAccountInfo : AccountInfo
    {
        public OutLookAccountInfo()
        {
            POP3Port = 110;
            POP3Timout = 60;
            SMTPTimeout = 60;
            SMTPPort = 25;
        }
    }
}
