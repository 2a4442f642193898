using System.Collections;
using Microsoft.Win32;

namespace Valvalin
{
    /// <summary>
    /// Reads the values of a key under HKEY_CURRENT_USER into one table of value name to value;
    /// with READ_SUB_KEYS, the values of each of its subkeys instead, a later subkey's value
    /// replacing an earlier one of the same name. A missing key gives an empty table.
    /// </summary>
    public class AccountsRegistryReader
    {
        public enum subKeyState
        {
            READ_KEY,
            READ_SUB_KEYS
        }

        private string keyPath;
        private subKeyState state;
        private Hashtable registryInfo = new Hashtable();

        public AccountsRegistryReader(string keyPath, subKeyState state)
        {
            this.keyPath = keyPath;
            this.state = state;
        }

        public void ReadRegistryKey()
        {
            registryInfo = new Hashtable();
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(keyPath))
            {
                if (key == null)
                    return;
                if (state == subKeyState.READ_KEY)
                    ReadValues(key);
                else
                    foreach (string name in key.GetSubKeyNames())
                        using (RegistryKey subKey = key.OpenSubKey(name))
                            ReadValues(subKey);
            }
        }

        private void ReadValues(RegistryKey key)
        {
            foreach (string name in key.GetValueNames())
                registryInfo[name] = key.GetValue(name);
        }

        public Hashtable GetRegistryInfo()
        {
            return registryInfo;
        }
    }
}
