/*
 * Declares three event-handler delegates with the usual sender and EventArgs shape, an interface
 * exposing one new-message event, and MimeHeader, which keeps each header as an unparsed string,
 * Date included.
 */
using System; 


using Valvalin;

namespace Valvalin.Common
{
	public delegate void FolderDelegate(object sender, EventArgs e);
	public delegate void ContactsDelegate(object sender, EventArgs e);
	public delegate void AccountsDelegate(object sender, EventArgs e);

	public interface IFolderEvents
	{
		event FolderEvents_Handler.FolderEvents_OnNewMessageHandler OnNewMessage;
	}


	/// <summary>
	/// Simple struct for holding a flattened out Mime Header
	/// </summary>
	public struct MimeHeader
	{
		public string From;
		public string To;
		public string Subject;
		public string Cc;
		public string Bcc;
		public string Date;
	}
}
