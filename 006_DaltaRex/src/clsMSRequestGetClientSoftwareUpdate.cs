/*
 * Carries one update file through the XML exchange with the server: the request sets the file
 * name, Package writes all four fields under a RequestSecondaryGetFile node, and Unpackage fills
 * them back in from the answer's text. One class serves as both request and answer, so a request
 * sends whatever date, size and data the object holds alongside the name.
 */
using System;
using System.Xml;

namespace DaltaRex
{
	/// <summary>
	/// Request for one software update file, and the file in the answer.
	/// </summary>
	[Serializable()]
	internal class clsMSRequestGetClientSoftwareUpdate : clsRequestSecondaryBase
	{
		//=============================================
		// Local Variable Declarations
		//=============================================
		private string   mstrFileName;
		private DateTime mdtmFileDate;
		private int      mi32FileSize;
		private string   mstrRtrnFileData;

		//=============================================
		// Property Implementation
		//=============================================
		public string strFileName
		{
			get { return mstrFileName; }
			set { mstrFileName = value; }
		}
		public DateTime dtmFileDate
		{
			get { return mdtmFileDate; }
			set { mdtmFileDate = value; }
		}
		public int i32FileSize
		{
			get { return mi32FileSize; }
			set { mi32FileSize = value; }
		}
		/// <summary>
		/// The file's bytes in Base64.
		/// </summary>
		public string strRtrnFileData
		{
			get { return mstrRtrnFileData; }
			set { mstrRtrnFileData = value; }
		}

		#region Packaging

		/// <summary>
		/// Package up the XML
		/// </summary>
		public override int Package(XmlDocument doc, XmlNode root)
		{
			XmlNode node = clsCommon.AddNode(doc, root, "RequestSecondaryGetFile");
			clsCommon.AddNodeAndText(doc, node, "FileName", mstrFileName);
			// ToString() without a format uses the current culture, so this text depends on the
			// settings of the machine that packages it.
			clsCommon.AddNodeAndText(doc, node, "FileDate", mdtmFileDate.ToString());
			clsCommon.AddNodeAndText(doc, node, "FileSize", mi32FileSize.ToString());
			clsCommon.AddNodeAndText(doc, node, "FileData", mstrRtrnFileData);

			return 0;
		}

		public int Unpackage(string strXML)
		{
			XmlDocument doc = new XmlDocument();
			doc.LoadXml(strXML);

			// The "//" path searches the whole document, so the node is found at any depth, and
			// the first match wins.
			XmlNode node = doc.SelectSingleNode("//RequestSecondaryGetFile");
			// With no such node the fields keep their earlier values and 0 is still returned, so
			// the result does not show whether anything was read.
			if(node != null)
			{
				mstrFileName = clsCommon.GetNodeValue(node, "FileName");
				mdtmFileDate = clsCommon.GetNodeValueAsDateTime(node, "FileDate");
				mi32FileSize = clsCommon.GetNodeValueAsInt32(node, "FileSize");
				mstrRtrnFileData = clsCommon.GetNodeValue(node, "FileData");
			}

			return 0;
		}

		#endregion //Packaging
	}
}
