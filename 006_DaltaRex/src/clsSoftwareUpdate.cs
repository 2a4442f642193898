using System;
using System.IO;

namespace DaltaRex
{
	/// <summary>
	/// Summary description for clsSoftwareUpdate.
	/// </summary>
	internal class clsSoftwareUpdate
	{
		private clsSettings Settings;
		public string mstrErrorString;
		public int    mintErrorCode;
		public bool   mblnThreadDone;
		public bool   mblnSoftwareUpdated;
		public DateTime mdtmDateStarted;
		public string mstrCurrentActivity;
		public bool   mblnStatusChanged;
		
		private System.Threading.Thread mThread;
		private string mstrSoftwareUpdateDir;

		public clsSoftwareUpdate(clsSettings cSettings)
		{
			Settings = cSettings;
			mstrErrorString = "";
			mintErrorCode = 0;
			mblnThreadDone = false;
			mblnSoftwareUpdated = false;
		}

		public int CheckForUpdate(string strSoftwareUpdateDir)
		{
			mdtmDateStarted = DateTime.Now;
			mstrCurrentActivity = "Starting";
			mblnStatusChanged = true;

			if(strSoftwareUpdateDir.Substring(strSoftwareUpdateDir.Length - 1, 1) != "\\") //Add the final "\", if needed
			{
				mstrSoftwareUpdateDir = strSoftwareUpdateDir + "\\";
			}
			else
			{
				mstrSoftwareUpdateDir = strSoftwareUpdateDir;
			}

			mThread = new System.Threading.Thread(new System.Threading.ThreadStart(ThreadProc));
			mThread.Name = "Thread Software Update Check";
			mThread.IsBackground = true;
			mThread.Start();

			return 0;
		}

