using System.Collections.Generic;
using System.IO;

namespace Valvalin.Common
{
    /// <summary>
    /// The sections of an INI file in their order, each with its "key=value" lines. Lines before
    /// the first section and lines without "=" are left out.
    /// </summary>
    public static class IniFile
    {
        public static List<KeyValuePair<string, Dictionary<string, string>>> ReadSections(string path)
        {
            List<KeyValuePair<string, Dictionary<string, string>>> sections = new List<KeyValuePair<string, Dictionary<string, string>>>();
            Dictionary<string, string> values = null;
            foreach (string line in File.ReadAllLines(path))
            {
                string entry = line.Trim();
                if (entry.StartsWith("[") && entry.EndsWith("]"))
                {
                    values = new Dictionary<string, string>(System.StringComparer.OrdinalIgnoreCase);
                    sections.Add(new KeyValuePair<string, Dictionary<string, string>>(entry.Substring(1, entry.Length - 2), values));
                }
                else if (values != null && entry.Contains("="))
                    values[entry.Substring(0, entry.IndexOf('=')).Trim()] = entry.Substring(entry.IndexOf('=') + 1).Trim();
            }
            return sections;
        }

        /// <summary>
        /// One T a section: each key sets the public field of that name (string, bool or number);
        /// other keys are left out.
        /// </summary>
        public static List<T> ReadRecords<T>(string path) where T : new()
        {
            List<T> records = new List<T>();
            foreach (KeyValuePair<string, Dictionary<string, string>> section in ReadSections(path))
            {
                T record = new T();
                foreach (KeyValuePair<string, string> value in section.Value)
                {
                    System.Reflection.FieldInfo field = typeof(T).GetField(value.Key);
                    if (field != null)
                        field.SetValue(record, System.Convert.ChangeType(value.Value, field.FieldType, System.Globalization.CultureInfo.InvariantCulture));
                }
                records.Add(record);
            }
            return records;
        }
    }
}
