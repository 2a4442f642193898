/*
 * Represents one request as an XML envelope with a fixed RequestHeader. Package writes the header
 * fields under a root element named "xml" and lets an attached cReqSecondary add its own nodes;
 * reading strXML re-runs it each time. Unpackage reverses this: it loads the text, reads the
 * header through clsCommon's XPath helpers, and uses the request number to create and fill the
 * matching secondary type. Errors from parsing are reported through return codes and the public
 * error fields rather than thrown.
 */
using System;
using System.Xml;

namespace DaltaRex
{
    [System.Serializable]
    class clsMSRequest
    {
        /// <summary>
        /// Request numbers written to RequestNbr; Unpackage builds a secondary object only for the
        /// two software-update values, so SendProgramException leaves cReqSecondary untouched.
        /// </summary>
        public enum ReqMailServer
        {
            ClientSoftwareUpdate = 8200,
            GetClientSoftwareUpdate = 8300,
            SendProgramException = 9999
        }

        /// <summary>
        /// These three are filled only by Unpackage; mintErrorCode is set only for an empty input
        /// string.
        /// </summary>
        public string mstrErrorString;                  //  output
        public int mintErrorCode;                       //  output on error
        public string mstrErrorStack;                   //  output on error

        //Request Header (Required) Version 1
        int mintRequestNbr;
        /// <summary>
        /// Fixed at 1 and not written by Package.
        /// </summary>
        public int intVersion { get { return 1; } }        //  read only
        public int intRequestNbr { get { return mintRequestNbr; } set { mintRequestNbr = value; } }
        string mstrClientIPAddr;
        public string strClientIPAddr { get { return mstrClientIPAddr; } set { mstrClientIPAddr = value; } }
        string mstrClientVersion;
        public string strClientVersion { get { return mstrClientVersion; } set { mstrClientVersion = value; } }
        string mstrClientExecutableName;
        public string strClientExecutableName { get { return mstrClientExecutableName; } set { mstrClientExecutableName = value; } }
        string mstrClientSignature;
        public string strClientSignature { get { return mstrClientSignature; } set { mstrClientSignature = value; } }
        string mstrControlVersion;
        public string strControlVersion { get { return mstrControlVersion; } set { mstrControlVersion = value; } }
        string mstrMachineID;
        /// <summary>
        /// Stored in mstrMachineID and written as the WorkstationID element.
        /// </summary>
        public string strWorkstationID { get { return mstrMachineID; } set { mstrMachineID = value; } }
        string mstrUserID;
        public string strUserID { get { return mstrUserID; } set { mstrUserID = value; } }
        string mstrUserPassword;
        public string strUserPassword { get { return mstrUserPassword; } set { mstrUserPassword = value; } }
        int mintApplVersion;
        public int intApplVersion { get { return mintApplVersion; } set { mintApplVersion = value; } }
        int mintReturnCode;
        public int intReturnCode { get { return mintReturnCode; } set { mintReturnCode = value; } }
        string mstrErrorDesc;
        public string strErrorDesc { get { return mstrErrorDesc; } set { mstrErrorDesc = value; } }
        int mintSecondaryCnt;
        /// <summary>
        /// Written as given; Package does not derive it from cReqSecondary.
        /// </summary>
        public int intSecondaryCnt { get { return mintSecondaryCnt; } set { mintSecondaryCnt = value; } }

        string mstrXML;
        /// <summary>
        /// Each read rebuilds the XML from the current field values, so later changes show up and
        /// nothing is cached between reads.
        /// </summary>
        public string strXML
        {
            get
            {
                Package();
                return mstrXML;
            }
        }

