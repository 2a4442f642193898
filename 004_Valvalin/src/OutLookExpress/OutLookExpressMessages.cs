/*
 * Wraps one OEFolder. SetFolders stores it, and GetEnumerator builds a fresh
 * OutLookExpressMessagesEnumerator and has it enumerate that folder.
 */
using OESTORE;


namespace Valvalin.OutLookExpress
{
	/// <summary>
	/// OutLook Message.
	/// </summary>
	public class OutLookExpressMessages : IMessages
	{
		private OEFolder folder;
		
		public OutLookExpressMessages()
		{
		}
		
		public void SetFolders(OEFolder fld)
		{
			folder = fld;
		}
		
		//*********************************************
		// Return a IMessagesEnumerator
		//*********************************************
		public IMessagesEnumerator GetEnumerator()
		{
			OutLookExpressMessagesEnumerator enumerator = new OutLookExpressMessagesEnumerator();
			// If SetFolders was not called first, the folder passed here is null.
			enumerator.EnumMessages(folder);
			return enumerator;
		}
	}
}
