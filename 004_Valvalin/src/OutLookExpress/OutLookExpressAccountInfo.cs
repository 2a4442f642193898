/*
 * Outlook Express account record; its constructor sets POP3Port to 110 over the base default of 0.
 */
using Valvalin.Common;

namespace Valvalin.OutLookExpress
{
	/// <summary>
	/// AccountInfoOEX
	/// </summary>
	public class OutLookExpressAccountInfo : AccountInfo
	{
		public OutLookExpressAccountInfo()
		{
			POP3Port = 110;
			POP3Timout = 60;
			SMTPTimeout = 60;
			SMTPPort = 25;
		}
	}
}
