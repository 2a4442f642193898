/*
 * Decides which mail clients look installed by probing registry keys, then runs a client builder
 * for each name the caller selects. The constructor fills the list of available names once.
 * ProcessSelectedClients then creates a new builder for each recognized name, checks the install
 * again, runs Process through Load, adds the builder to ProcessedClients and marks it processed.
 * Only the Outlook builder gets its folder, message and account events wired to this class, which
 * re-raises them with itself as the sender.
 */
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Collections.Generic;

using Valvalin;
using Valvalin.OutLook;
using Valvalin.OutLookExpress;
using Valvalin.Eudora;
using Valvalin.Poco;
using Valvalin.Common;

namespace Valvalin
{
	/// <summary>
	/// The Builder class is the main class for the RALDAVIA tool.
	/// The job of the builder class is to find the installed mail clients
	/// and to control the client builders of the clients that were
	/// selected for processing.
	/// </summary>
	public class Builder
	{			
		/// <summary>
		/// Filled only by the constructor, in the order Outlook Express, Eudora, Outlook,
		/// Thunderbird, Poco; AvailableClients hands out this same instance rather than a copy.
		/// </summary>
		private StringCollection		availableClients = new StringCollection();
				
		/// <summary>
		/// A name that appears twice in the selection is handled twice, each time with a newly
		/// created builder.
		/// </summary>
		public List<IClient> ProcessedClients = new List<IClient>();

		/// <summary>
		/// These three events are raised only from the Outlook builder's handlers below; the other
		/// clients never fire them.
		/// </summary>
		public event Common.FolderDelegate FolderAddedEvent;
		public event Common.FolderDelegate MessageAddedEvent;
		public event Common.AccountsDelegate AccountAddedEvent;
		


		public Builder()
		{
			// The registry probes run once here, so a client installed after construction does not
			// appear in the available list.
			GetAvailableClients();
		}

		public void Load(ClientBuilder client)
		{
			// Any exception from Process passes straight back to ProcessSelectedClients, and the
			// remaining names in that call are skipped.
			client.Process ();
		}

		

		public StringCollection AvailableClients()
		{
			return availableClients;
		}

		/// <summary>
		/// This method processes the list of selected clients.
		/// The list is the list of client clients that were 
		/// selected for processing by the end user.
		/// </summary>
		/// <param name="clientList"></param>
		public void ProcessSelectedClients(StringCollection clientList)
		{			
			// Matching uses exact, case-sensitive string equality, so "outlook" or "Thunderbird"
			// match no branch and are silently ignored, as is any unknown name.
			foreach(string client in clientList)
			{
				if (client == "ThunderBird")
				{
                    ThunderBirdClientBuilder thunderbirdClient = new ThunderBirdClientBuilder();

					// Thunderbird relies on the builder's own isInstalled check. It is added to
					// ProcessedClients before HasProcessed is consulted, whereas the other clients
					// are added only after they are loaded.
					if (thunderbirdClient.isInstalled())
					{
						ProcessedClients.Add(thunderbirdClient);
						if (!thunderbirdClient.HasProcessed)
						{
							Load(thunderbirdClient);						
							thunderbirdClient.SetProcessedStatus(true);						
						}
					}

				}
				if(client == "Outlook")
				{
                    Valvalin.OutLook.OutLookClientBuilder outlook = new Valvalin.OutLook.OutLookClientBuilder();
					// The && short-circuits, so HasProcessed is read only when the install check
					// passes.
					if (outlook.isInstalled() && (!outlook.HasProcessed))
					{
						Load(outlook);
						outlook.MailFolderProcessed += new Common.FolderDelegate(OutLook_MailFolderProcessed);
						outlook.MailMessageAdded += new Common.FolderDelegate(OutLook_MailMessageAdded);
						outlook.AccountAdded += new Common.AccountsDelegate(OutLook_AccountAdded);
						ProcessedClients.Add(outlook);
						outlook.SetProcessedStatus(true);
					}
				}
				if (client == "OutlookExpress")
				{
					OutLookExpressBuilder outlookExpress = new OutLookExpressBuilder();					
					// Outlook Express, Eudora and Poco use this class's private registry probes
					// rather than a check on the builder.
					if (IsOutlookExpressInstalled() && (!outlookExpress.HasProcessed))
					{
						Load(outlookExpress);
						ProcessedClients.Add(outlookExpress);
						outlookExpress.SetProcessedStatus(true);
					}
				}
								
                if (client == "Eudora")
                {
                    Valvalin.Eudora.EudoraClientBuilder eudora = new Valvalin.Eudora.EudoraClientBuilder();
                    if (IsEudoraInstalled() && (!eudora.HasProcessed))
                    {
                        Load(eudora);
                        ProcessedClients.Add(eudora);
                        eudora.SetProcessedStatus(true);
                    }
                }
                if (client == "Poco")
                {
                    Valvalin.Poco.PocoClientBuilder poco
                        = new Valvalin.Poco.PocoClientBuilder();

                    if (IsPocoInstalled() && (!poco.HasProcessed))
                    {
                        Load(poco);
                        ProcessedClients.Add(poco);
                        poco.SetProcessedStatus(true);
                    }
                }
			}
					
		}

