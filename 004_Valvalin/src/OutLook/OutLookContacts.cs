/*
 * Supplies contact enumerators for an Outlook Application. SetSession stores the application, and
 * GetEnumerator builds a new OutLookContactsEnumerator and calls EnumContacts with that session.
 */
using ManagedOffice;


namespace Valvalin.OutLook
{
	/// <summary>
	/// OutLookContacts
	/// </summary>
	public class OutLookContacts : IContacts
	{
		private Application session;
		
		public OutLookContacts()
		{
		}
		
		/***************************************************
		 * Set the Outlook Application Session
		 **************************************************/
		public void SetSession(Application app)
		{
			session = app;
		}
		
		/***************************************************
		 * Entry point for getting IContactsEnumerator.
		 **************************************************/
		public IContactsEnumerator GetEnumerator()
		{
			OutLookContactsEnumerator enumerator = new OutLookContactsEnumerator();
			// A new enumerator is made on each call. If SetSession was never called, a null
			// session is passed on.
			enumerator.EnumContacts(session);
			return enumerator;
		}
	}
}
