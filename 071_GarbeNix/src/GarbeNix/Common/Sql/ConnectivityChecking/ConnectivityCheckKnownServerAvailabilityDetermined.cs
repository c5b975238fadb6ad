using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// This object represents an event triggered when the availability of a known 
	/// server has been determined.
	/// </summary>
	public class ConnectivityCheckKnownServerAvailabilityDetermined : ConnectivityCheckResult
	{
		/// <summary>
		/// Emitted once for each server that was known before the check began, after all database
		/// tests.
		/// </summary>
		public ConnectivityCheckKnownServerAvailabilityDetermined(KnownServerRecord serverRecord) 
			: base(serverRecord) { }

		public override void Process(IConnectivityCheckResultProcessor processor)
		{
			if (processor == null) throw new ArgumentNullException("processor");
			processor.ProcessAvailabilityDetermined(this);
		}
	}
}
