using System;
using System.Collections.Generic;
using System.IO;
using Valvalin.Common;

namespace Valvalin
{
    /// <summary>
    /// The Thunderbird profile to read: the default profile of profiles.ini in Thunderbird's
    /// folder under the user's application data, or else its first profile. The paths stay null
    /// when there is no profiles.ini.
    /// </summary>
    public class ClientProfile
    {
        private string profilePath;

        public ClientProfile()
        {
            string thunderBirdPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Thunderbird");
            string iniPath = Path.Combine(thunderBirdPath, "profiles.ini");
            if (!File.Exists(iniPath))
                return;

            foreach (KeyValuePair<string, Dictionary<string, string>> section in IniFile.ReadSections(iniPath))
            {
                string path, isRelative, isDefault;
                if (!section.Value.TryGetValue("Path", out path))
                    continue;
                if (!section.Value.TryGetValue("IsRelative", out isRelative) || isRelative != "0")
                    path = Path.Combine(thunderBirdPath, path);
                if (profilePath == null || (section.Value.TryGetValue("Default", out isDefault) && isDefault == "1"))
                    profilePath = path;
            }
        }

        /// <summary>The profile folder, which holds prefs.js.</summary>
        public string ProfilePath
        {
            get { return profilePath; }
        }

        /// <summary>The profile's Mail folder: one folder per account, each holding mbox files.</summary>
        public string RootFolderPath
        {
            get { return profilePath == null ? null : Path.Combine(profilePath, "Mail"); }
        }

        /// <summary>The profile's personal address book (Mork).</summary>
        public string AddressBookPath
        {
            get { return profilePath == null ? null : Path.Combine(profilePath, "abook.mab"); }
        }
    }
}
