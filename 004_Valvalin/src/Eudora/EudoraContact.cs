/*
 * Exposes a Eudora address-book entry through IContact by forwarding each property to a stored
 * EudoraContactInfo. Callers create the object, call SetContactInfo, then read properties. Each
 * getter reads the info object at the moment of access, so nothing is copied or cached here.
 * Reading any property before SetContactInfo throws a NullReferenceException because the info
 * field is still null.
 */
using Valvalin.Common;

namespace Valvalin.Eudora
{
    /// <summary>
    /// Adds no members to ContactInfo. SetContactInfo accepts only this type, so a plain
    /// ContactInfo cannot be passed to it.
    /// </summary>
    public class EudoraContactInfo : ContactInfo
    { }
    public class EudoraContact : IContact
    {
        /// <summary>
        /// Null until SetContactInfo is called; every property below dereferences it.
        /// </summary>
        EudoraContactInfo info;

        public EudoraContact()
        {
        }

        /// <summary>
        /// Replaces the held reference. Calling it again switches every property to the new info
        /// object, and passing null makes later reads throw.
        /// </summary>
        public void SetContactInfo(EudoraContactInfo contactInfo)
        {
            info = contactInfo;
        }

        /// <summary>
        /// Like every getter here, returns the info value unchanged, including null or empty
        /// strings. No trimming or defaulting is applied.
        /// </summary>
        public string Account
        {
            get
            {
                return info.Account;
            }
        }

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
        /// The property name matches the member on the info object it reads.
        /// </summary>
        public string AssistntsName
        {
            get
            {
                return info.AssistntsName;
            }
        }

        /// <summary>
        /// Dates such as Birthday and Anniversary are passed through as strings, with no parsing or
        /// format check here.
        /// </summary>
        public string Birthday
        {
            get
            {
                return info.Birthday;
            }
        }

        /// <summary>
        /// The business address parts (city, country, postal code, state, street, PO box) are read
        /// separately. None of them is joined into a full address here.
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

        /// <summary>
        /// Phone and fax numbers are returned as stored text, without normalisation.
        /// </summary>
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
        /// Company and CompanyMainPhone come from distinct info members; the main number is not
        /// taken from BusinessPhone.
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
        /// The three email slots are independent. An empty first slot does not cause the second or
        /// third to be used in its place.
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
        /// Not derived from FirstName or LastName here; it is whatever the info object holds.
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
        /// Home address parts mirror the business ones and are likewise returned one by one.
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
        /// Read from the info object, not computed from the name parts.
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
        /// No display name is composed from FirstName, MiddleName and LastName here; each is read
        /// alone.
        /// </summary>
        public string LastName
        {
            get
            {
                return info.LastName;
            }
        }

        /// <summary>
        /// Location and OfficeLocation are separate members of the info object.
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
        /// The third address set, Other*, follows the same pattern as the home and business sets.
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

        public string PrimaryPhone
        {
            get
            {
                return info.PrimaryPhone;
            }
        }

        /// <summary>
        /// A string as well; no numeric range is enforced here.
        /// </summary>
        public string Priority
        {
            get
            {
                return info.Priority;
            }
        }

        /// <summary>
        /// Returned as a string, not a bool; any flag meaning is left to the caller.
        /// </summary>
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
        /// RecordID and RecordKey are two separate values from the info object. Neither is
        /// generated or checked for uniqueness here.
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

        /// <summary>
        /// Like Priority and Private, a string passed through without mapping to any enumeration.
        /// </summary>
        public string Sensitivity
        {
            get
            {
                return info.Sensitivity;
            }
        }

        public string Spouse
        {
            get
            {
                return info.Spouse;
            }
        }

        /// <summary>
        /// The only property whose name differs from its source: MiddleName reads info.SecondName.
        /// Code that fills the info object must set SecondName for a middle name to appear.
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

        public string WebPage
        {
            get
            {
                return info.WebPage;
            }
        }

        /// <summary>
        /// The second business, home and other phone numbers are separate from the first ones, and
        /// none falls back to its counterpart.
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
        /// Returned in full; no length limit is applied here.
        /// </summary>
        public string Notes
        {
            get
            {
                return info.Notes;
            }
        }

        /// <summary>
        /// Last forwarded property. Like the rest, it throws if SetContactInfo was never called.
        /// </summary>
        public string OtherPhone2
        {
            get
            {
                return info.OtherPhone2;
            }
        }
    }
}
