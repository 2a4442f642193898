/*
 * Models one node in a folder tree: the folder's own Data record plus its contained items and
 * child folders. The constructor copies the flag, name, type and file values from the given record
 * into the folder's own data field and starts with empty item and child lists. AddFolder appends a
 * child and remembers it, so GetLast returns the child added most recently, which lets a builder
 * keep attaching nested content to that folder.
 */
using Valvalin.Eudora;
using System.Collections.Generic;

namespace Valvalin.Eudora
{
    public class EFolder
    {
        #region Fields
        /// <summary>
        /// Null until the first AddFolder call.
        /// </summary>
        private EFolder lastFolder;
        private Data data;
        private List<Data> items;
        private List<EFolder> folders;
        #endregion
        #region Constructor
        public EFolder(Data d)
        {
            this.data.flag = d.flag;
            this.data.name = d.name;
            this.data.type = d.type;
            this.data.file = d.file;
            this.items = new List<Valvalin.Eudora.Data>();
            this.folders = new List<Valvalin.Eudora.EFolder>();
        }
        #endregion
        #region Method
        public EFolder GetLast()
        {
            return this.lastFolder;
        }
        #endregion
        #region Properties
        public string Name
        {
            get { return this.data.name; }
            set { this.data.name = value; }
        }
        public string File
        {
            get { return this.data.file; }
            set { this.data.file = value; }
        }
        public string Type
        {
            get { return this.data.type; }
            set { this.data.type = value; }
        }
        public string Flag
        {
            get { return data.flag; }
            set { data.flag = value; }
        }
        //Items
        public void AddItem(Data d) { this.items.Add(d); }
        //Folders
        public void AddFolder(EFolder f)
        {
            this.folders.Add(f);
            this.lastFolder = f;
        }
        #endregion
        #region Property Getters
        /// <summary>
        /// Returns the live list, so changes made by callers alter this folder's contents.
        /// </summary>
        public List<Data> GetItems { get { return this.items; } }
        public List<EFolder> GetFolders { get { return this.folders; } }
        #endregion
    }
}
