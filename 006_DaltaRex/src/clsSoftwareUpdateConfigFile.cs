/*
 * Keeps the local record of installed update files in a one-line XML file: the last update time, a
 * file count and one clsFileInfoRec per file. The constructor reads the file at once, and if that
 * fails it writes a fresh file with the blank date, which the update thread treats as a sign to
 * download everything. Package and Unpackage convert the fields to XML and back, while Write and
 * Read move that text to and from disk as ASCII.
 */
using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Collections;

namespace DaltaRex
{
	/// <summary>
	/// Handles reading from and writing to the the Software Update file
	/// </summary>
	internal class clsSoftwareUpdateConfigFile
	{	
		public string             mstrFileName;
		public string             mstrErrorString;
		private DateTime               mdtmLastUpdate; //This is tied to our data also
		private int                    mi32FileCnt;
		private ArrayList              maryFileRecs;


		public clsFileInfoRec[] FileRecs
		{
			get
			{
				// A copied array is returned, so looping over it while records are added is
				// unaffected.
				return (clsFileInfoRec[]) maryFileRecs.ToArray(typeof(clsFileInfoRec));
			}
		}

		public void AddFileInfoDetail(clsFileInfoRec cRec)
		{
			maryFileRecs.Add(cRec);
		}

		public DateTime dtmLastUpdate
		{
			get
			{
				return mdtmLastUpdate;
			}
			set
			{
				mdtmLastUpdate = value;
			}
		}
		public int i32FileCnt
		{
			get
			{
				return mi32FileCnt;
			}
			set
			{
				mi32FileCnt = value;
			}
		}
		public clsSoftwareUpdateConfigFile(string strFileName)
		{
			maryFileRecs = new ArrayList();

			mstrFileName = strFileName;
			// If the read fails, the fields get defaults and a new file is written; a failure of
			// that write only shows in mstrErrorString.
			int i32Rtrn = Read();
			if(i32Rtrn != 0)
			{
				mi32FileCnt =0;
				mdtmLastUpdate = clsCommon.dtmDefaultBlankDate;
				Write();
			}
		}

		public void Clear()
		{
			mdtmLastUpdate = clsCommon.dtmDefaultBlankDate;
			mi32FileCnt =0;
			// A new list is made instead of clearing the old one, so arrays already taken from
			// FileRecs keep their records.
			maryFileRecs = new ArrayList();
		}

		public int Write()
		{
			try
			{
				// Create truncates an existing file, so each write replaces all of its content.
				FileStream fs = new FileStream(mstrFileName, System.IO.FileMode.Create, FileAccess.Write, System.IO.FileShare.None); 
				StreamWriter sw = new StreamWriter(fs, System.Text.Encoding.ASCII);
				sw.WriteLine(Package());
				sw.Flush();
				sw.Close();
				fs.Close();
			}
			catch(Exception err)
			{
				mstrErrorString = err.Message;
				return -1;
			}
	
			return 0;
		}

		public int Read()
		{
			try
			{
				//Open the file
				FileStream fs = new FileStream(mstrFileName, FileMode.Open, FileAccess.Read, FileShare.None);
				string strData;
				StreamReader sr = new StreamReader(fs, System.Text.Encoding.ASCII);
				// Only the first line is read, which works because Write puts the whole XML on one
				// line.
				strData = sr.ReadLine();
				sr.Close();
				fs.Close();

				//Read the data
				Unpackage(strData);
			}
			catch(Exception err)
			{
				mstrErrorString = err.Message + " file " + mstrFileName;
				return -1;
			}

			return 0;
		}

		//=============================================
		// Packaging
		//=============================================
		private string Package()
		{

			XmlDocument doc = new XmlDocument();

			// create the XML declaration
			doc.AppendChild(doc.CreateProcessingInstruction("xml", "version=\'1.0\'"));

			//Create the root node that always exists
			XmlNode docElem = doc.CreateNode(XmlNodeType.Element, "xml", null);
			doc.AppendChild(docElem);

			//------ Data Payload ------ //
			XmlNode node  = clsCommon.AddNode(doc,docElem,"UpdateInfo");
			clsCommon.AddNodeAndText(doc, node,"LastUpdate", mdtmLastUpdate.ToString(System.Globalization.CultureInfo.InvariantCulture));
			clsCommon.AddNodeAndText(doc, node,"FileCnt",mi32FileCnt.ToString());
		
			for(int i32Index = 0; i32Index < maryFileRecs.Count; i32Index++)
			{
				clsFileInfoRec FileRec = (clsFileInfoRec) maryFileRecs[i32Index];
				// Detail elements are siblings of UpdateInfo under the root, which Unpackage
				// matches with //DetailFileInfo.
				FileRec.Package(doc, docElem);
			}

			return doc.InnerXml;
		}

		private int Unpackage(string strXML)
		{
			XmlDocument doc = new XmlDocument();
			// A parse failure here is outside the try and reaches Read's catch, which returns -1.
			doc.LoadXml(strXML);

			try
			{
				//The Data
				mi32FileCnt = int.Parse(clsCommon.GetNodeValue(doc,"//UpdateInfo//FileCnt"));
				mdtmLastUpdate  = DateTime.Parse(clsCommon.GetNodeValue(doc,"//UpdateInfo//LastUpdate"), System.Globalization.CultureInfo.InvariantCulture);
			
				XmlNodeList nodes = doc.SelectNodes("//DetailFileInfo");
				foreach (XmlNode nd in nodes)
				{
					clsFileInfoRec FileRec = new clsFileInfoRec();
					FileRec.Unpackage(nd);
					// Records are appended, so reading into an instance that already holds records
					// adds the file's records again.
					maryFileRecs.Add(FileRec);
				}

			}
			catch(System.Exception)
			{
			}
			
			// Errors in the fields or records are swallowed: values read before the failure stay
			// and 0 is returned.
			return 0;
		}
	}
}
