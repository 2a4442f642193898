/*
 * Abstract base that keeps a list of strings identifying an email account; subclasses fill it in
 * BuildAccountMatches by calling AddEmailAccount.
 */
using System.Collections;
using Chilkat;

namespace Valvalin.Common
{
	/// <summary>
	/// AccountEmail
	/// </summary>
	public abstract class AccountEmail
	{
		/// <summary>
		/// Holds any object type; the subclasses here add only strings, and their IsEmailMatch
		/// casts each entry to string.
		/// </summary>
		public ArrayList emailAccounts = new ArrayList();
		
		public void AddEmailAccount(string account)
		{
			emailAccounts.Add(account);
		}
		
		//************************
		// Abstract Methods
		//************************
		protected abstract void BuildAccountMatches();
	}
}
