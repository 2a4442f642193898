namespace Valvalin.Eudora
{
	/// <summary>
	/// One mailbox line of descmap.pce: its name, type, file and flag
	/// </summary>
	public struct Data
	{
		/// <summary>
		/// Every field is a string, flag included; unset fields default to null.
		/// </summary>
		public string name;
		public string type;
		public string file;
		public string flag;
	}
}
