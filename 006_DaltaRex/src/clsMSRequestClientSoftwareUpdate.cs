/*
 * Holds the update server's answer to a software update listing: a header with request version,
 * file count and last update time, plus one file info record per file. Package writes the header
 * and then each record as a sibling under the same root, and Unpackage reads them back. The update
 * thread compares the header time and each record's date with the local config to choose which
 * files to fetch.
 */
using System;
using System.Xml;
using System.Collections;

namespace DaltaRex
{
	/// <summary>
	/// Summary description for clsMSRequestClientSoftwareUpdate.
	/// </summary>
	[Serializable()]
	internal class clsMSRequestClientSoftwareUpdate : clsRequestSecondaryBase
	{
		//=============================================
		// Local Variable Declarations
		//=============================================
		private int     mi32ReqVer;
		private int     mi32FileCnt;
		private DateTime mdtmLastUpdate;
		private ArrayList             marrReqFileInfoRecs;
		
		//=============================================
		// Property Implementation
		//=============================================
		public int i32ReqVer
		{
			get { return mi32ReqVer; }
			set { mi32ReqVer = value; }
		}
		public int  i32FileCnt
		{
			get { return mi32FileCnt; }
			set { mi32FileCnt = value; }
		}
		public DateTime dtmLastUpdate
		{
			get { return mdtmLastUpdate; }
			set { mdtmLastUpdate = value; }
		}

		
		public clsMSRequestFileInfoRec[] FileInfoDetailRecs
		{
			get
			{
				// A new typed array is built on each call, so later adds or clears leave earlier
				// arrays as they were.
				return (clsMSRequestFileInfoRec[]) marrReqFileInfoRecs.ToArray(typeof(clsMSRequestFileInfoRec));
			}
		}

		public void AddFileInfoDetail(clsMSRequestFileInfoRec cRec)
		{
			marrReqFileInfoRecs.Add(cRec);
		}

		public int intRecordCntFileInfo
		{
			get {return marrReqFileInfoRecs.Count;}
		}

		public void RemoveAllFileInfoList()
		{
			marrReqFileInfoRecs.Clear();
		}

		//=============================================
		// Constructors, Initializers & Destructors
		//=============================================
		public clsMSRequestClientSoftwareUpdate()
		{
			mi32ReqVer = 1;
			marrReqFileInfoRecs = new ArrayList();
		}

		#region Packaging
		
		/// <summary>
		/// Package up the XML
		/// </summary>
		public override int Package(XmlDocument doc, XmlNode root)
		{
			//--- Package up the header ---//
			XmlNode node  = clsCommon.AddNode(doc,root,"RequestSecondaryHeader");
			clsCommon.AddNodeAndText(doc, node,"ReqVer",mi32ReqVer.ToString());
			clsCommon.AddNodeAndText(doc, node,"FileCnt", mi32FileCnt.ToString());
			// Unlike the local file info records, this time is formatted with the current culture.
			clsCommon.AddNodeAndText(doc, node,"LastUpdate", mdtmLastUpdate.ToString());

			for(int i32Index = 0; i32Index < marrReqFileInfoRecs.Count; i32Index++)
			{
				clsMSRequestFileInfoRec MSReqFileInfo = (clsMSRequestFileInfoRec) marrReqFileInfoRecs[i32Index];
				// Records go under root, not the header node, so Unpackage finds them with a
				// descendant path.
				MSReqFileInfo.Package(doc, root);
			}

		
			return 0;
		}

		public int Unpackage(string strXML)
		{
			XmlDocument doc = new XmlDocument();
			// Loading is outside the try, so text that is not well formed XML throws to the
			// caller.
			doc.LoadXml(strXML);

			//------ Unpackage & validate the Header ---//
			try
			{
				mi32ReqVer = clsCommon.GetNodeValueAsInt32(doc,"//RequestSecondaryHeader//ReqVer");
				mi32FileCnt  = clsCommon.GetNodeValueAsInt32(doc,"//RequestSecondaryHeader//FileCnt");
				mdtmLastUpdate  = clsCommon.GetNodeValueAsDateTime(doc,"//RequestSecondaryHeader//LastUpdate");

				XmlNodeList nodes = doc.SelectNodes("//RequestSecondaryDetailFileInfo");
				foreach (XmlNode nd in nodes)
				{
					clsMSRequestFileInfoRec MSFileInfoRec = new clsMSRequestFileInfoRec();
					MSFileInfoRec.Unpackage(nd);
					// Records are added to what the list already holds, so call
					// RemoveAllFileInfoList before reusing an instance.
					marrReqFileInfoRecs.Add(MSFileInfoRec);
				}

			}
			catch(System.Exception)
			{
			}
			
	
			// Failures inside the try are swallowed: 0 is returned even if the header or some
			// records were not read, and records parsed before the failure stay.
			return 0;
		}

		#endregion //Packaging
	}
}
