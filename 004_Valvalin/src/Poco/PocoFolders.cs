using System;
using System.Collections;

namespace Valvalin.Poco
{
	/// <summary>
	/// Holds only the mail path; folders are read each time an enumerator is requested.
	/// </summary>
	public class PocoFolders : IFolders
	{
		private string folderPath;
		private ArrayList folders = new ArrayList();
		public PocoFolders()
		{

		}

		public void SetFolderMailPath(string path)
		{
			folderPath = path;
		}
		/// <summary>
		/// This method serves as the generic enumerator for passing folder names to the main
		/// builder class.
		/// </summary>
		/// <returns></returns>
		public IFoldersEnumerator GetEnumerator()
		{
			// Each call enumerates the path again, so changes on disk show up between
			// enumerations; the path is null until SetFolderMailPath is called.
			PocoFoldersEnumerator foldersEnumerator = new PocoFoldersEnumerator();
			foldersEnumerator.EnumFolders(folderPath);
			return foldersEnumerator;
		}
		public event EventHandler<Common.ImportEventArgs> FolderCreatedEvent;
	}
}
