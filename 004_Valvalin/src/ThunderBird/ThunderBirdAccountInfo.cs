/*
 * Thunderbird account record whose constructor presets the standard ports, POP3 110 and SMTP 25,
 * timeouts of 60 each, not-default, valid and an empty server name. accountIdentities starts as an
 * empty list.
 */
using System.Collections.Generic;
using Valvalin.Common;

namespace Valvalin.ThunderBird
{
    public class ThunderBirdAccountInfo : AccountInfo
    {
        public string accountName;
        public string accountServer;
        public bool isDefault;
        public bool isValid;
        public List<string> accountIdentities = new List<string>();

        public ThunderBirdAccountInfo()
        {
            POP3Port = 110;
            POP3Timout = 60;
            SMTPTimeout = 60;
            SMTPPort = 25;
            isDefault = false;
            isValid = true;
            accountServer = "";
        }
    }
}
