/*
 * Observer hook: callers subscribe parameterless handlers through OnFolderCreate, and Notify
 * invokes whatever is subscribed.
 */
namespace Valvalin.Common
{
	/// <summary>
	/// FolderMonitor
	/// </summary>
	public class FolderMonitor
	{
		public delegate void FolderMonitorDelegate();
		private event FolderMonitorDelegate onFolderCreate;
		
		public event FolderMonitorDelegate OnFolderCreate
		{
			add
			{
				onFolderCreate += value;
			}
			remove
			{
				onFolderCreate -= value;
			}
		}
		
		//*********************************************
		// Signals Observers.
		//*********************************************
		public void Notify()
		{
			// The event is null when nobody is subscribed, and invoking it then would throw.
			if (onFolderCreate != null)
			{
				onFolderCreate();
			}
		}
	}
}
