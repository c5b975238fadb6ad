namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// Implemented by classes capable of receiving connectivity check results.
	/// </summary>
	public interface IConnectivityCheckResultProcessor
	{
		/// <summary>
		/// Invoked when a ConnectivityCheckKnownServerAvailabilityDetermined is to be processed.
		/// </summary>
		/// <param name="result">The result object indicating the known server availability determined result.</param>
		void ProcessAvailabilityDetermined(ConnectivityCheckKnownServerAvailabilityDetermined result);

		/// <summary>
		/// Invoked when a ConnectivityCheckCredentialAdded is to be processed.
		/// </summary>
		/// <param name="result">The result object indicating the new credential result.</param>
		void ProcessCredentialAdded(ConnectivityCheckCredentialAdded result);

		/// <summary>
		/// Invoked when a ConnectivityCheckCredentialRemoved is to be processed.
		/// </summary>
		/// <param name="result">The result object indicating the removed credential result.</param>
		void ProcessCredentialRemoved(ConnectivityCheckCredentialRemoved result);

		/// <summary>
		/// Invoked when a ConnectivityCheckDatabaseAdded is to be processed.
		/// </summary>
		/// <param name="result">The result object indicating the newly added database result.</param>
		void ProcessDatabaseAdded(ConnectivityCheckDatabaseAdded result);

		/// <summary>
		/// Invoked when a ConnectivityCheckDatabaseRemoved is to be processed.
		/// </summary>
		/// <param name="result">The result object indicating the newly removed database result.</param>
		void ProcessDatabaseRemoved(ConnectivityCheckDatabaseRemoved result);

		/// <summary>
		/// Invoked when a ConnectivityCheckKnownServerAdded is to be processed.
		/// </summary>
		/// <param name="result">The result object indicating the new server added result.</param>
		void ProcessKnownServerAdded(ConnectivityCheckKnownServerAdded result);
	}
}
