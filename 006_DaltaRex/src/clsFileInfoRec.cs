/*
 * Holds one installed update file's name, timestamp and byte size, and turns it into a
 * DetailFileInfo XML element and back; the software update config file packages one element per
 * record.
 */
using System;
using System.Xml;

namespace DaltaRex
{
	/// <summary>
	/// File information record kept in the Software Update file
	/// </summary>
	public class clsFileInfoRec
	{
		private	string mstrFileName;
		private	DateTime mdtmFileDate;
		private	int mi32FileSize;

		public string strFileName
		{
			// The name is trimmed on every read, so padded names still match and build clean
			// paths; a null name throws here.
			get { return mstrFileName.Trim(); }
			set { mstrFileName = value; }
		}
		public DateTime dtmFileDate
		{
			get { return mdtmFileDate; }
			set { mdtmFileDate = value; }
		}
		public int  i32FileSize
		{
			get { return mi32FileSize; }
			set { mi32FileSize = value; }
		}

		public clsFileInfoRec()
		{
		}

		#region Packaging

		/// <summary>
		/// Package up the XML
		/// </summary>
		public int Package(XmlDocument doc, XmlNode root)
		{
			XmlNode node  = clsCommon.AddNode(doc, root,"DetailFileInfo");
			clsCommon.AddNodeAndText(doc, node,"FileName", mstrFileName);
			// Invariant culture lets Unpackage parse the date on any machine locale.
			clsCommon.AddNodeAndText(doc, node,"FileDate", mdtmFileDate.ToString(System.Globalization.CultureInfo.InvariantCulture));
			clsCommon.AddNodeAndText(doc, node,"FileSize", mi32FileSize.ToString());

			return 0;
		}

		public int Unpackage(XmlNode node)
		{
			mstrFileName = clsCommon.GetNodeValue(node,"FileName");
			// Bad date or size text makes these parses throw; the config file's Unpackage catches
			// that.
			mdtmFileDate = DateTime.Parse(clsCommon.GetNodeValue(node,"FileDate"), System.Globalization.CultureInfo.InvariantCulture);
			mi32FileSize = int.Parse(clsCommon.GetNodeValue(node,"FileSize"));

			return 0;
		}

		#endregion //Packaging
	}
}
