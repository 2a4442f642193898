using System;
using System.Xml;

namespace DaltaRex
{
	/// <summary>
	/// The secondary record of a request: the part that depends on the request number.
	/// </summary>
	[Serializable()]
	internal abstract class clsRequestSecondaryBase
	{
		public abstract int Package(XmlDocument doc, XmlNode root);
	}
}
