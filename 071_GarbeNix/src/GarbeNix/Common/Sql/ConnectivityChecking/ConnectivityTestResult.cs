using System.Collections.Generic;
using System.ComponentModel;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// The result of a connectivity test that is performed by the <see cref="ConnectivityTester"/>.
	/// </summary>
	public class ConnectivityTestResult
	{
		/// <summary>
		/// The names are copied into a new list, so later changes to the source do not show. A null
		/// list throws.
		/// </summary>
		public ConnectivityTestResult([Localizable(true)] ConnectivityTestStatus status, string errorMessage, IEnumerable<string> foundDatabaseNames)
		{
			Status = status;
			ErrorMessage = errorMessage;
			FoundDatabaseNames = new List<string>(foundDatabaseNames);
		}

		/// <summary>
		/// The error that was returned by the connectivity test, if available. If the test was successful,
		/// this will be an empty string.
		/// </summary>
		public string ErrorMessage { get; private set;}

		/// <summary>
		/// Contains a list of database names found on the server / service that was in the connection string.
		/// </summary>
		public IEnumerable<string> FoundDatabaseNames { get; set;}

		/// <summary>
		/// The overall status of the current test.
		/// </summary>
		public ConnectivityTestStatus Status { get; private set; }
	}
}
