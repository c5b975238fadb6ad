using System;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// This object represents an event triggered when a new server has been added to 
	/// the known server list.
	/// </summary>
	public class ConnectivityCheckKnownServerAdded : ConnectivityCheckResult
	{
		/// <summary>
		/// Reports a server that was not in the known server list before this check.
		/// </summary>
		public ConnectivityCheckKnownServerAdded(KnownServerRecord serverRecord) 
			: base(serverRecord) { }

		public override void Process(IConnectivityCheckResultProcessor processor)
		{
			if (processor == null) throw new ArgumentNullException("processor");
			// Double dispatch: the processor's handler for this result type is chosen by the
			// runtime type.
			processor.ProcessKnownServerAdded(this);
		}
	}
}
