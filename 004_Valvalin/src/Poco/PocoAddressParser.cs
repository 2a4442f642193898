using System.Collections.Generic;
using Valvalin.Common;

namespace Valvalin.Poco
{
    /// <summary>
    /// Reads Poco's address book INI: one section a contact, whose keys are the names of
    /// ContactInfo's fields (FirstName, LastName, Email1Address, HomePhone, ...).
    /// </summary>
    public class PocoAddressParser
    {
        private string path;
        private List<PocoContactInfo> contacts = new List<PocoContactInfo>();

        public void SetPath(string iniFile)
        {
            path = iniFile;
        }

        public void ParseInI()
        {
            contacts = IniFile.ReadRecords<PocoContactInfo>(path);
        }

        public List<PocoContactInfo> GetContacts()
        {
            return contacts;
        }
    }
}
