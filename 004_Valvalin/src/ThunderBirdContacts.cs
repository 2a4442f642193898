/*
 * Reads an address book file in Mork format, reshapes its text through MABFormat, parses it with
 * IndexdParser into a Database of tables, rows and cells, and turns each qualifying row into a
 * ThunderBirdContactInfo held in an in-memory list. ParseAddressBook must run first, because
 * FindContact, GetContact, ContactsCollection and the enumerator only see the list it fills. A
 * second ParseAddressBook call appends to the same list rather than replacing it. Lookups match
 * RecordID without regard to letter case and return the first hit.
 */
using System.Collections.Generic;
using System.IO;

namespace Valvalin
{
	public class ThunderBirdContacts:IContacts
	{
		/// <summary>
		/// Raw text of the most recently read file, set only by GetAddressBookContent.
		/// </summary>
		private string addressBookContent;
		private Database db;
		/// <summary>
		/// Filled only by BuildContacts, in table order and then row order, and handed out as is by
		/// ContactsCollection.
		/// </summary>
		private List<ThunderBirdContactInfo> contacts = new List<ThunderBirdContactInfo>();
		/// <summary>
		/// One parser instance serves every ParseAddressBook call on this object.
		/// </summary>
		private IndexdParser parser = new IndexdParser();

