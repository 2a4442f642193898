// Stand-in for Outlook, which cannot be had here: the class that carries the ProgId
// "Outlook.Application", with only the members that this project's code calls, over a folder
// tree on disk. The folder named by the environment variable OUTLOOK_ROOT is the MAPI namespace:
// each directory in it is a store, each directory below a folder, each file an item. An item file
// holds "Name: value" lines (Class: Mail, Contact, DistList, Appointment, Task, Note, Journal or
// Post; To:, CC:, BCC: and Member: lines may repeat, each as "Name <address>"), then, for a mail,
// a blank line and the body. Collections count from 1, as Outlook's do. It knows nothing of its
// callers: they reach it by name.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Outlook
{
    [ProgId("Outlook.Application")]
    public class Application
    {
        public NameSpace GetNamespace(string type)
        {
            return new NameSpace(Environment.GetEnvironmentVariable("OUTLOOK_ROOT"));
        }
    }

    public class NameSpace
    {
        private readonly string root;

        internal NameSpace(string root) { this.root = root; }

        public Collection<Folder> Folders
        {
            get { return new Collection<Folder>(Folder.Children(root, "")); }
        }

        /// <summary>10 is Outlook's number for the contacts folder: the first store's "Contacts".</summary>
        public Folder GetDefaultFolder(int type)
        {
            Folder store = Folders[1];
            return type == 10 && store != null ? store.Folders.FirstOrDefault(f => f.Name == "Contacts") : null;
        }
    }

    public class Folder
    {
        private readonly string path;

        internal Folder(string path, string parentPath)
        {
            this.path = path;
            Name = System.IO.Path.GetFileName(path);
            FullFolderPath = parentPath + "\\" + Name;
        }

        internal string Name { get; private set; }
        public string FullFolderPath { get; private set; }

        internal static List<Folder> Children(string path, string fullPath)
        {
            if (string.IsNullOrEmpty(path) || !Directory.Exists(path))
                return new List<Folder>();
            return Directory.GetDirectories(path).OrderBy(d => d, StringComparer.Ordinal).Select(d => new Folder(d, fullPath == "" ? "\\" : fullPath)).ToList();
        }

        public Collection<Folder> Folders
        {
            get { return new Collection<Folder>(Children(path, FullFolderPath)); }
        }

        public Collection<Item> Items
        {
            get { return new Collection<Item>(Directory.GetFiles(path).OrderBy(f => f, StringComparer.Ordinal).Select(f => new Item(f)).ToList()); }
        }
    }

    /// <summary>A collection counted from 1; an index out of range gives null.</summary>
    public class Collection<T> : List<T> where T : class
    {
        internal Collection(List<T> items) : base(items) { }

        public new T this[int index]
        {
            get { return index >= 1 && index <= Count ? base[index - 1] : null; }
        }
    }

    public class Recipient
    {
        internal Recipient(string text, int type)
        {
            int open = text.LastIndexOf('<');
            Name = open < 0 ? text : text.Substring(0, open).Trim();
            Address = open < 0 ? text : text.Substring(open + 1).TrimEnd('>').Trim();
            Type = type;
        }

        public string Name { get; private set; }
        public string Address { get; private set; }
        public int Type { get; private set; }
    }

    /// <summary>A mail, contact or distribution list, read from its file.</summary>
    public class Item
    {
        private readonly List<KeyValuePair<string, string>> values = new List<KeyValuePair<string, string>>();
        private readonly string body = string.Empty;

        internal Item(string file)
        {
            string[] lines = File.ReadAllLines(file);
            int i = 0;
            for (; i < lines.Length && lines[i].Trim().Length > 0; i++)
            {
                int colon = lines[i].IndexOf(':');
                if (colon > 0)
                    values.Add(new KeyValuePair<string, string>(lines[i].Substring(0, colon).Trim(), lines[i].Substring(colon + 1).Trim()));
            }
            if (i < lines.Length)
                body = string.Join("\n", lines.Skip(i + 1));
        }

        private string Value(string name)
        {
            return values.Where(v => v.Key == name).Select(v => v.Value).FirstOrDefault() ?? string.Empty;
        }

        private IEnumerable<string> Values(string name)
        {
            return values.Where(v => v.Key == name).Select(v => v.Value);
        }

        /// <summary>Outlook's numbers for the kinds of item that a Class line names.</summary>
        private static readonly Dictionary<string, int> classes = new Dictionary<string, int>
        {
            { "Appointment", 26 }, { "Contact", 40 }, { "Journal", 42 }, { "Mail", 43 }, { "Note", 44 }, { "Post", 45 }, { "Task", 48 }, { "DistList", 69 }
        };

        /// <summary>Outlook's number for the kind the item's Class line names; 0 for a kind not known here.</summary>
        public int Class
        {
            get { int number; return classes.TryGetValue(Value("Class"), out number) ? number : 0; }
        }

        // Mail
        public string SenderName { get { return Value("SenderName"); } }
        public string SenderEmailAddress { get { return Value("SenderEmailAddress"); } }
        public string Subject { get { return Value("Subject"); } }
        public DateTime ReceivedTime { get { return DateTime.Parse(Value("ReceivedTime"), System.Globalization.CultureInfo.InvariantCulture); } }
        public bool UnRead { get { return Value("UnRead") == "true"; } }
        public string Body { get { return body; } }
        public string HTMLBody { get { return Value("BodyFormat") == "HTML" ? body : null; } }
        public string To { get { return string.Join("; ", Values("To").Select(t => new Recipient(t, 1).Name)); } }

        public Collection<Recipient> Recipients
        {
            get
            {
                return new Collection<Recipient>(Values("To").Select(t => new Recipient(t, 1))
                    .Concat(Values("CC").Select(t => new Recipient(t, 2)))
                    .Concat(Values("BCC").Select(t => new Recipient(t, 3))).ToList());
            }
        }

        // Contact
        public string FirstName { get { return Value("FirstName"); } }
        public string MiddleName { get { return Value("MiddleName"); } }
        public string Lastname { get { return Value("LastName"); } }
        public string Title { get { return Value("Title"); } }
        public string Email1Address { get { return Value("Email1Address"); } }
        public string Email1DisplayName { get { return Value("Email1DisplayName"); } }
        public string Email2Address { get { return Value("Email2Address"); } }
        public string Companies { get { return Value("Companies"); } }
        public string Department { get { return Value("Department"); } }
        public string BusinessAddressStreet { get { return Value("BusinessAddressStreet"); } }
        public string BusinessAddressCity { get { return Value("BusinessAddressCity"); } }
        public string BusinessAddressPostalCode { get { return Value("BusinessAddressPostalCode"); } }
        public string BusinessAddressCountry { get { return Value("BusinessAddressCountry"); } }
        public string BusinessTelephoneNumber { get { return Value("BusinessTelephoneNumber"); } }
        public string HomeAddressStreet { get { return Value("HomeAddressStreet"); } }
        public string HomeAddressCity { get { return Value("HomeAddressCity"); } }
        public string HomeAddressPostalCode { get { return Value("HomeAddressPostalCode"); } }
        public string HomeAddressCountry { get { return Value("HomeAddressCountry"); } }
        public string HomeTelephoneNumber { get { return Value("HomeTelephoneNumber"); } }
        public string MobileTelephoneNumber { get { return Value("MobileTelephoneNumber"); } }

        // Distribution list
        public string DLName { get { return Value("DLName"); } }
        public int MemberCount { get { return Values("Member").Count(); } }

        public Recipient GetMember(int index)
        {
            return new Recipient(Values("Member").ElementAt(index - 1), 1);
        }
    }
}
