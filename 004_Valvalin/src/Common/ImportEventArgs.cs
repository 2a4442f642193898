using System;

namespace Valvalin.Common
{
    /// <summary>
    /// What was imported: a folder or a message, named.
    /// </summary>
    public class ImportEventArgs : EventArgs
    {
        private string name;

        public ImportEventArgs(string name)
        {
            this.name = name;
        }

        public string Name { get { return name; } }
    }
}
