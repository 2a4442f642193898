/*
 * Holds one contact as a flat set of public string fields grouped into address, phone, other and
 * record regions, with no behaviour of its own. Every field except HomeAddressPOBox starts as an
 * empty string, so a fresh instance gives "" rather than null for all the others.
 * OutLookContactInfo derives from it and adds nothing, so it carries exactly these fields.
 */
namespace Valvalin.Common
{
    public class ContactInfo
    {
        #region Address_Information
        /// <summary>
        /// Has no initializer, so it is null until assigned; the business and other PO box fields
        /// are in the Other_Information region and start empty.
        /// </summary>
        public string HomeAddressPOBox;
        public string Title = string.Empty;
        public string FirstName = string.Empty;
        public string LastName = string.Empty;
        public string SecondName = string.Empty;
        public string Suffix = string.Empty;
        public string Company = string.Empty;
        public string Department = string.Empty;
        public string JobTitle = string.Empty;
        /// <summary>
        /// Business, home and other addresses each use the same five parts: street, city, state,
        /// postal code and country.
        /// </summary>
        public string BusinessStreet = string.Empty;
        public string BusinessCity = string.Empty;
        public string BusinessState = string.Empty;
        public string BusinessPostalCode = string.Empty;
        public string BusinessCountry = string.Empty;
        public string HomeStreet = string.Empty;
        public string HomeCity = string.Empty;
        public string HomeState = string.Empty;
        public string HomePostalCode = string.Empty;
        public string HomeCountry = string.Empty;
        public string OtherStreet = string.Empty;
        public string OtherCity = string.Empty;
        public string OtherState = string.Empty;
        public string OtherPostalCode = string.Empty;
        public string OtherCountry = string.Empty;
        #endregion
        #region Phone_Information
        /// <summary>
        /// Each phone field is free text, and nothing in this class checks its format.
        /// </summary>
        public string AssistantsPhone = string.Empty;
        public string BusinessFax = string.Empty;
        public string BusinessPhone = string.Empty;
        public string Callback = string.Empty;
        public string CarPhone = string.Empty;
        public string CompanyMainPhone = string.Empty;
        public string HomeFax = string.Empty;
        public string HomePhone = string.Empty;
        public string HomePhone2 = string.Empty;
        public string BusinessPhone2 = string.Empty;
        public string Nickname = string.Empty;
        public string Notes = string.Empty;
        public string ISDN = string.Empty;
        public string MobilePhone = string.Empty;
        public string OtherPhone = string.Empty;
        public string RadioPhone = string.Empty;
        public string Pager = string.Empty;
        public string PrimaryPhone = string.Empty;
        public string TTYTDDPhone = string.Empty;
        public string Telex = string.Empty;
        #endregion
        #region Other_Information
        public string Account = string.Empty;
        /// <summary>
        /// Dates such as Anniversary and Birthday are kept as strings, so this class enforces no
        /// date format.
        /// </summary>
        public string Anniversary = string.Empty;
        public string AssistntsName = string.Empty;
        public string Birthday = string.Empty;
        public string BusinessAddressPOBox = string.Empty;
        public string Children = string.Empty;
        public string EmailDisplayName = string.Empty;
        /// <summary>
        /// Up to three e-mail addresses are held, alongside a single EmailDisplayName.
        /// </summary>
        public string Email1Address = string.Empty;
        public string Email2Address = string.Empty;
        public string Email3Address = string.Empty;
        public string Gender = string.Empty;
        public string GovernmantIDNumner = string.Empty;
        public string Hobby = string.Empty;
        public string Initials = string.Empty;
        public string Keywords = string.Empty;
        public string Language = string.Empty;
        public string OtherPhone2 = string.Empty;
        public string Location = string.Empty;
        public string ManagersName = string.Empty;
        public string OfficeLocation = string.Empty;
        public string OrganizationIDNumber = string.Empty;
        public string OtherAddressPOBox = string.Empty;
        public string Priority = string.Empty;
        /// <summary>
        /// Private and Sensitivity are strings too, not flags.
        /// </summary>
        public string Private = string.Empty;
        public string Profession = string.Empty;
        public string ReferredBy = string.Empty;
        public string Sensitivity = string.Empty;
        public string Spouse = string.Empty;
        public string WebPage = string.Empty;
        #endregion
        #region RecordInfo
        /// <summary>
        /// RecordID and RecordKey start empty like the other fields, and this class never sets
        /// them.
        /// </summary>
        public string RecordID = string.Empty;
        public string RecordKey = string.Empty;
        #endregion
    }
}
