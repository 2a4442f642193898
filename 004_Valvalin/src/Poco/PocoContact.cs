/*
 * Exposes one parsed Poco address-book entry through the IContact interface. SetContactInfo
 * attaches a PocoContactInfo. Every property then returns the field of the same name from it
 * unchanged, except MiddleName, which reads SecondName. No parsing, trimming or defaulting happens
 * here, so values look exactly as they are stored in the info object. SetContactInfo must be
 * called before any property is read, because each getter dereferences the stored info.
 */
using Valvalin.Common;

namespace Valvalin.Poco
{
    public class PocoContact : IContact
    {
        /// <summary>
        /// Held by reference, not copied. PocoContactInfo is a class, so later changes to the same
        /// object show through these properties.
        /// </summary>
        private PocoContactInfo info;
        public PocoContact()
        {
        }
        /// <summary>
        /// Can be called again to point this wrapper at another entry. Nothing checks for null
        /// here, so a null argument only fails later, on the first property read.
        /// </summary>
        public void SetContactInfo(PocoContactInfo contactInfo)
        {
            info = contactInfo;
        }
        #region IContact Members

        public string Account
        {
            get { return info.Account; }
        }

        /// <summary>
        /// Anniversary and Birthday are plain strings here, and the stored text comes back without
        /// any date parsing.
        /// </summary>
        public string Anniversary
        {
            get {return info.Anniversary; }
        }

        public string AssistantsPhone
        {
            get { return info.AssistantsPhone; }
        }

        /// <summary>
        /// AssistntsName and GovernmantIDNumner keep the exact spelling of the ContactInfo fields
        /// they read.
        /// </summary>
        public string AssistntsName
        {
            get { return info.AssistntsName; }
        }

        public string Birthday
        {
            get { return info.Birthday; }
        }

        /// <summary>
        /// The Business address fields, from here through BusinessAddressPOBox, are separate
        /// strings. No combined address is built, so a caller that wants one must join them itself.
        /// </summary>
        public string BusinessCity
        {
            get { return info.BusinessCity; }
        }

        public string BusinessCountry
        {
            get { return info.BusinessCountry; }
        }

        public string BusinessFax
        {
            get { return info.BusinessFax; }
        }

        public string BusinessPostalCode
        {
            get { return info.BusinessPostalCode; }
        }

        public string BusinessState
        {
            get { return info.BusinessState; }
        }

        public string BusinessStreet
        {
            get { return info.BusinessStreet; }
        }

        public string BusinessAddressPOBox
        {
            get { return info.BusinessAddressPOBox; }
        }

        /// <summary>
        /// Phone and fax properties return numbers as stored text, with no normalizing of their
        /// format.
        /// </summary>
        public string BusinessPhone
        {
            get { return info.BusinessPhone; }
        }

        public string Callback
        {
            get { return info.Callback; }
        }

        public string CarPhone
        {
            get { return info.CarPhone; }
        }

        public string Children
        {
            get { return info.Children; }
        }

        public string Company
        {
            get { return info.Company; }
        }

        public string CompanyMainPhone
        {
            get { return info.CompanyMainPhone; }
        }

        public string Department
        {
            get { return info.Department; }
        }

        /// <summary>
        /// The three email slots are independent. Each returns whatever ContactInfo holds for that
        /// slot, without collapsing or reordering.
        /// </summary>
        public string Email1Address
        {
            get { return info.Email1Address; }
        }

        public string Email2Address
        {
            get { return info.Email2Address; }
        }

        public string Email3Address
        {
            get { return info.Email3Address; }
        }

        public string EmailDisplayName
        {
            get { return info.EmailDisplayName; }
        }

        public string FirstName
        {
            get { return info.FirstName; }
        }

        public string Gender
        {
            get { return info.Gender; }
        }

        /// <summary>
        /// GovernmantIDNumner and OrganizationIDNumber are text, so any leading zeros survive.
        /// </summary>
        public string GovernmantIDNumner
        {
            get { return info.GovernmantIDNumner; }
        }

        public string Hobby
        {
            get { return info.Hobby; }
        }

        /// <summary>
        /// The Home address fields mirror the Business set and, like them, pass through one to one.
        /// </summary>
        public string HomeAddressPOBox
        {
            get { return info.HomeAddressPOBox; }
        }

