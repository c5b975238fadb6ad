using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// The results returned from a connectivity check. This object is abstract.
	/// </summary>
	public abstract class ConnectivityCheckResult
	{
		/// <summary>
		/// Every result refers to the server it concerns. The record is stored as given, without a
		/// null check.
		/// </summary>
		protected ConnectivityCheckResult(KnownServerRecord serverRecord)
		{
			ServerRecord = serverRecord;
		}

		/// <summary>
		/// Gets the server that this result is associated with.
		/// </summary>
		public KnownServerRecord ServerRecord { get; private set; }

		/// <summary>
		/// Processes the specified processor against this object.
		/// </summary>
		/// <param name="processor">Processor to process this instance</param>
		public abstract void Process(IConnectivityCheckResultProcessor processor);
	}
}
