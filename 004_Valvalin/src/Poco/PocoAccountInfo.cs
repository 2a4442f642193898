using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// Gives Poco accounts the same defaults as the other clients: POP3 on 110, SMTP on 25.
    /// </summary>
    public class PocoAccountInfo : AccountInfo
    {
        public PocoAccountInfo()
        {
            POP3Port = 110;
            SMTPPort = 25;
        }
    }
}
