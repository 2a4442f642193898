using System;

namespace DaltaRex
{
	/// <summary>
	/// Settings of the software update client.
	/// </summary>
	public class clsSettings
	{
		public const int DefaultServerPort = 8201;

		private string mstrServerAddress = "";
		private string mstrQueueDirectory = "";
		private string mstrClientVersion = "";
		private int mintServerPort = DefaultServerPort;
		private int mintDataTimeout = 30000;

		public string mstrPublicKey;
		public string mstrSoftwareUpdateErrorDesc = "";

		public string ServerAddress
		{
			get { return mstrServerAddress; }
			set { mstrServerAddress = value; }
		}
		public string QueueDirectory
		{
			get { return mstrQueueDirectory; }
			set { mstrQueueDirectory = value; }
		}
		public string ClientVersion
		{
			get { return mstrClientVersion; }
			set { mstrClientVersion = value; }
		}
		public int ServerPort
		{
			get { return mintServerPort; }
			set { mintServerPort = value; }
		}
		/// <summary>
		/// Milliseconds to wait for data from the server.
		/// </summary>
		public int DataTimeout
		{
			get { return mintDataTimeout; }
			set { mintDataTimeout = value; }
		}

		/// <summary>
		/// 0 when the settings can be used, else a clsError.Code.
		/// </summary>
		public int CheckSettings()
		{
			if(mstrServerAddress == null || mstrServerAddress.Trim().Length == 0)
			{
				return (int)clsError.Code.ParameterMissing;
			}
			return 0;
		}
	}
}