		/// <summary>
		/// This method handles the individual account items as
		/// each one is parsed.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OutLook_AccountAdded(object sender, EventArgs e)
		{
			// The null test skips raising when there are no subscribers. The cast throws
			// InvalidCastException if the builder passes any other EventArgs type.
			if (AccountAddedEvent != null)
			{				
				Common.AccountEventArgs ee = (Common.AccountEventArgs) e;				
				AccountAddedEvent(this, ee);
			}
		}		
		
		/// <summary>
		/// This method handles the MailMessageAdded event
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OutLook_MailMessageAdded(object sender, EventArgs e)
		{
		
			// Throws InvalidCastException if the Outlook builder sends anything other than
			// MessageEventArgs.
			Common.MessageEventArgs message = (Common.MessageEventArgs) e;
			FireMessageAddedEvent(message);
		}
		
		/// <summary>
		/// This method raises the MessageAddedEvent
		/// </summary>
		/// <param name="ev"></param>
		private void FireMessageAddedEvent(Common.MessageEventArgs ev)
		{
			if (MessageAddedEvent != null)
			{
				MessageAddedEvent(this, ev);
			}
		}
				
		/// <summary>
		/// This method handles the MailFolderProcessed event
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void OutLook_MailFolderProcessed(object sender, EventArgs e)
		{
			Common.FolderEventArgs folderList = (Common.FolderEventArgs) e;
			FireFolderEvent(folderList);
		}
		
		/// <summary>
		/// This method raises the FolderAddedEvent
		/// </summary>
		/// <param name="ev"></param>
		private void FireFolderEvent(Common.FolderEventArgs ev)
		{
			if ( FolderAddedEvent != null)
			{
				FolderAddedEvent(this, ev);
			}
		}

		private void GetAvailableClients()
		{
			// The order of these checks fixes the order of the names returned by AvailableClients.
			if (IsOutlookExpressInstalled()) availableClients.Add("OutlookExpress");
			if (IsEudoraInstalled()) availableClients.Add("Eudora");
			if (IsOutlookInstalled()) availableClients.Add("Outlook");
			if (IsThunderbirdInstalled()) availableClients.Add("ThunderBird");
            if (IsPocoInstalled()) availableClients.Add("Poco");
		}

		private bool IsOutlookInstalled()
		{
			try
			{
				Microsoft.Win32.RegistryKey key =
					Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
					@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\OUTLOOK.EXE");
				// OpenSubKey returns null when the App Paths key is absent, and GetValue returns
				// null when there is no Path value. Either case throws here and the catch turns it
				// into false, as does an empty Path string.
				if (key.GetValue("Path").ToString().Length > 0)
				{
					return true;
				}							 
				return false;
			}
			catch
			{
				return false;
			}
		}

		private bool IsOutlookExpressInstalled()
		{
			try
			{				
				Microsoft.Win32.RegistryKey key =
					Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
					@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\MSIMN.EXE");
				if (key.GetValue("Path").ToString().Length > 0)
				{
					return true;
				}
				return false;
			}
			catch
			{
				return false;
			}
		}

		private bool IsThunderbirdInstalled()
		{
			try
			{
				Microsoft.Win32.RegistryKey key =
					Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
					@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\THUNDERBIRD.EXE");
				if (key.GetValue("Path").ToString().Length > 0)
				{
					return true;
				}
				return false;
			}
			catch
			{
				return false;
			}
		}

        private Boolean IsPocoInstalled()
        {
            try
            {                
                // Unlike the other probes, this one reads the current user's hive and only needs
                // the key to exist; no value is read.
                Microsoft.Win32.RegistryKey key =
                    Microsoft.Win32.Registry.CurrentUser.OpenSubKey
                        ("SOFTWARE\\Poco Systems Inc");
                // A missing key gives null rather than an exception, so this test, not the catch,
                // yields false in that case.
                if (key != null)
                {
                    return true;
                }
                return false;
            }
            catch
            {
                return false;
            }
        }

		private bool IsEudoraInstalled()
		{
			try
			{
				Microsoft.Win32.RegistryKey key =
					Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
					@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Eudora.exe");
				if (key.GetValue("Path").ToString().Length > 0)
				{
					return true;
				}
				return false;
			}
			catch
			{
				return false;
			}
		}
	}
}
