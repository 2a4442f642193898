using System;
using System.IO;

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

            string path = null;
            bool isRelative = true, isDefault = false;
            foreach (string line in File.ReadAllLines(iniPath))
            {
                string entry = line.Trim();
                if (entry.StartsWith("["))
                {
                    if (path != null && (isDefault || profilePath == null))
                        profilePath = isRelative ? Path.Combine(thunderBirdPath, path) : path;
                    path = null;
                    isRelative = true;
                    isDefault = false;
                }
                else if (entry.StartsWith("Path="))
                    path = entry.Substring(5);
                else if (entry == "IsRelative=0")
                    isRelative = false;
                else if (entry == "Default=1")
                    isDefault = true;
            }
            if (path != null && (isDefault || profilePath == null))
                profilePath = isRelative ? Path.Combine(thunderBirdPath, path) : path;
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