        /// <summary>
        /// When set, its Package adds nodes under the same root element, after the header.
        /// </summary>
        public clsRequestSecondaryBase cReqSecondary;
        //--------------------------------------------------------------------
        public clsMSRequest()
        //--------------------------------------------------------------------
        {
            // ApplVersion starts at 1; every string field stays null until set.
            mintApplVersion = 1;
        }
        //--------------------------------------------------------------------
        public clsMSRequest(int intRequestNbr)
        //--------------------------------------------------------------------
        {
            // Like the default constructor, but with the request number preset.
            mintRequestNbr = intRequestNbr;
            mintApplVersion = 1;
        }
        //--------------------------------------------------------------------
        public clsMSRequest(string strXMLRequestData)
        //--------------------------------------------------------------------
        {
            // The return code is discarded, so after this constructor a failure shows only in
            // mstrErrorString (and in mintErrorCode for an empty string).
            this.Unpackage(strXMLRequestData);
        }
        //--------------------------------------------------------------------
        private int Package()
        //--------------------------------------------------------------------
        {
            XmlNode nodRequestHeader;
            XmlDocument documentXML = new XmlDocument();

            // The declaration comes first, then a single root element named "xml" that holds the
            // header and any secondary nodes.
            documentXML.AppendChild(documentXML.CreateProcessingInstruction("xml", "version='1.0'"));
            XmlNode element = documentXML.CreateNode(XmlNodeType.Element, "xml", null);
            documentXML.AppendChild(element);

            //Add Request Header
            nodRequestHeader = clsCommon.AddNode(documentXML, element, "RequestHeader");

            // Elements are written in this fixed order, while Unpackage finds them by name, so the
            // order does not matter when reading.
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "RequestNbr", mintRequestNbr.ToString());
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ClientIPAddr", mstrClientIPAddr);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ClientVersion", mstrClientVersion);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "EXEName", mstrClientExecutableName);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ClientSignature", mstrClientSignature);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ControlVersion", mstrControlVersion);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "WorkstationID", mstrMachineID);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "UserID", mstrUserID);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "UserPassword", mstrUserPassword);
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ApplVersion", mintApplVersion.ToString());
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "SecondaryCnt", mintSecondaryCnt.ToString());
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ReturnCode", mintReturnCode.ToString());
            clsCommon.AddNodeAndText(documentXML, nodRequestHeader, "ErrorDesc", mstrErrorDesc);

            //Add individual requests if they exist
            if (cReqSecondary != null)
            {
                // The secondary object receives the document and the root element so that it can
                // add its own nodes.
                cReqSecondary.Package(documentXML, element);
            }

            //Store the XML
            mstrXML = documentXML.InnerXml;
            return 0;
        }

        //--------------------------------------------------------------------
        public int Unpackage(string strXML)
        //--------------------------------------------------------------------
        {
            // A null string fails on the Length check inside the try, so it returns
            // XMLUnpackageError rather than throwing.
            XmlDocument documentXML = new XmlDocument();

            try
            {
                //Add this to fix problem parsing values passed by PHP programs
                if (strXML.Length == 0)
                {
                    // An empty string returns RequestIsEmpty before any XML parsing.
                    mstrErrorString = "Request String is empty";
                    mintErrorCode = (int)clsError.Code.RequestIsEmpty;
                    return mintErrorCode;
                }



                //Load the string into the XML document
                documentXML.LoadXml(strXML);

                //Get Request header
                mintRequestNbr = Int32.Parse(clsCommon.GetNodeValue(documentXML, "//RequestHeader//RequestNbr"));
                mstrClientIPAddr = clsCommon.GetNodeValue(documentXML, "//RequestHeader//ClientIPAddr");
                mstrClientVersion = clsCommon.GetNodeValue(documentXML, "//RequestHeader//ClientVersion");
                mstrClientSignature = clsCommon.GetNodeValue(documentXML, "//RequestHeader//ClientSignature");
                mstrClientExecutableName = clsCommon.GetNodeValue(documentXML, "//RequestHeader//EXEName");
                mstrControlVersion = clsCommon.GetNodeValue(documentXML, "//RequestHeader//ControlVersion");
                mstrMachineID = clsCommon.GetNodeValue(documentXML, "//RequestHeader//WorkstationID");
                mstrUserID = clsCommon.GetNodeValue(documentXML, "//RequestHeader//UserID");
                mstrUserPassword = clsCommon.GetNodeValue(documentXML, "//RequestHeader//UserPassword");
                // A missing numeric node reads as "", and Int32.Parse throws on it, so RequestNbr,
                // ApplVersion, SecondaryCnt and ReturnCode must be present and numeric. The string
                // fields simply become "" when absent. Fields assigned before a failed parse keep
                // their new values.
                mintApplVersion = Int32.Parse(clsCommon.GetNodeValue(documentXML, "//RequestHeader//ApplVersion"));

                mintSecondaryCnt = Int32.Parse(clsCommon.GetNodeValue(documentXML, "//RequestHeader//SecondaryCnt"));

                mintReturnCode = Int32.Parse(clsCommon.GetNodeValue(documentXML, "//RequestHeader//ReturnCode"));
                mstrErrorDesc = clsCommon.GetNodeValue(documentXML, "//RequestHeader//ErrorDesc"); // a node does not have to exist here


                // The matching secondary class parses the whole XML string again on its own; any
                // other request number leaves cReqSecondary as it was.
                switch (mintRequestNbr)
                {
                    case (int)clsMSRequest.ReqMailServer.ClientSoftwareUpdate:
                        {
                            clsMSRequestClientSoftwareUpdate cMSRequestClientSoftwareUpdate = new clsMSRequestClientSoftwareUpdate();
                            cMSRequestClientSoftwareUpdate.Unpackage(strXML);
                            this.cReqSecondary = cMSRequestClientSoftwareUpdate;
                            break;
                        }
                    case (int)clsMSRequest.ReqMailServer.GetClientSoftwareUpdate:
                        {
                            clsMSRequestGetClientSoftwareUpdate cMSRequestGetClientSoftwareUpdate = new clsMSRequestGetClientSoftwareUpdate();
                            cMSRequestGetClientSoftwareUpdate.Unpackage(strXML);
                            this.cReqSecondary = cMSRequestGetClientSoftwareUpdate;
                            break;
                        }
                }
            }
            catch (Exception oError)
            {
                // Any exception from loading or parsing ends up here, returning XMLUnpackageError
                // with the message and stack trace kept.
                mstrErrorString = oError.Message;
                mstrErrorStack = oError.StackTrace;
                return (int)clsError.Code.XMLUnpackageError;
            }
            // 0 means the header, and any secondary request, parsed without an exception.
            return 0;

        }
    }
}
