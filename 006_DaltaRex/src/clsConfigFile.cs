using System;
using System.IO;
using System.Text;
using System.Xml;

namespace DaltaRex
{
	/// <summary>
	/// Handles reading from and writing to the encrypted configuration file
	/// </summary>
	public class clsConfigFile
	{
		private XmlDocument xmlDoc;
		private string mstrFileName;
		private bool blnErrorLoading;
		
		public String strMachineID
		{
			get{return GetStrValue("Data", "MachineID", "");}
			set{SetValue("Data", "MachineID", value);}
		}
		public int intNumberSamples
		{
			get{return GetIntValue("Data", "NumberSamples", 0);}
			set{SetValue("Data", "NumberSamples",value.ToString());}
		}
		public int intTotalDataPerSec
		{
			get{return GetIntValue("Data", "TotalData", 0);}
			set{SetValue("Data", "TotalData",value.ToString());}
		}
				
		
		public clsConfigFile(string strFileName)
		{
			int i32RtrnVal;
			XmlNode root, docElem;

			mstrFileName = strFileName;
			blnErrorLoading = false;

			//Read the file
			i32RtrnVal = ReadConfig();
			if(i32RtrnVal != 0) //The file might not exist then create it
			{
				if(File.Exists(mstrFileName) == false) //Not exists? Good.
				{
					xmlDoc = new XmlDocument();
					
					// create the XML declaration
					xmlDoc.AppendChild(xmlDoc.CreateProcessingInstruction("xml", "version=\'1.0\'"));

					//Create the root node that always exists
					docElem = xmlDoc.CreateNode(XmlNodeType.Element, "xml", null);
					xmlDoc.AppendChild(docElem);

					root = clsCommon.AddNode(xmlDoc, docElem, "Data");

					clsCommon.AddNodeAndText(xmlDoc, root, "MachineID", Guid.NewGuid().ToString());
					clsCommon.AddNodeAndText(xmlDoc, root, "NumberSamples", "0");
					clsCommon.AddNodeAndText(xmlDoc, root, "TotalData", "0");
					
					//Write the new file and lock it up
					blnErrorLoading = false; //A new file has no loading error, so it can be written
					WriteConfig();
				}
				else //The file probably got corrupt
				{
					blnErrorLoading = true;
					xmlDoc = new XmlDocument(); //Reads give the defaults
					xmlDoc.AppendChild(xmlDoc.CreateNode(XmlNodeType.Element, "xml", null));
				}
			}
		}

		public int WriteConfig()
		{	
			if(blnErrorLoading == true) //A file that did not load is not overwritten
			{
				return 0;
			}
			
			FileStream fs = new FileStream(mstrFileName, System.IO.FileMode.Create, FileAccess.Write, System.IO.FileShare.None); 
			StreamWriter sw = new StreamWriter(fs, System.Text.Encoding.ASCII);
			
			string strData;
			//Get the encrypted string
			clsEncryption Encrypt = new clsEncryption();
			strData = xmlDoc.InnerXml;

			sw.WriteLine(Encrypt.EncryptData(strData));
			sw.Flush();
			sw.Close();
			fs.Close();

			return 0;
		}

		public int ReadConfig()
		{
			FileStream fs;
			string strData;

			// initialize the decryptor
			clsEncryption Encrypt = new clsEncryption();

			//Try to open the file
			try
			{
				//Open the' file
				fs = new FileStream(mstrFileName, System.IO.FileMode.Open, FileAccess.Read, System.IO.FileShare.None); 
			
				//Read out the packaged data
				StreamReader sr = new StreamReader(fs, System.Text.Encoding.ASCII);
				strData = sr.ReadToEnd();
				sr.Close();
				fs.Close();

				//Parse the incoming data into a string
				xmlDoc = new XmlDocument();
				xmlDoc.LoadXml(Encrypt.DecryptData(strData));
			}
			catch
			{
				//Could not open the file for some reason
				return -1;
			}

			return 0;
		}

		private int GetIntValue(String strSection, String element, int intDefaultValue)
		{
			int intValue;
			XmlNode root, docElem;

			//Make sure that the appropriate section is created--even if it is currently blank
			bool blnIsNode = clsCommon.IsNode(xmlDoc, "//" + strSection);
			if (!blnIsNode)
			{
				docElem = xmlDoc.SelectSingleNode("//xml");
				root = clsCommon.AddNodeAndText(xmlDoc, docElem, strSection, "");
			}

			//If there is nothing there then return the default now instead of generating an error later
			blnIsNode = clsCommon.IsNode(xmlDoc, "//" + strSection + "//" + element);
			if(!blnIsNode)
			{
				return intDefaultValue;
			}		

			string strNode = "//" + strSection + "//" + element;
			intValue = int.Parse(clsCommon.GetNodeValue(xmlDoc, strNode));
		
			return intValue;
		}

		private string GetStrValue(String strSection, String element, String strDefaultValue)
		{
			string strValue;
			XmlNode root, docElem;

			//Make sure that the appropriate section is created--even if it is currently blank
			bool blnIsNode = clsCommon.IsNode(xmlDoc, "//" + strSection);
			if (!blnIsNode)
			{
				docElem = xmlDoc.SelectSingleNode("//xml");
				root = clsCommon.AddNodeAndText(xmlDoc, docElem, strSection, "");
			}

			//If there is nothing there then return the default now instead of generating an error later
			blnIsNode = clsCommon.IsNode(xmlDoc, "//" + strSection + "//" + element);
			if(!blnIsNode)
			{
				return strDefaultValue;
			}		

			string strNode = "//" + strSection + "//" + element;
			strValue = clsCommon.GetNodeValue(xmlDoc, strNode);
		
			return strValue;
		}

		private int SetValue(String section, String element, string strValue)
		{
			XmlNode root;

			//Make an area in the .cfg if is isn't there
			root = xmlDoc.SelectSingleNode("//" + section);
			if(root == null)
			{
				root = clsCommon.AddNode(xmlDoc, xmlDoc.SelectSingleNode("//xml"), section);
				clsCommon.AddNodeAndText(xmlDoc, root, element, strValue);
			}
			else
			{
				//Set the value of the element
				clsCommon.SetNodeValue(xmlDoc, "//" + section + "//" + element, strValue);
			}
			
			return 0;
		}
	}
}
