using System;
using System.Xml;

namespace DaltaRex
{
	/// <summary>
	/// File information record of a software update request.
	/// </summary>
	[Serializable()]
	internal class clsMSRequestFileInfoRec : clsRequestSecondaryBase
	{
		//=============================================
		// Local Variable Declarations
		//=============================================

		private	string mstrFileName;
		private	DateTime mdtmFileDate;
		private	int mi32FileSize;
		
		//=============================================
		// Property Implementation
		//=============================================

		public string strFileName
		{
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

		//=============================================
		// Constructors, Initializers & Destructors
		//=============================================

		// no constructor needed

		#region Packaging
		
		/// <summary>
		/// Package up the XML
		/// </summary>
		public override int Package(XmlDocument doc, XmlNode root)
		{
			


			//--- Package up the header ---//
			XmlNode node  = clsCommon.AddNode(doc, root,"RequestSecondaryDetailFileInfo");
			clsCommon.AddNodeAndText(doc, node,"FileName", mstrFileName);
			clsCommon.AddNodeAndText(doc, node,"FileDate", mdtmFileDate.ToString());
			clsCommon.AddNodeAndText(doc, node,"FileSize", mi32FileSize.ToString());


			return 0;
		}

		public int Unpackage(XmlNode node)
		{

			//------ Unpackage & validate the Header ---//
			mstrFileName = clsCommon.GetNodeValue(node,"FileName");
			mdtmFileDate = clsCommon.GetNodeValueAsDateTime(node,"FileDate");
			mi32FileSize = clsCommon.GetNodeValueAsInt32(node,"FileSize");			

			return 0;
		}

		#endregion //Packaging
	}
}
