/*
 * Exposes a EudoraAccountInfo through IAccount as read-only properties and lets callers test
 * whether a string belongs to the account. SetAccountInfo must come first: it stores the record
 * and fills the inherited match list. Until then info is null, so every property throws.
 * IsEmailMatch then compares a string against the list that SetAccountInfo built.
 */
using System;

using Valvalin.Common;

namespace Valvalin.Eudora
{
	/// <summary>
	/// Summary description for EudoraAccounts.
	/// </summary>
	public class EudoraAccount : AccountEmail, IAccount
	{
		/// <summary>
		/// Null until SetAccountInfo runs; every property reads through it.
		/// </summary>
		private EudoraAccountInfo info;
				
		public EudoraAccount()
		{
		}
		
		public void SetAccountInfo(EudoraAccountInfo i)
		{
			// Stores the reference, not a copy, so the properties show later edits to the record.
			info = i;
			// The list is never cleared, so each further call appends five more entries.
			// Duplicates do not change the result of IsEmailMatch.
			BuildAccountMatches();
		}
		
		/***********************************
		 * IAccount interface.
		 ***********************************/
		public string DisplayAs
		{
			get
			{
				return info.POP3DisplayName;
			}
		}
		
		public bool POP3LeaveOnServer
		{
			get
			{
				return info.POP3LeaveOnServer;
			}
		}
		
		public ulong POP3Port
		{
			get
			{
				return info.POP3Port;
			}
		}
		
		public bool POP3SecureConnection
		{
			get
			{
				return info.POP3SecureConnection;
			}
		}
		
		public string POP3Server
		{
			get
			{
				return info.POP3Server;
			}
		}
		
		public ulong POP3Timeout
		{
			get
			{
				// Reads the base field POP3Timout, which defaults to 60.
				return info.POP3Timout;
			}
		}
		
		public string POP3UserName
		{
			get
			{
				return info.POP3UserName;
			}
		}
		
		public string SMTPDisplayName
		{
			get
			{
				return info.SMTPDisplayName;
			}
		}
		
		public string SMTPEmailAddress
		{
			get
			{
				return info.SMTPEmailAddress;
			}
		}
		
		public ulong SMTPPort
		{
			get
			{
				return info.SMTPPort;
			}
		}
		
		public bool SMTPSecureConnection
		{
			get
			{
				return info.SMTPSecureConnection;
			}
		}
		
		public string SMTPServer
		{
			get
			{
				return info.SMTPServer;
			}
		}
		
		public ulong SMTPTimeout
		{
			get
			{
				return info.SMTPTimeout;
			}
		}
		
		public string SMTPUserName
		{
			get
			{
				return info.SMTPUserName;
			}
		}
		
		public bool IncludeWhenCheckingMail
		{
			get
			{
				return info.IncludeWhenCheckingMail;
			}
		}
		
		public bool IsDefaultAccount
		{
			get
			{
				return info.IsDefaultAccount;
			}
		}
		
		public string POP3EmailAddress
		{
			get
			{
				return info.POP3EmailAddress;
			}
		}
		
		public string ReplyToAddress
		{
			get
			{
				return info.ReplyToAddress;
			}
		}
		
		/***********************************
		 * Internal Methods
		 ***********************************/
		protected override void BuildAccountMatches()
		{				
			// Adds five strings in this order, including empty ones left at their string.Empty
			// default. If any of them is empty, IsEmailMatch("") returns true.
			AddEmailAccount(info.POP3EmailAddress);
			AddEmailAccount(info.SMTPEmailAddress);
			AddEmailAccount(info.POP3UserName);
			AddEmailAccount(info.SMTPUserName);
			AddEmailAccount(info.ReplyToAddress);
		}
		
		public bool IsEmailMatch(string account)
		{
			foreach (string a in emailAccounts)
			{
				if (a.ToUpper().Trim() == account.ToUpper().Trim())
					return true;
			}
			// Reached when nothing matches, including when the list is empty.
			return false;
		}
	}
}
