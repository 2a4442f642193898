using System;

namespace ManagedOffice
{
	/// <summary>Defines the object types that can be returned by the Class property.</summary>
	public enum OlObjectClass
	{
		/// <summary>The Application object.</summary>
		olApplication = 0,
		/// <summary>The Namespace object.</summary>
		olNamespace = 1,
		/// <summary>The Folder object.</summary>
		olFolder = 2,
		/// <summary>The Recipient object.</summary>
		olRecipient = 4,
		/// <summary>The Attachment object.</summary>
		olAttachment = 5,
		/// <summary>The AddressList object.</summary>
		olAddressList = 7,
		/// <summary>The AddressEntry object.</summary>
		olAddressEntry = 8,
		/// <summary>The Appointment object.</summary>
		olAppointment = 26,
		/// <summary>The RecurrencePattern object.</summary>
		olRecurrencePattern = 28,
		/// <summary>The Exception object.</summary>
		olException = 30,
		/// <summary>The Action object.</summary>
		olAction = 32,
		/// <summary>The Explorer object.</summary>
		olExplorer = 34,
		/// <summary>The Inspector object.</summary>
		olInspector = 35,
		/// <summary>The PropertyPage object.</summary>
		olPages = 36,
		/// <summary>The FormDescription object.</summary>
		olFormDescription = 37,
		/// <summary>The UserProperty object.</summary>
		olUserProperty = 39,
		/// <summary>The Contact object.</summary>
		olContact = 40,
		/// <summary>The Document object.</summary>
		olDocument = 41,
		/// <summary>The Journal object.</summary>
		olJournal = 42,
		/// <summary>The Mail item.</summary>
		olMail = 43,
		/// <summary>The Note item.</summary>
		olNote = 44,
		/// <summary>The Post item.</summary>
		olPost = 45,
		/// <summary>The Report object.</summary>
		olReport = 46,
		/// <summary>The Remote item.</summary>
		olRemote = 47,
		/// <summary>The Task item.</summary>
		olTask = 48,
		/// <summary>The TaskRequest object.</summary>
		olTaskRequest = 49,
		/// <summary>The TaskRequestAccept object.</summary>
		olTaskRequestAccept = 51,
		/// <summary>The TaskRequestDecline object.</summary>
		olTaskRequestDecline = 52,
		/// <summary>The TaskRequestUpdate object.</summary>
		olTaskRequestUpdate = 50,
		/// <summary>The MeetingRequest object.</summary>
		olMeetingRequest = 53,
		/// <summary>The MeetingCancellation object.</summary>
		olMeetingCancellation = 54,
		/// <summary>The MeetingResponseNegative object.</summary>
		olMeetingResponseNegative = 55,
		/// <summary>The MeetingResponsePositive object.</summary>
		olMeetingResponsePositive = 56,
		/// <summary>The MeetingResponseTentative object.</summary>
		olMeetingResponseTentative = 57,
		/// <summary>The Folders collection.</summary>
		olFolders = 15,
		/// <summary>The Items collection.</summary>
		olItems = 16,
		/// <summary>The Recipients collection.</summary>
		olRecipients = 17,
		/// <summary>The Attachments collection.</summary>
		olAttachments = 18,
		/// <summary>The AddressEntries collection.</summary>
		olAddressEntries = 21,
		/// <summary>The AddressLists collection.</summary>
		olAddressLists = 20,
		/// <summary>The Exceptions collection.</summary>
		olExceptions = 29,
		/// <summary>Not supported.</summary>
		olActions = 33,
		/// <summary>The Explorers collection.</summary>
		olExplorers = 60,
		/// <summary>The Inspectors collection.</summary>
		olInspectors = 61,
		/// <summary>The Panes collection.</summary>
		olPanes = 62,
		/// <summary>The OutlookBarGroups collection.</summary>
		olOutlookBarGroups = 65,
		/// <summary>The OutlookBarStorage collection.</summary>
		olOutlookBarStorage = 64,
		/// <summary>The OutlookBarShortcuts collection.</summary>
		olOutlookBarShortcuts = 67,
		/// <summary>The PropertyPages collection.</summary>
		olPropertyPages = 71,
		/// <summary>The SyncObject object.</summary>
		olSyncObject = 72,
		/// <summary>The SyncObjects collection.</summary>
		olSyncObjects = 73,
		/// <summary>The Links collection.</summary>
		olLinks = 76,
		/// <summary>The Selection object.</summary>
		olSelection = 74,
		/// <summary>The Reminder object.</summary>
		olReminder = 101,
		/// <summary>The Reminders object.</summary>
		olReminders = 100,
		/// <summary>The Search object.</summary>
		olSearch = 77,
		/// <summary>The Results object.</summary>
		olResults = 78,
		/// <summary>The Conflict object.</summary>
		olConflict = 102,
		/// <summary>The Conflicts object.</summary>
		olConflicts = 103,
		/// <summary>The DistListItem object.</summary>
		olDistributionList = 69,
		/// <summary>The OutlookBarPane object.</summary>
		olOutlookBarPane = 63,
		/// <summary>The OutlookBarShortcut object.</summary>
		olOutlookBarShortcut = 68,
		/// <summary>The OutlookBarGroup object.</summary>
		olOutlookBarGroup = 66,
		/// <summary>The PropertyPageSite object.</summary>
		olPropertyPageSite = 70,
		/// <summary>The ItemProperty object.</summary>
		olItemProperty = 99,
		/// <summary>The ItemProperties collection.</summary>
		olItemProperties = 98,
		/// <summary>The UserProperties collection.</summary>
		olUserProperties = 38,
		/// <summary>The Link object.</summary>
		olLink = 75,
		/// <summary>The View object.</summary>
		olView = 80,
		/// <summary>The Views collection.</summary>
		olViews = 79
	}


	/// <summary>Specifies the location of a remotely stored item.</summary>
	public enum OlRemoteStatus
	{
		/// <summary>Marked to Copy.</summary>
		olMarkedForCopy = 3,
		/// <summary>Marked for Deletion.</summary>
		olMarkedForDelete = 4,
		/// <summary>Marked for download.</summary>
		olMarkedForDownload = 2,
		/// <summary>The header has been downloaded.</summary>
		olRemoteStatusNone = 0,
		/// <summary>Remotely unmarked.</summary>
		olUnMarked = 1
	}
}
