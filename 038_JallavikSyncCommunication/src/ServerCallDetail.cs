using System;
using System.Collections.Generic;
using System.Linq;

namespace Jallavik.Sync.Communication
{
	/// <summary>
	/// Holds information about a server used for a Remote Method Call.  We record 'durations', which are
	/// how long the remote call(s) took.
	/// </summary>
	internal class ServerCallDetail
	{
		internal ServerCallDetail()
		{
			RemoteCallDurations = new List<TimeSpan>();
		}

		internal string ServerName { get; set; }
		internal List<TimeSpan> RemoteCallDurations {get;set;}

		/// <summary>
		/// Returns the average of all call durations that have been logged.
		/// </summary>
		/// <returns></returns>
		internal double GetAverageDuration()
		{
			// With no durations logged the average is zero, so a server that has never been called
			// sorts ahead of every measured server.
			if (RemoteCallDurations.Count == 0)
			{
				return 0;
			}

			if (RemoteCallDurations.Count == 1)
			{
				return RemoteCallDurations[0].TotalMilliseconds;
			}

			// Example: durations of 100 ms and 300 ms give 200.
			return RemoteCallDurations.Select(p => p.TotalMilliseconds).Average();
		}
	}
}