		public ThunderBirdContacts()
		{	
		}
		/// <summary>
		/// Returns the live list, so changes made by the caller show up in later lookups and
		/// enumerations.
		/// </summary>
		public List<ThunderBirdContactInfo> ContactsCollection()
		{
			return contacts;
		}
		/// <summary>
		/// Compares upper-cased strings, so "a1" matches a RecordID of "A1"; a null contactId
		/// throws NullReferenceException at ToUpper.
		/// </summary>
		public bool FindContact(string contactId)
		{
			foreach (ThunderBirdContactInfo c in contacts){
				if (c.RecordID.ToString().ToUpper() == contactId.ToUpper())
				    return true;
			}
			return false;
		}
		/// <summary>
		/// Same matching rule as FindContact, but returns the first matching contact, or null when
		/// none matches or the list is empty.
		/// </summary>
		public ThunderBirdContactInfo GetContact(string id)
		{
			ThunderBirdContactInfo contact = null;
			foreach(ThunderBirdContactInfo c in contacts) {
				if (c.RecordID.ToString().ToUpper() == id.ToUpper()) {
					contact = c;
					return contact;
				}
			}
			return contact;
		}
		/// <summary>
		/// Order matters: the file text is read, reshaped by MABFormat, parsed, and only then is
		/// the parser's Database walked to build contacts.
		/// </summary>
		public void ParseAddressBook(string aBookPath)
		{
			string fileContents = GetAddressBookContent(aBookPath);
			MABFormat formatted = new MABFormat(fileContents);
			parser.ParseMorkFormatContents(formatted.AddressBookFormattedContents);
			db = parser.ThunderBirdDB;
			BuildContacts(db);
		}
		/// <summary>
		/// The enumerator is bound to this instance, so it walks whatever ParseAddressBook has put
		/// in the list so far.
		/// </summary>
		public IContactsEnumerator GetEnumerator()
		{
			ThunderBirdContactsEnumerator en = new ThunderBirdContactsEnumerator();
			en.SetCollection(this);
			return en;
		}
		private string GetAddressBookContent(string AddressBookPath)
		{
			try {
				// The using block disposes the reader even when ReadToEnd throws; an IOException
				// is passed on to the caller and the field keeps its old text.
				using (StreamReader streamReader=new StreamReader(AddressBookPath)) {
			        this.addressBookContent = streamReader.ReadToEnd();
				}
			} catch (IOException e){
				throw e;
			}
			return this.addressBookContent;
		}
		private void BuildContacts(Database db)
		{
			List<Table> tables = db.Tables;
			foreach (Table t in tables) {
				// Tables whose scope contains ":deleted" are skipped whole, so none of their rows
				// become contacts.
				if (t.Scope.Contains(":deleted")) continue;
				List<Row> rows = t.GetRows;
				foreach (Row r in rows) {
					// Only rows whose Scope is exactly "None" (case-sensitive) become contacts;
					// rows with any other scope are ignored.
					if (r.Scope == "None") {
						ThunderBirdContactInfo c = new ThunderBirdContactInfo();
						List<Cell> cells = r.GetCells;
						GetContactInfo(r,c,cells);
						contacts.Add(c);
					}
				}
			}
		}
		private void GetContactInfo(Row row, ThunderBirdContactInfo contact, List<Cell> cells)
		{
			// The else-if chain gives each cell at most one field, and unknown columns are
			// ignored. If two cells share a column, the later one wins. For example, cells
			// FirstName " Ann " and PrimaryEmail "a@x" give FirstName "Ann" and Email1Address
			// "a@x".
			foreach (Cell c in cells) {
				// RecordID is set inside the loop, so a row with no cells yields a contact whose
				// RecordID is never assigned.
				contact.RecordID=row.ID.Trim();
				// Personal Information
				if(IsFirstNameColumn(c)) SetFirstName(contact, c);
				else if(IsLastNameColumn(c)) SetLastName(contact,c);
					// Business Information
				else if(IsCompanyColumn(c)) SetCompany(contact,c);
				else if(IsDepartmentColumn(c)) SetDepartment(contact,c);
				else if(IsBusinessStreetColumn(c)) SetBusinessStreet(contact,c);
				else if(IsWorkCityColumn(c)) SetBusinessCity(contact,c);
				else if(IsWorkStateColumn(c)) SetBusinessState(contact,c);
				else if(IsWorkZipCodeColumn(c)) SetBusinessZip(contact,c);
				else if(IsWorkCountryColumn(c)) SetBusinessCountry(contact,c);
				else if(IsWorkPhoneColumn(c)) SetBusinessPhone(contact,c);
				else if(IsFaxNumberColumn(c)) SetBusinessFax(contact,c);
					// Home Information
				else if(IsHomeAddressColumn(c)) SetHomeStreet(contact,c);
				else if(IsHomeCityColumn(c)) SetHomeCity(contact,c);
				else if(IsHomeStateColumn(c)) SetHomeState(contact,c);
				else if(IsHomeZipCodeColumn(c)) SetHomeZip(contact,c);
				else if(IsHomeCountryColumn(c)) SetHomeCountry(contact,c);
				else if(IsHomePhoneColumn(c)) SetHomePhone(contact,c);
					// E-Mail
				else if(IsEmailDisplayColumn(c)) SetDisplayAsName(contact,c);
				else if(IsPrimaryEmailColumn(c)) SetEmailAddress(contact,c);
					// Other
				else if(IsSpouseNameColumn(c)) SetSpouse(contact,c);
				else if(IsWebPageColumn(c)) SetWebPage(contact,c);
				else if(IsRecordKeyColumn(c)) SetRecordKey(contact,c);
			}
		}
		/// <summary>
		/// Each setter copies the cell's Atom with surrounding whitespace removed into one contact
		/// field; a null Atom would throw at Trim.
		/// </summary>
		private	void SetRecordKey(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.RecordKey=cell.Atom.Trim();
		}
		private	void SetWebPage(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.WebPage=cell.Atom.Trim();
		}
		private	void SetSpouse(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.Spouse=cell.Atom.Trim();
		}
		private void SetEmailAddress(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.Email1Address=cell.Atom.Trim();
		}
		private void SetDisplayAsName(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.EmailDisplayName=cell.Atom.Trim();
		}
		private void SetHomePhone(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.HomePhone=cell.Atom.Trim();
		}
		private void SetHomeCountry(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.HomeCountry=cell.Atom.Trim();
		}
		private void SetHomeZip(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.HomePostalCode=cell.Atom.Trim();
		}
		private void SetHomeState(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.HomeState=cell.Atom.Trim();
		}
		private	void SetHomeCity(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.HomeCity=cell.Atom.Trim();
		}
		private void SetHomeStreet(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.HomeStreet=cell.Atom.Trim();
		}
		private	void SetBusinessFax(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessFax=cell.Atom.Trim();
		}
		private	void SetBusinessPhone(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessPhone=cell.Atom.Trim();
		}
		private	void SetBusinessCountry(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessCountry=cell.Atom.Trim();
		}
		private	void SetBusinessZip(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessPostalCode=cell.Atom.Trim();
		}
		private	void SetBusinessState(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessState=cell.Atom.Trim();
		}
		private	void SetBusinessCity(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessCity=cell.Atom.Trim();
		}
		private	void SetBusinessStreet(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.BusinessStreet=cell.Atom.Trim();
		}
		private	void SetDepartment(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.Department=cell.Atom.Trim();
		}
		private	void SetCompany(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.Company=cell.Atom.Trim();
		}
		/// <summary>
		/// Each column test is an exact, case-sensitive comparison against the cell's Column name,
		/// so "recordkey" would not match.
		/// </summary>
		private	bool IsRecordKeyColumn(Cell cell)
		{
			return cell.Column == "RecordKey";
		}
		private	bool IsWebPageColumn(Cell cell)
		{
			// Only "WebPage1" is read; other web page columns fall through the chain unused.
			return cell.Column == "WebPage1";
		}
		private	bool IsSpouseNameColumn(Cell cell)
		{
			return cell.Column == "SpouseName";
		}
		private	bool IsPrimaryEmailColumn(Cell cell)
		{
			return cell.Column == "PrimaryEmail";
		}
		/// <summary>
		/// The "DisplayName" column fills EmailDisplayName, not a name field.
		/// </summary>
		private	bool IsEmailDisplayColumn(Cell cell)
		{
			return cell.Column == "DisplayName";
		}
		private	bool IsHomePhoneColumn(Cell cell)
		{
			return cell.Column == "HomePhone";
		}
		private	bool IsHomeCountryColumn(Cell cell)
		{
			return cell.Column == "HomeCountry";
		}
		private	bool IsHomeZipCodeColumn(Cell cell)
		{
			return cell.Column == "HomeZipCode";
		}
		private	bool IsHomeStateColumn(Cell cell)
		{
			return cell.Column == "HomeState";
		}
		private bool IsHomeCityColumn(Cell cell)
		{
			return cell.Column == "HomeCity";
		}
		private bool IsHomeAddressColumn(Cell cell)
		{
			// "HomeAddress" fills HomeStreet, just as "WorkAddress" fills BusinessStreet.
			return cell.Column == "HomeAddress";
		}
		private bool IsFaxNumberColumn(Cell cell)
		{
			return cell.Column == "FaxNumber";
		}
		private bool IsWorkPhoneColumn(Cell cell)
		{
			return cell.Column == "WorkPhone";
		}
		private bool IsWorkCountryColumn(Cell cell)
		{
			return cell.Column == "WorkCountry";
		}
		private bool IsWorkZipCodeColumn(Cell cell)
		{
			return cell.Column == "WorkZipCode";
		}
		private bool IsWorkStateColumn(Cell cell)
		{
			return cell.Column == "WorkState";
		}
		private bool IsWorkCityColumn(Cell cell)
		{
			return cell.Column == "WorkCity";
		}
		/// <summary>
		/// Despite the Business prefix, the column matched here is "WorkAddress", in line with the
		/// other Work columns feeding Business fields.
		/// </summary>
		private bool IsBusinessStreetColumn(Cell cell)
		{
			return cell.Column == "WorkAddress";
		}
		private	bool IsDepartmentColumn(Cell cell)
		{
			return cell.Column == "Department";
		}
		private	bool IsCompanyColumn(Cell cell)
		{
			return cell.Column == "Company";
		}
		private	void SetLastName(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.LastName=cell.Atom.Trim();
		}
		private	void SetFirstName(ThunderBirdContactInfo contact,Cell cell)
		{
			contact.FirstName=cell.Atom.Trim();
		}
		/// <summary>
		/// First and last name are the first two tests in GetContactInfo's chain, ahead of all
		/// business and home columns.
		/// </summary>
		private	bool IsFirstNameColumn(Cell cell)
		{
			return cell.Column == "FirstName";
		}
		private bool IsLastNameColumn(Cell cell)
		{
			return cell.Column == "LastName";
		}
	}
}
