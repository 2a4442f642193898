using System;
using System.Runtime.InteropServices;


namespace ManagedOffice
{
	/// <summary>Identifies a recipient as a sender, a To recipient, or a Cc recipient</summary>
	public enum olMailRecipientType
	{
		/// <summary>Recipient is a blind carbon copy recipient.</summary>
		olBcc = 3,
		/// <summary>Recipient is a carbon copy recipient</summary>
		olCC = 2,
		/// <summary>Recipient is the sender.</summary>
		olOriginator = 0,
		/// <summary>Recipient is a primary recipient.</summary>
		olTo = 1
	}


	/// <summary>
	/// The Gender enumerator
	/// </summary>
	public enum olGender
	{
		/// <summary>
		/// Zero is default(olGender), so an unassigned value reads as unspecified. IContact.Gender
		/// is a string, not this enum.
		/// </summary>
		olUnspecified = 0,
		olFemale = 1,
		olMale = 2
	}


	/// <summary>Represents a user or resource that an item is addressed to.</summary>
	public interface Recipient : Common
	{
		/// <summary>
		/// Returns the email address for the Recipient object. The String value indicates the address of the person or group represented by the Recipient within their messaging system. In order to determine how the messaging system (represented by the AddressEntry object) uses this address, check the value of the AddressEntry.Type property.
		/// </summary>
		string Address { get; }
		/// <summary>Sets the AddressEntry object that corresponds to the messaging system defined for the Recipient object. Read/write. </summary>
		AddressEntry AddressEntry { get; set; }
		/// <summary>Sets or returns the automatic reply text that is contained in an e-mail message, Appointment, or task request from an Exchange Mailbox to an Internet Mail address, such as "Thanks very much for your letter. I will get back to you before the end of the week."</summary>
		string AutoResponse { get; set; }
		/// <summary>Returns an OlDisplayType for the Recipient object. Read-only. </summary>
		OlDisplayType DisplayType { get; }
		/// <summary>Returns the entry ID for an AddressEntry object.</summary>
		string EntryID { get; }
		/// <summary>Returns an Integer representing the position within the Recipients collection of the Recipient object which is being queried.</summary>
		int Index { get; }
		/// <summary>Returns an OlResponseStatus value.</summary>
		OlResponseStatus MeetingResponseStatus { get; }
		/// <summary>Returns a String representing the message recipient's display name.</summary>
		string Name { get; }
		/// <summary>Indicates whether the Recipient object represents a valid, resolved entry.</summary>
		bool Resolved { get; }
		/// <summary>Sets or returns an OlTrackingStatus that indicates the result of a delivery receipt or a read receipt</summary>
		OlTrackingStatus TrackingStatus { get; set; }
		/// <summary>Returns a Date indicating when the delivery receipt or a read receipt was received, or when the recipient acknowledged receipt of an e-mail that requested such. See also TrackingStatus property.</summary>
		DateTime TrackingStatusTime { get; set; }
		/// <summary>Indicates the recipient type (as opposed to the recipient data). Can be olOriginator for the original sender, olTo for a primary recipient, olCC for a carbon copy recipient, or olBCC for a blind carbon copy recipient.</summary>
		int Type { get; set; }
		
		/// <summary>Deletes a Recipient object.</summary>
		void Delete();
		/// <summary>Returns a string of free busy information for a range of data within the Calendar folder.</summary>
		string FreeBusy(DateTime Start, int MinPerChar, object CompleteFormat);
		/// <summary>Attempts to resolve the Recipient against address book entries.</summary>
		bool Resolve();
	}

	
	/// <summary>Contains a collection of Recipient objects. This includes the From, To, Cc, and Bcc properties, and any display names included in the name. A collection of Recipient objects contained in an AppointmentItem, MailItem</summary>
	public interface Recipients : Collection
	{
		/// <summary>
		/// Returns a specific item from the collection. In Visual Basic, use Item(index), where index is either the display name of the recipient to return or the index number of the item to return. In C#, use Item[index].
		/// </summary>
		Recipient this[object index] { get; }
	}	

