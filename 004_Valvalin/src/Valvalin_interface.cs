/*
 * Sets out the contracts a mail client source fills in. IClient gives the collections of folders,
 * contacts, distribution lists, accounts and appointments, and IClientBuilder declares the steps
 * that gather them. Each collection hands out only a typed enumerator, which foreach can use by
 * pattern. Folders form a tree, because each IFolder carries its own IFolders and IMessages. Most
 * members are read-only, and every contact field is a string.
 */
using System;
using System.Collections.Specialized;

namespace Valvalin
{
	////////////////////////////////////////////////////////////////////////////////
	////
	////	TOP LEVEL INTERFACES
	////
	////////////////////////////////////////////////////////////////////////////////

	public interface IClient
	{
		IFolders Folders { get; }
		IContacts Contacts { get; }
		IDistLists DistributionLists { get; }
		IAccounts Accounts { get; }
		IAppointments Appointments { get; }
		string ClientName { get; }
		bool isInstalled();
		bool HasProcessed { get; }
	}

	/// <summary>
	/// Each Get step returns nothing, so what it gathers must be kept by the implementing object;
	/// no step for accounts is declared here.
	/// </summary>
	public interface IClientBuilder
	{
		void GetFolders();
		void GetContacts();
		void GetDistributionLists();
		void GetAppointments();
	}

	public interface IFolders
	{
		/// <summary>
		/// IFolders declares GetEnumerator but does not extend IEnumerable, so foreach works on it
		/// by pattern while APIs that need an IEnumerable cannot take it.
		/// </summary>
		IFoldersEnumerator GetEnumerator();
	}

	public interface IFolder
	{
		/// <summary>
		/// Holds the sub-folders, so a full walk must recurse into each folder's Folders as well as
		/// reading its Messages.
		/// </summary>
		IFolders Folders { get; }
		IMessages Messages { get; }
		/// <summary>
		/// This is the only settable member, so the ID can be assigned after the folder is built.
		/// </summary>
		string FolderID { get; set; }
		string Name { get; }
		int ItemCount { get; }
	}

	public interface IMessages
	{
		IMessagesEnumerator GetEnumerator();
	}

	public interface IMessage
	{
		bool MarkedRead { get; }
		bool Forwarded { get; }
		bool RepliedTo { get; }
		/// <summary>
		/// The whole message comes back as one MIME string, with the read, forwarded and replied
		/// flags kept beside it.
		/// </summary>
		string Mime { get; }
	}

	public interface IContacts
	{
		IContactsEnumerator GetEnumerator();
	}

	/// <summary>
	/// Every field, including dates and flags such as Birthday, Gender or Private, is a string, so
	/// any parsing or format choice is left to the caller.
	/// </summary>
	public interface IContact
	{
		string Account { get; }
		string Anniversary { get; }
		string AssistantsPhone { get; }
		string AssistntsName { get; }
		string Birthday { get; }
		string BusinessCity { get; }
		string BusinessCountry { get; }
		string BusinessFax { get; }
		string BusinessPostalCode { get; }
		string BusinessState { get; }
		string BusinessStreet { get; }
		string BusinessAddressPOBox { get; }
		string BusinessPhone { get; }
		string BusinessPhone2 { get; }
		string Callback { get; }
		string CarPhone { get; }
		string Children { get; }
		string Company { get; }
		string CompanyMainPhone { get; }
		string Department { get; }
		string Email1Address { get; }
		string Email2Address { get; }
		string Email3Address { get; }
		string EmailDisplayName { get; }
		string FirstName { get; }
		string Gender { get; }
		string GovernmantIDNumner { get; }
		string Hobby { get; }
		string HomeAddressPOBox { get; }
		string HomeCity { get; }
		string HomeCountry { get; }
		string HomeFax { get; }
		string HomePhone { get; }
		string HomePhone2 { get; }
		string HomePostalCode { get; }
		string HomeState { get; }
		string HomeStreet { get; }
		string Initials { get; }
		string ISDN { get; }
		string JobTitle { get; }
		string Keywords { get; }
		string Language { get; }
		string LastName { get; }
		string Location { get; }
		string ManagersName { get; }
		string MobilePhone { get; }
		string Nickname { get; }
		string Notes { get; }
		string OfficeLocation { get; }
		string OrganizationIDNumber { get; }
		string OtherAddressPOBox { get; }
		string OtherCity { get; }
		string OtherCountry { get; }
		string OtherPhone { get; }
		string OtherPhone2 { get; }
		string OtherPostalCode { get; }
		string OtherState { get; }
		string OtherStreet { get; }
		string Pager { get; }
		string PrimaryPhone { get; }
		string Priority { get; }
		string Private { get; }
		string Profession { get; }
		string RadioPhone { get; }
		string RecordKey { get; }
		string RecordID { get; }
		string ReferredBy { get; }
		string MiddleName { get; }
		string Sensitivity { get; }
		string Spouse { get; }
		string Suffix { get; }
		string Telex { get; }
		string Title { get; }
		string TTYTDDPhone { get; }
		string WebPage { get; }
	}

	public interface IDistLists
	{
		IDistListsEnumerator GetEnumerator();
	}

	/// <summary>
	/// Values are read through properties and filled through the Set and Add methods; nothing here
	/// ties LowerCaseListName to ListName, so each one is set separately.
	/// </summary>
	public interface IDistList
	{
		string ListName { get; }
		string LowerCaseListName { get; }
		string ListNickName { get; }
		StringCollection ListItems { get; }
		void SetListName(string name);
		void SetListNickName(string name);
		void SetListLowerCaseName(string name);
		void AddListItem(string item);
	}

	public interface IAccounts
	{
		IAccountsEnumerator GetEnumerator();
	}

	public interface IAccount
	{
		/// <summary>
		/// Answers for a given address string; the other members are read-only settings for the
		/// incoming POP3 side and the outgoing SMTP side.
		/// </summary>
		bool IsEmailMatch(string account);
		string DisplayAs { get; }
		bool POP3LeaveOnServer { get; }
		UInt64 POP3Port { get; }
		bool POP3SecureConnection { get; }
		string POP3Server { get; }
		UInt64 POP3Timeout { get; }
		string POP3UserName { get; }
		string SMTPEmailAddress { get; }
		string POP3EmailAddress { get; }
		string ReplyToAddress { get; }
		UInt64 SMTPPort { get; }
		bool SMTPSecureConnection { get; }
		string SMTPServer { get; }
		UInt64 SMTPTimeout { get; }
		string SMTPUserName { get; }
		bool IncludeWhenCheckingMail { get; }
		bool IsDefaultAccount { get; }
	}

	public interface IAppointments
	{
		IAppointmentsEnumerator GetEnumerator();
	}

	/// <summary>
	/// Times are DateTime values and Importance and Priority are unsigned integers, while address
	/// fields such as TO, CC and BCC are plain strings.
	/// </summary>
	public interface IAppointment
	{
		bool AllDayEvent { get; }
		uint AppointmentSize { get; }
		string BCC { get; }
		string Body { get; }
		string CC { get; }
		DateTime CreationDate { get; }
		bool DeleteAfterSubmit { get; }
		DateTime DeliveryDate { get; }
		DateTime EndDate { get; }
		uint Importance { get; }
		DateTime LastModificationDate { get; }
		uint Priority { get; }
		bool ReplyRequested { get; }
		string RepresentingEmailAddress { get; }
		string RepresentingName { get; }
		string SenderEmailAddress { get; }
		string SenderName { get; }
		DateTime StartDate { get; }
		string Subject { get; }
		string SubmitName { get; }
		string TO { get; }
		string Topic { get; }
	}
}