		private void ThreadProc()
		{
			int i32RtrnVal;
			bool blnUpdateLocalCopy;
			bool blnExists;
			bool blnNewerVersion;
			int i32NoFilesUpdated = 0;
			
			clsRequestProcessor RequestProcessor;
			clsMSRequestClientSoftwareUpdate MSRequest;
			clsMSRequestGetClientSoftwareUpdate MSGetRequest;
			clsSoftwareUpdateConfigFile Config;
			clsSoftwareUpdateConfigFile ConfigNew;

			string strConfigFileName;
			clsFileInfoRec FileInfoRec;
			FileStream fsNewFile;
			byte[] bytSoftwareUpdate;
			clsFileInfoRec MatchingFileInfoRec;
			string strNewFilePath;
		
			//Settings check
			mintErrorCode = i32RtrnVal = Settings.CheckSettings();
			if(i32RtrnVal != 0)
			{
				mblnThreadDone = true;
				Settings.mstrSoftwareUpdateErrorDesc = "Check Setting Error: " + mintErrorCode;
				return;
			}

			//Get the processor ready
			RequestProcessor = new clsRequestProcessor(Settings);

			//First check to see if we need to download software updates
			mstrCurrentActivity = "Checking for Updates";
			mblnStatusChanged = true;

			//Request the list of software to check for updates
			MSRequest = RequestProcessor.Internal_RequestSoftwareUpdateInfo();
			mstrErrorString = RequestProcessor.mstrErrorString;
			mintErrorCode = RequestProcessor.mintErrorCode;
			if((mintErrorCode != 0) || (MSRequest == null))
			{
				mblnThreadDone = true;
				Settings.mstrSoftwareUpdateErrorDesc = "Communication Error";
				mblnStatusChanged = true;
				return;
			}

			strConfigFileName = mstrSoftwareUpdateDir + "Update.cfg";
			Config = new clsSoftwareUpdateConfigFile(strConfigFileName);
			ConfigNew = new clsSoftwareUpdateConfigFile(strConfigFileName);

			Config.Read();
			blnUpdateLocalCopy = false;


			if(MSRequest.i32FileCnt == 0)
			{
				mblnThreadDone = true;
				mstrCurrentActivity = "Done";
				Settings.mstrSoftwareUpdateErrorDesc = "Done";
				mblnStatusChanged = true;
			}

			if(Config.dtmLastUpdate == clsCommon.dtmDefaultBlankDate) //The first one should always be downloaded
			{
				blnUpdateLocalCopy = true;
			}
			else //It is possible that newer files were dropped and we need to update
			{
				if(Config.dtmLastUpdate < MSRequest.dtmLastUpdate) //We've dropped a new version
				{
					blnUpdateLocalCopy = true;
				}
			}

			if((blnUpdateLocalCopy == true) && (MSRequest != null))
			{
				mblnSoftwareUpdated = true; //At least we will attempt to update,

				ConfigNew.Clear();
			
				//Make the update directory if needed
				if(!Directory.Exists(mstrSoftwareUpdateDir))
				{
					Directory.CreateDirectory(mstrSoftwareUpdateDir);
				}

				//Download all newer files--or new files
				foreach(clsMSRequestFileInfoRec MSFileInfo in MSRequest.FileInfoDetailRecs)
				{
					blnNewerVersion = false;
					MatchingFileInfoRec = null;

					//Search to see if we have this file in our current list
					blnExists = false;
					foreach(clsFileInfoRec FileRec in Config.FileRecs)
					{
						if(MSFileInfo.strFileName.Trim().ToUpper() == FileRec.strFileName.Trim().ToUpper())
						{
							blnExists = true;
							MatchingFileInfoRec = FileRec;
						}
					}

					//Check to see if we need to download a newer version
					if(blnExists == true)
					{
						if(MatchingFileInfoRec.dtmFileDate < MSFileInfo.dtmFileDate) 
						{
							blnNewerVersion = true;
						}
					}
					else //A new file is always downloaded
					{
						blnNewerVersion = true;
					}

					if((blnNewerVersion == true)) //We download this file
					{
						mstrCurrentActivity = "Requesting: " + MSFileInfo.strFileName;
						mblnStatusChanged = true;

						//Always need to download the new copy
						MSGetRequest = RequestProcessor.Internal_RequestGetSoftwareUpdateFile(MSFileInfo.strFileName); //Fetch the update

						if((RequestProcessor.mintErrorCode != 0) || (MSGetRequest == null))
						{
							ConfigNew.Write();
							mblnThreadDone = true;
							Settings.mstrSoftwareUpdateErrorDesc = "Communication Error";
							mblnStatusChanged = true;
							return;
						}

						FileInfoRec = new clsFileInfoRec(); //File info for the newer version we are downloading
						FileInfoRec.dtmFileDate = MSGetRequest.dtmFileDate;
						FileInfoRec.i32FileSize = MSGetRequest.i32FileSize;
						FileInfoRec.strFileName = MSGetRequest.strFileName;

						strNewFilePath = GetUpdateFilePath(FileInfoRec.strFileName);
						if(strNewFilePath == null)
						{
							ConfigNew.Write();
							mblnThreadDone = true;
							Settings.mstrSoftwareUpdateErrorDesc = "Communication Error";
							mblnStatusChanged = true;
							return;
						}
			
						bytSoftwareUpdate = Convert.FromBase64String(MSGetRequest.strRtrnFileData);
			
						fsNewFile = new FileStream(strNewFilePath, System.IO.FileMode.Create, FileAccess.Write, System.IO.FileShare.None);
			
						fsNewFile.Write(bytSoftwareUpdate, 0, Math.Min(FileInfoRec.i32FileSize, bytSoftwareUpdate.Length));
						fsNewFile.Flush();
						fsNewFile.Close();

						//Set the file times
						File.SetLastWriteTime(strNewFilePath, FileInfoRec.dtmFileDate);
						File.SetLastAccessTime(strNewFilePath, FileInfoRec.dtmFileDate);
						File.SetCreationTime(strNewFilePath, FileInfoRec.dtmFileDate);

						ConfigNew.AddFileInfoDetail(FileInfoRec);
						i32NoFilesUpdated++;
					}
					else
					{
						ConfigNew.AddFileInfoDetail(MatchingFileInfoRec);
					}
				}
				ConfigNew.dtmLastUpdate = MSRequest.dtmLastUpdate;
				ConfigNew.i32FileCnt = i32NoFilesUpdated;
				ConfigNew.Write();
			}

			mblnThreadDone = true;
			mstrCurrentActivity = "Done";
			Settings.mstrSoftwareUpdateErrorDesc = "Done";
			mblnStatusChanged = true;
		}

		private string GetUpdateFilePath(string strFileName)
		{
			string strBaseDir = Path.GetFullPath(mstrSoftwareUpdateDir);
			string strFullPath = Path.GetFullPath(Path.Combine(strBaseDir, strFileName));

			if(!strFullPath.StartsWith(strBaseDir, StringComparison.OrdinalIgnoreCase) || (strFullPath.Length == strBaseDir.Length))
			{
				return null;
			}

			return strFullPath;
		}
	}
}
