using System;
using System.Threading;
using System.Windows.Forms;

namespace DaltaRex
{
	/// <summary>
	/// Status text of a software update check.
	/// </summary>
	public class StatusEventArgs : EventArgs
	{
		private string mstrDetail;

		public StatusEventArgs(string strDetail)
		{
			mstrDetail = strDetail;
		}

		public string Detail
		{
			get { return mstrDetail; }
		}
	}

	/// <summary>
	/// The software update client: checks the update server and downloads newer files.
	/// </summary>
	public class TaltevanMail
	{
		private clsSettings mSettings = new clsSettings();

		/// <summary>
		/// Raised with each step of the check, and at its end with "Done" or "Error".
		/// </summary>
		public event EventHandler<StatusEventArgs> Status;

		public clsSettings TaltevanSettings
		{
			get { return mSettings; }
		}

		/// <summary>
		/// The RSA public key (XML) that the session key is sent under.
		/// </summary>
		public string MSPublicKey
		{
			get { return mSettings.mstrPublicKey; }
			set { mSettings.mstrPublicKey = value; }
		}

		/// <summary>
		/// Checks for a software update and downloads it into strSoftwareUpdateDir. Returns when the
		/// check has ended; the caller's window messages are handled meanwhile.
		/// </summary>
		public int CheckForSoftwareUpdate(string strSoftwareUpdateDir)
		{
			clsSoftwareUpdate SoftwareUpdate = new clsSoftwareUpdate(mSettings);
			SoftwareUpdate.CheckForUpdate(strSoftwareUpdateDir);

			while(!SoftwareUpdate.mblnThreadDone)
			{
				if(SoftwareUpdate.mblnStatusChanged)
				{
					SoftwareUpdate.mblnStatusChanged = false;
					OnStatus(SoftwareUpdate.mstrCurrentActivity);
				}
				Application.DoEvents();
				Thread.Sleep(100);
			}

			OnStatus(mSettings.mstrSoftwareUpdateErrorDesc == "Done" ? "Done" : "Error");
			return SoftwareUpdate.mintErrorCode;
		}

		private void OnStatus(string strDetail)
		{
			if(Status != null)
			{
				Status(this, new StatusEventArgs(strDetail));
			}
		}
	}
}
