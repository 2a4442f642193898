using System.Diagnostics;

namespace DaltaRex
{
	/// <summary>
	/// Times an operation; Duration is in milliseconds.
	/// </summary>
	internal class clsHighPerfTimer
	{
		private Stopwatch mStopwatch = new Stopwatch();

		public void Start()
		{
			mStopwatch.Reset();
			mStopwatch.Start();
		}

		public void Stop()
		{
			mStopwatch.Stop();
		}

		public double Duration
		{
			get { return mStopwatch.Elapsed.TotalMilliseconds; }
		}
	}
}
