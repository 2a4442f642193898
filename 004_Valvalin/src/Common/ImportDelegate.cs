/*
 * Abstract base that raises a Status event carrying FolderEventArgs whenever a subclass or caller
 * invokes OnChange.
 */
using System;

namespace Valvalin.Common
{
	/// <summary>
	/// ImportDelegate
	/// </summary>
	public abstract class ImportDelegate
	{
		public delegate void ImportEventHandler(object sender, FolderEventArgs e);
		private event ImportEventHandler importEvent;
		
		public event ImportEventHandler Status
		{
			add
			{
				importEvent += value;
			}
			remove
			{
				importEvent -= value;
			}
		}
		
		public virtual void OnChange(FolderEventArgs e)
		{
			// With no subscribers the change is not raised at all. Only a console line is written.
			if (importEvent != null)
				importEvent(this, e);
			else
				Console.WriteLine("Nobody is listening.");
		}
	}
}