	/// <summary>
	/// Represents a set of folders that are synchronized for offline use on the computer.
	/// </summary>
	public interface SyncObject : Common
	{
		/// <summary>
		/// Returns the friendly name of the SyncObject.
		/// </summary>
		string Name { get; }
		/// <summary>
		/// Synchronizes the data in a SyncObject.
		/// </summary>
		void Start();
		/// <summary>
		/// Stops the synchronization for this item.
		/// </summary>
		void Stop();
	}

	/// <summary>
	/// Contains a collection of SyncObject objects.
	/// </summary>
	public interface SyncObjects : Collection
	{
		/// <summary>
		/// Returns an element based on the display name or the index.
		/// </summary>
		SyncObject this[object Index] { get; }
        
		/// <summary>
		/// Returns a SyncObject object that represents the entire Folders tree.
		/// </summary>
		SyncObject AppFolders { get; }
	}

	/// <summary>
	/// Events fired in response to manipulation of Explorer object.
	/// </summary>
	[ComImport,  Guid("0006304F-0000-0000-C000-000000000046"),     
	InterfaceType(ComInterfaceType.InterfaceIsIDispatch),     
	TypeLibType(TypeLibTypeFlags.FDispatchable) ]
	public interface UCOMIExplorerEvents
	{
		/// <summary>
		/// Fires when the explorer window corresponding to the Explorer object is activated (that is, the user switches to the window).
		/// </summary>
		[DispId(0x0000F001)]   
		void Activated();
		/// <summary>
		/// Fires just before the explorer window corresponding to the Explorer object closes.
		/// </summary>
		[DispId(0x0000F008)]   
		void Closed();
		/// <summary>
		/// Fires when the explorer window corresponding to the Explorer object has been deactivated (that is, the user has switched to another window).
		/// </summary>
		[DispId(0x0000F006)]   
		void Deactivated();		
		/// <summary>
		/// Fires after the user has switched to a new folder in the explorer window corresponding to the Explorer object.
		/// </summary>
		[DispId(0x0000F002)]   
		void FolderSwitch();
		/// <summary>
		/// Fires when the selection changes within the Contents pane of the Explorer window.
		/// </summary>		
		[DispId(0x0000F007)]   
		void SelectionChange();		
		/// <summary>
		/// Fires after the user has switched to a new view in the explorer window corresponding to the Explorer object.
		/// </summary>		
		[DispId(0x0000F004)]   
		void ViewSwitch();		
		/// <summary>
		/// Fires before folder switch
		/// </summary>
		[DispId(0x0000F003)]   
		void BeforeFolderSwitch([MarshalAs(UnmanagedType.IDispatch)]object newFolder, ref bool cancel);
		/// <summary>
		/// Fires before view switch
		/// </summary>
		[DispId(0x0000F005)]   
		void BeforeViewSwitch([MarshalAs(UnmanagedType.Struct)]string newView, ref bool cancel);
	}
		
	/// <summary>
	/// Specifies the type of a UserProperty object.
	/// </summary>
	public enum OlUserPropertyType
	{
		/// <summary>
		/// Gets or sets the type based on internal Outlook formatting rules.
		/// </summary>
		olOutlookInternal = 0,
		/// <summary>
		/// A numeric value.
		/// </summary>
		olNumber = 3,
		/// <summary>
		/// Text, such as "ABC" or "123". 
		/// </summary>
		olText = 1,
		/// <summary>
		/// Date and time.
		/// </summary>
		olDateTime = 5,
		/// <summary>
		/// A Yes/No value (Boolean).
		/// </summary>
		olYesNo = 6,
		/// <summary>
		/// Duration.
		/// </summary>
		olDuration = 7,
		/// <summary>
		/// Keywords.
		/// </summary>
		olKeywords = 11,
		/// <summary>
		/// A percentage.
		/// </summary>
		olPercent = 12,
		/// <summary>
		/// A Currency object.
		/// </summary>
		olCurrency = 14,
		/// <summary>
		/// A formula string.
		/// </summary>
		olFormula = 18,
		/// <summary>
		/// A Combination object.
		/// </summary>
		olCombination = 19
	}


