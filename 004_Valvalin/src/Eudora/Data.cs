namespace Valvalin.Eudora
{
	/// <summary>
	/// Structure that holds Content Disposition Header information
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
