/*
 * Sends one request to the update server through a clsClientThread and returns the answer's
 * secondary record, or null with mstrErrorString and mintErrorCode set. Both public calls build a
 * clsMSRequest from its request number and go through SendRequest, which clears the error fields
 * first, so they describe only the latest call. A new public key sent by the server replaces the
 * one in the shared settings, which later requests then use.
 */
using System;

namespace DaltaRex
{
	/// <summary>
	/// Sends requests to the update server and hands back the answer's secondary record.
	/// </summary>
	internal class clsRequestProcessor
	{
		private clsSettings Settings;
		public string mstrErrorString;
		public int    mintErrorCode;

		public clsRequestProcessor(clsSettings cSettings)
		{
			Settings = cSettings;
			mstrErrorString = "";
			mintErrorCode = 0;
		}

		public clsMSRequestClientSoftwareUpdate Internal_RequestSoftwareUpdateInfo()
		{
			clsMSRequest MSRequest = new clsMSRequest((int)clsMSRequest.ReqMailServer.ClientSoftwareUpdate);
			// The as cast gives null also when the answer carries a record of another type, and
			// then the error fields stay cleared.
			return SendRequest(MSRequest, "ClientSoftwareUpdate") as clsMSRequestClientSoftwareUpdate;
		}

		public clsMSRequestGetClientSoftwareUpdate Internal_RequestGetSoftwareUpdateFile(string strFileName)
		{
			clsMSRequest MSRequest = new clsMSRequest((int)clsMSRequest.ReqMailServer.GetClientSoftwareUpdate);
			clsMSRequestGetClientSoftwareUpdate MSGetRequest = new clsMSRequestGetClientSoftwareUpdate();
			MSGetRequest.strFileName = strFileName;
			MSRequest.cReqSecondary = MSGetRequest;
			MSRequest.intSecondaryCnt = 1;
			return SendRequest(MSRequest, "GetClientSoftwareUpdate") as clsMSRequestGetClientSoftwareUpdate;
		}

		private clsRequestSecondaryBase SendRequest(clsMSRequest MSRequest, string strRequestName)
		{
			string strAnswer;
			mstrErrorString = "";
			mintErrorCode = 0;

			MSRequest.strClientVersion = Settings.ClientVersion;

			clsClientThread ClientThread = new clsClientThread(Settings.ServerAddress, Settings.ServerPort, Settings.DataTimeout, Settings.mstrPublicKey);
			try
			{
				strAnswer = ClientThread.SendRequest(MSRequest.strXML, strRequestName);
			}
			catch(Exception oError)
			{
				return Fail(oError.Message, (int)clsError.Code.CommunicationError);
			}

			// The key is stored before any error check, so it is kept even when the call fails
			// afterwards.
			if(ClientThread.mstrNewPublicKey.Length > 0)
			{
				Settings.mstrPublicKey = ClientThread.mstrNewPublicKey;
			}
			if(!String.IsNullOrEmpty(ClientThread.mstrErrorString))
			{
				return Fail(ClientThread.mstrErrorString, (int)clsError.Code.CommunicationError);
			}
			if(String.IsNullOrEmpty(strAnswer))
			{
				return Fail("The server's answer is empty", (int)clsError.Code.RequestIsEmpty);
			}

			clsMSRequest MSAnswer = new clsMSRequest(strAnswer);
			// A non-null error string from parsing the answer marks XML that could not be
			// unpacked.
			if(MSAnswer.mstrErrorString != null)
			{
				return Fail(MSAnswer.mstrErrorString, (int)clsError.Code.XMLUnpackageError);
			}
			// The server's own nonzero return code becomes the error code, with its description as
			// the text.
			if(MSAnswer.intReturnCode != 0)
			{
				return Fail(MSAnswer.strErrorDesc, MSAnswer.intReturnCode);
			}
			return MSAnswer.cReqSecondary;
		}

		private clsRequestSecondaryBase Fail(string strErrorString, int intErrorCode)
		{
			mstrErrorString = strErrorString;
			mintErrorCode = intErrorCode;
			return null;
		}
	}
}