	/// <summary>Identifies the collection of UserProperty objects in an item.</summary>
	public interface UserProperties : Collection
	{
		/// <summary>
		/// Returns a specific item from the collection.
		/// </summary>
		UserProperty this[object index] { get; }
		/// <summary>
		/// Adds a user-defined property to an item. 
		/// </summary>
		UserProperty Add(string Name, OlUserPropertyType Type, object AddToFolderFields, object DisplayFormat);
	}


	/// <summary>Specifies whether a Microsoft Exchange user accepted, declined, or tentatively accepted a meeting request.</summary>
	public enum OlResponseStatus
	{
		/// <summary>
		/// The organizer has accepted.
		/// </summary>
		olResponseAccepted = 3,
		/// <summary>
		/// The recipient has declined.
		/// </summary>
		olResponseDeclined = 4,
		/// <summary>
		/// None.
		/// </summary>
		olResponseNone = 0,
		/// <summary>
		/// The recipient has not yet responded.
		/// </summary>
		olResponseNotResponded = 5,
		/// <summary>
		/// The organizer.
		/// </summary>
		olResponseOrganized = 1,
		/// <summary>
		/// The recipient is tentative.
		/// </summary>
		olResponseTentative = 2
	}


	/// <summary>Specifies the sensitivity of a MailItem or AppointmentItem object.</summary>
	public enum OlSensitivity
	{
		/// <summary>
		/// A company confidential object.
		/// </summary>
		olConfidential = 3,
		/// <summary>
		/// A normal object.
		/// </summary>
		olNormal = 0,
		/// <summary>
		/// A personal object.
		/// </summary>
		olPersonal = 1,
		/// <summary>
		/// A private object.
		/// </summary>
		olPrivate = 2
	}


	/// <summary>Specifies the type of a Store object.</summary>
	public enum OlStoreType
	{
		/// <summary>
		/// Store uses 8-bit character set.
		/// </summary>
		olStoreANSI = 3,
		/// <summary>
		/// Default store.
		/// </summary>
		olStoreDefault = 1,
		/// <summary>
		/// Store uses wide-character (Unicode) encoding.
		/// </summary>
		olStoreUnicode = 2
	}


	/// <summary>Determines the status of a delivery or read receipt message.</summary>
	public enum OlTrackingStatus
	{
		/// <summary>
		/// The message has been delivered.
		/// </summary>
		olTrackingDelivered = 1,
		/// <summary>
		/// No status for the message.
		/// </summary>
		olTrackingNone = 0,
		/// <summary>
		/// The message has not been delivered.
		/// </summary>
		olTrackingNotDelivered = 2,
		/// <summary>
		/// The message has not been read.
		/// </summary>
		olTrackingNotRead = 3,
		/// <summary>
		/// The message has been read.
		/// </summary>
		olTrackingRead = 6,
		/// <summary>
		/// A recall of the message has failed.
		/// </summary>
		olTrackingRecallFailure = 4,
		/// <summary>
		/// A recall of the message has succeeded.
		/// </summary>
		olTrackingRecallSuccess = 5,
		/// <summary>
		/// The recipient of the message has responded to the message.
		/// </summary>
		olTrackingReplied = 7
	}


	/// <summary>Specifies the state of an Inspector window or Explorer window.</summary>
	public enum OlWindowState
	{
		/// <summary>
		/// Maximized state.
		/// </summary>
		olMaximized = 0,
		/// <summary>
		/// Minimized state.
		/// </summary>
		olMinimized = 1,
		/// <summary>
		/// Normal state.
		/// </summary>
		olNormalWindow = 2
	}
}