        public string HomeCity
        {
            get { return info.HomeCity; }
        }

        public string HomeCountry
        {
            get { return info.HomeCountry; }
        }

        public string HomeFax
        {
            get { return info.HomeFax; }
        }

        public string HomePhone
        {
            get { return info.HomePhone; }
        }

        public string HomePostalCode
        {
            get { return info.HomePostalCode; }
        }

        public string HomeState
        {
            get { return info.HomeState; }
        }

        public string HomeStreet
        {
            get { return info.HomeStreet; }
        }

        public string Initials
        {
            get { return info.Initials; }
        }

        public string ISDN
        {
            get { return info.ISDN; }
        }

        public string JobTitle
        {
            get { return info.JobTitle; }
        }

        public string Keywords
        {
            get { return info.Keywords; }
        }

        public string Language
        {
            get { return info.Language; }
        }

        public string LastName
        {
            get { return info.LastName; }
        }

        public string Location
        {
            get { return info.Location; }
        }

        public string ManagersName
        {
            get { return info.ManagersName; }
        }

        public string MobilePhone
        {
            get { return info.MobilePhone; }
        }

        public string OfficeLocation
        {
            get { return info.OfficeLocation; }
        }

        public string OrganizationIDNumber
        {
            get { return info.OrganizationIDNumber; }
        }

        /// <summary>
        /// The Other address fields form a third address block with the same pass-through behavior.
        /// </summary>
        public string OtherAddressPOBox
        {
            get { return info.OtherAddressPOBox; }
        }

        public string OtherCity
        {
            get { return info.OtherCity; }
        }

        public string OtherCountry
        {
            get { return info.OtherCountry; }
        }

        public string OtherPhone
        {
            get { return info.OtherPhone; }
        }

        public string OtherPostalCode
        {
            get { return info.OtherPostalCode; }
        }

        public string OtherState
        {
            get { return info.OtherState; }
        }

        public string OtherStreet
        {
            get { return info.OtherStreet; }
        }

        public string Pager
        {
            get { return info.Pager; }
        }

        public string PrimaryPhone
        {
            get { return info.PrimaryPhone; }
        }

        /// <summary>
        /// Priority, Private and Sensitivity are strings, not flags or enums, so callers compare
        /// text.
        /// </summary>
        public string Priority
        {
            get { return info.Priority; }
        }

        public string Private
        {
            get { return info.Private; }
        }

        public string Profession
        {
            get { return info.Profession; }
        }

        public string RadioPhone
        {
            get { return info.RadioPhone; }
        }

        public string ReferredBy
        {
            get { return info.ReferredBy; }
        }

        /// <summary>
        /// RecordID and RecordKey come straight from the parsed entry; this class neither generates
        /// nor checks them.
        /// </summary>
        public string RecordID
        {
            get { return info.RecordID; }
        }

        public string RecordKey
        {
            get { return info.RecordKey; }
        }

        public string Sensitivity
        {
            get { return info.Sensitivity; }
        }

        public string Spouse
        {
            get { return info.Spouse; }
        }

        /// <summary>
        /// MiddleName has no field of its own name. It reads SecondName, so renaming either side
        /// means updating both.
        /// </summary>
        public string MiddleName
        {
            get { return info.SecondName; }
        }

        public string Suffix
        {
            get { return info.Suffix; }
        }

        public string Telex
        {
            get { return info.Telex; }
        }

        public string Title
        {
            get { return info.Title; }
        }

        public string TTYTDDPhone
        {
            get { return info.TTYTDDPhone; }
        }

        public string WebPage
        {
            get { return info.WebPage; }
        }

        /// <summary>
        /// BusinessPhone2, HomePhone2 and OtherPhone2 are separate from the first numbers but
        /// behave the same way.
        /// </summary>
        public string BusinessPhone2
        {
            get { return info.BusinessPhone2; }
        }

        public string HomePhone2
        {
            get { return info.HomePhone2; }
        }

        public string Nickname
        {
            get { return info.Nickname; }
        }

        /// <summary>
        /// Notes is returned whole, with any line breaks kept as stored.
        /// </summary>
        public string Notes
        {
            get { return info.Notes; }
        }

        public string OtherPhone2
        {
            get { return info.OtherPhone2; }
        }

        #endregion
    }
}
