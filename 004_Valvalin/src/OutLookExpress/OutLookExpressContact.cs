/*
 * Presents an Outlook Express contact through IContact by reading each property from an
 * OutLookExpressContactInfo supplied after construction. The expected order is construct, call
 * SetContactInfo, then read. Values are fetched from the info object on every access, so later
 * changes to that object show through. Any property read while no info is set fails with a
 * NullReferenceException.
 */
namespace Valvalin.OutLookExpress
{
    public class OutLookExpressContact : IContact
    {
        /// <summary>
        /// Held by reference, not copied; stays null until SetContactInfo assigns it.
        /// </summary>
        private OutLookExpressContactInfo info;
        /// <summary>
        /// Default Initializes instance
        /// </summary>
        public OutLookExpressContact()
        { }
        /// <summary>
        /// Sets the Contact Info that is represebted buy this object
        /// </summary>
        /// <param name="contactInfo">OutLookExpressContactInfo passed in</param>
        public void SetContactInfo(OutLookExpressContactInfo contactInfo)
        {
            // No null check: a null argument is stored and only surfaces when a property is read.
            info = contactInfo;
        }

        /// <summary>
        /// Each getter returns the info value as is, so null and empty values reach the caller
        /// unchanged.
        /// </summary>
        public string Account
        {
            get
            {
                return info.Account;
            }
        }

        /// <summary>
        /// Kept as a string, the same as Birthday; no date parsing or validation happens here.
        /// </summary>
        public string Anniversary
        {
            get
            {
                return info.Anniversary;
            }
        }

        public string AssistantsPhone
        {
            get
            {
                return info.AssistantsPhone;
            }
        }

        /// <summary>
        /// Reads the info member of the same name; AssistantsPhone above is a separate value.
        /// </summary>
        public string AssistntsName
        {
            get
            {
                return info.AssistntsName;
            }
        }

        public string Birthday
        {
            get
            {
                return info.Birthday;
            }
        }

        /// <summary>
        /// Business address parts are exposed individually; no combined address string is built in
        /// this class.
        /// </summary>
        public string BusinessCity
        {
            get
            {
                return info.BusinessCity;
            }
        }

        public string BusinessCountry
        {
            get
            {
                return info.BusinessCountry;
            }
        }

        /// <summary>
        /// Fax and phone values are plain text with no formatting applied.
        /// </summary>
        public string BusinessFax
        {
            get
            {
                return info.BusinessFax;
            }
        }

        public string BusinessPostalCode
        {
            get
            {
                return info.BusinessPostalCode;
            }
        }

        public string BusinessState
        {
            get
            {
                return info.BusinessState;
            }
        }

        public string BusinessStreet
        {
            get
            {
                return info.BusinessStreet;
            }
        }

        public string BusinessAddressPOBox
        {
            get 
            { 
                return info.BusinessAddressPOBox; 
            }
        }

        public string BusinessPhone
        {
            get
            {
                return info.BusinessPhone;
            }
        }

        public string Callback
        {
            get
            {
                return info.Callback;
            }
        }

        public string CarPhone
        {
            get
            {
                return info.CarPhone;
            }
        }

        public string Children
        {
            get
            {
                return info.Children;
            }
        }

        /// <summary>
        /// Company name only; Department and JobTitle are separate members.
        /// </summary>
        public string Company
        {
            get
            {
                return info.Company;
            }
        }

        public string CompanyMainPhone
        {
            get
            {
                return info.CompanyMainPhone;
            }
        }

        public string Department
        {
            get
            {
                return info.Department;
            }
        }

        /// <summary>
        /// First of three independent email slots; an empty slot is not filled from another.
        /// </summary>
        public string Email1Address
        {
            get
            {
                return info.Email1Address;
            }
        }

        public string Email2Address
        {
            get
            {
               return info.Email2Address;
            }
        }

        public string Email3Address
        {
            get
            {
               return info.Email3Address;
            }
        }

        /// <summary>
        /// Taken straight from the info object, not built from the first and last name.
        /// </summary>
        public string EmailDisplayName
        {
            get 
            { 
                return info.EmailDisplayName; 
            }
        }

        public string FirstName
        {
            get
            {
                return info.FirstName;
            }
        }

        public string Gender
        {
            get 
            { 
                return info.Gender; 
            }
        }

        /// <summary>
        /// Forwarded under the same name as the info member it reads.
        /// </summary>
        public string GovernmantIDNumner
        {
            get
            {
               return info.GovernmantIDNumner;
            }
        }

        public string Hobby
        {
            get
            {
                return info.Hobby;
            }
        }

        /// <summary>
        /// Home address members follow the same one-field-per-property pattern as the business
        /// ones.
        /// </summary>
        public string HomeAddressPOBox
        {
            get
            {
                return info.HomeAddressPOBox;
            }
        }

        public string HomeCity
        {
            get
            {
                return info.HomeCity;
            }
        }

        public string HomeCountry
        {
            get
            {
                return info.HomeCountry;
            }
        }

        public string HomeFax
        {
            get
            {
               return info.HomeFax;
            }
        }

        public string HomePhone
        {
            get
            {
                return info.HomePhone;
            }
        }

        public string HomePostalCode
        {
            get 
            { 
                return info.HomePostalCode; 
            }
        }

