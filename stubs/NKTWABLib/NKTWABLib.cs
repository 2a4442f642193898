// Stand-in for the Windows Address Book COM library, which no registry serves: only the members
// that this project's code calls, over a plain address-book file named by the environment
// variable NKTWAB_FILE. Each "[folder name]" line starts a contact in that folder, and its
// "Property=value" lines (FirstName=, Email1Address=, HomeTelephoneNumber=, ...) fill it. The
// root folder's folders are the folder names in their first order (with no contacts, one empty
// contacts folder); collections count from 1, and an index past the end gives null.
using System;
using System.Collections.Generic;
using System.IO;

namespace NKTWABLib
{
    public interface NKTWAB
    {
        Folder RootFolder { get; }
    }

    public class NKTWABClass : NKTWAB
    {
        public Folder RootFolder
        {
            get
            {
                Folder root = new Folder();
                root.Folders.Add(new Folder());     // the contacts folder, always there; the file's first folder name names it
                string file = Environment.GetEnvironmentVariable("NKTWAB_FILE");
                if (string.IsNullOrEmpty(file) || !File.Exists(file))
                    return root;
                Contact contact = null;
                foreach (string line in File.ReadAllLines(file))
                {
                    string entry = line.Trim();
                    if (entry.StartsWith("[") && entry.EndsWith("]"))
                    {
                        string name = entry.Substring(1, entry.Length - 2);
                        Folder folder = root.Folders.Find(name) ?? root.Folders.Find(null);
                        if (folder == null)
                            root.Folders.Add(folder = new Folder());
                        folder.Name = name;
                        folder.Contacts.Add(contact = new Contact());
                    }
                    else if (contact != null && entry.Contains("="))
                        contact.Values[entry.Substring(0, entry.IndexOf('=')).Trim()] = entry.Substring(entry.IndexOf('=') + 1).Trim();
                }
                return root;
            }
        }
    }

    public class Folder
    {
        private readonly Folders folders = new Folders();
        private readonly IContacts contacts = new IContacts();

        internal string Name;
        public Folders Folders { get { return folders; } }
        public IContacts Contacts { get { return contacts; } }
    }

    /// <summary>Counts from 1.</summary>
    public class Folders : List<Folder>
    {
        public new Folder this[int index]
        {
            get { return index >= 1 && index <= Count ? base[index - 1] : null; }
        }

        internal Folder Find(string name)
        {
            return base.Find(f => f.Name == name);
        }
    }

    /// <summary>Counts from 1.</summary>
    public class IContacts : List<IContact>
    {
        public new IContact this[int index]
        {
            get { return index >= 1 && index <= Count ? base[index - 1] : null; }
        }
    }

    public interface IContact
    {
        string BusinessAddressCity { get; }
        string BusinessAddressCountry { get; }
        string BusinessAddressPostalCode { get; }
        string BusinessAddressState { get; }
        string BusinessAddressStreet { get; }
        string BusinessFaxNumber { get; }
        string BusinessTelephoneNumber { get; }
        string CompanyName { get; }
        string Email1Address { get; }
        string Email2Address { get; }
        string Email3Address { get; }
        string DisplayName { get; }
        string FirstName { get; }
        string LastName { get; }
        string MiddleName { get; }
        string HomeAddressCity { get; }
        string HomeAddressCountry { get; }
        string HomeFaxNumber { get; }
        string HomeTelephoneNumber { get; }
        string HomeAddressPostalCode { get; }
        string HomeAddressState { get; }
        string HomeAddressStreet { get; }
        string JobTitle { get; }
        string MobileTelephoneNumber { get; }
        string PagerTelephoneNumber { get; }
        string Title { get; }
        string BusinessDepartment { get; }
    }

    /// <summary>A contact's properties by name; one that is not in the file is empty.</summary>
    internal class Contact : IContact
    {
        internal readonly Dictionary<string, string> Values = new Dictionary<string, string>();

        private string Value(string name)
        {
            string value;
            return Values.TryGetValue(name, out value) ? value : string.Empty;
        }

        public string BusinessAddressCity { get { return Value("BusinessAddressCity"); } }
        public string BusinessAddressCountry { get { return Value("BusinessAddressCountry"); } }
        public string BusinessAddressPostalCode { get { return Value("BusinessAddressPostalCode"); } }
        public string BusinessAddressState { get { return Value("BusinessAddressState"); } }
        public string BusinessAddressStreet { get { return Value("BusinessAddressStreet"); } }
        public string BusinessFaxNumber { get { return Value("BusinessFaxNumber"); } }
        public string BusinessTelephoneNumber { get { return Value("BusinessTelephoneNumber"); } }
        public string CompanyName { get { return Value("CompanyName"); } }
        public string Email1Address { get { return Value("Email1Address"); } }
        public string Email2Address { get { return Value("Email2Address"); } }
        public string Email3Address { get { return Value("Email3Address"); } }
        public string DisplayName { get { return Value("DisplayName"); } }
        public string FirstName { get { return Value("FirstName"); } }
        public string LastName { get { return Value("LastName"); } }
        public string MiddleName { get { return Value("MiddleName"); } }
        public string HomeAddressCity { get { return Value("HomeAddressCity"); } }
        public string HomeAddressCountry { get { return Value("HomeAddressCountry"); } }
        public string HomeFaxNumber { get { return Value("HomeFaxNumber"); } }
        public string HomeTelephoneNumber { get { return Value("HomeTelephoneNumber"); } }
        public string HomeAddressPostalCode { get { return Value("HomeAddressPostalCode"); } }
        public string HomeAddressState { get { return Value("HomeAddressState"); } }
        public string HomeAddressStreet { get { return Value("HomeAddressStreet"); } }
        public string JobTitle { get { return Value("JobTitle"); } }
        public string MobileTelephoneNumber { get { return Value("MobileTelephoneNumber"); } }
        public string PagerTelephoneNumber { get { return Value("PagerTelephoneNumber"); } }
        public string Title { get { return Value("Title"); } }
        public string BusinessDepartment { get { return Value("BusinessDepartment"); } }
    }
}