        public string HomeState
        {
            get
            {
               return info.HomeState;
            }
        }

        public string HomeStreet
        {
            get
            {
               return info.HomeStreet;
            }
        }

        /// <summary>
        /// Stored value, not derived from FirstName or LastName.
        /// </summary>
        public string Initials
        {
            get
            {
               return info.Initials;
            }
        }

        public string ISDN
        {
            get
            {
               return info.ISDN;
            }
        }

        public string JobTitle
        {
            get
            {
                return info.JobTitle;
            }
        }

        public string Keywords
        {
            get
            {
                return info.Keywords;
            }
        }

        public string Language
        {
            get
            {
               return info.Language;
            }
        }

        /// <summary>
        /// FirstName, MiddleName and LastName are never joined here; callers compose a full name
        /// themselves.
        /// </summary>
        public string LastName
        {
            get
            {
               return info.LastName;
            }
        }

        /// <summary>
        /// Location differs from OfficeLocation; each reads its own info member.
        /// </summary>
        public string Location
        {
            get
            {
               return info.Location;
            }
        }

        public string ManagersName
        {
            get
            {
                return info.ManagersName;
            }
        }

        /// <summary>
        /// Mobile, pager, car and radio numbers each map to their own info member.
        /// </summary>
        public string MobilePhone
        {
            get
            {
               return info.MobilePhone;
            }
        }

        public string OfficeLocation
        {
            get
            {
               return info.OfficeLocation;
            }
        }

        public string OrganizationIDNumber
        {
            get
            {
               return info.OrganizationIDNumber;
            }
        }

        /// <summary>
        /// Start of the Other* address set, the third address alongside home and business.
        /// </summary>
        public string OtherAddressPOBox
        {
            get
            {
               return info.OtherAddressPOBox;
            }
        }

        public string OtherCity
        {
            get
            {
                return info.OtherCity;
            }
        }

        public string OtherCountry
        {
            get
            {
               return info.OtherCountry;
            }
        }

        public string OtherPhone
        {
            get
            {
                return info.OtherPhone;
            }
        }

        public string OtherPostalCode
        {
            get
            {
               return info.OtherPostalCode;
            }
        }

        public string OtherState
        {
            get
            {
               return info.OtherState;
            }
        }

        public string OtherStreet
        {
            get
            {
                return info.OtherStreet;
            }
        }

        public string Pager
        {
            get
            {
               return info.Pager;
            }
        }

        /// <summary>
        /// Not chosen from the other numbers; it is its own stored value.
        /// </summary>
        public string PrimaryPhone
        {
            get
            {
               return info.PrimaryPhone;
            }
        }

        /// <summary>
        /// Priority, Private and Sensitivity are strings, passed through without mapping to
        /// numbers, flags or enumerations.
        /// </summary>
        public string Priority
        {
            get
            {
               return info.Priority;
            }
        }

        public string Private
        {
            get
            {
                return info.Private;
            }
        }

        public string Profession
        {
            get
            {
               return info.Profession;
            }
        }

        public string RadioPhone
        {
            get
            {
               return info.RadioPhone;
            }
        }

        public string ReferredBy
        {
            get
            {
               return info.ReferredBy;
            }
        }

        /// <summary>
        /// RecordID and RecordKey are distinct info members; this class neither creates nor checks
        /// them.
        /// </summary>
        public string RecordID
        {
            get
            {
               return info.RecordID;
            }
        }

        public string RecordKey
        {
            get
            {
                return info.RecordKey;
            }
        }

        public string Sensitivity
        {
            get
            {
               return info.Sensitivity;
            }
        }

        /// <summary>
        /// Family fields such as Spouse and Children are free text passed through unchanged.
        /// </summary>
        public string Spouse
        {
            get
            {
               return info.Spouse;
            }
        }

        /// <summary>
        /// Reads info.SecondName, the one property whose source member has a different name.
        /// Populate SecondName on the info object to get a middle name here.
        /// </summary>
        public string MiddleName
        {
            get
            {
               return info.SecondName;
            }
        }

        public string Suffix
        {
            get
            {
               return info.Suffix;
            }
        }

        public string Telex
        {
            get
            {
               return info.Telex;
            }
        }

        public string Title
        {
            get
            {
               return info.Title;
            }
        }

        public string TTYTDDPhone
        {
            get
            {
               return info.TTYTDDPhone;
            }
        }

        /// <summary>
        /// Returned as stored; no URL check is made.
        /// </summary>
        public string WebPage
        {
            get
            {
               return info.WebPage;
            }
        }

        /// <summary>
        /// The second phone numbers for business, home and other are separate fields and do not
        /// fall back to the first ones.
        /// </summary>
        public string BusinessPhone2
        {
            get
            {
                return info.BusinessPhone2;
            }
        }

        public string HomePhone2
        {
            get
            {
                return info.HomePhone2;
            }
        }

        public string Nickname
        {
            get
            {
                return info.Nickname;
            }
        }

        /// <summary>
        /// Returned whole; nothing is truncated or trimmed.
        /// </summary>
        public string Notes
        {
            get
            {
               return info.Notes;
            }
        }

        public string OtherPhone2
        {
            get
            {

                // The final getter; like every other one, it dereferences info without a null
                // check.
                return info.OtherPhone2;
            }
        }
    }
}
