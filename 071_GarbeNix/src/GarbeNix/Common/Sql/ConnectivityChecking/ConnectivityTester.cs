using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics.CodeAnalysis;
using BatchRunner;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// Allows quick test of the connection string to make sure it is functional.
	///
	/// <para>Use the Static <see cref="TestConnection"/> method to test connections.</para>
	/// </summary>
	public static class ConnectivityTester
	{
		/// <summary>
		/// Never throws for connection failures and always returns a status. An invalid connection
		/// string still throws from the builder above the try.
		/// </summary>
		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Part of the point of this method is to not throw exceptions.")]
		public static ConnectivityTestResult TestConnection(string connectionString)
		{
			var csb = new SqlConnectionStringBuilder(connectionString);

			HashSet<string> foundDatabaseList;
			try
			{
				// iterate all of the databases on the server. This had dual purpose:
				// 1. Check to see that we can connect to the server.
				// 2. do a check on what databases we can connect to.
				foundDatabaseList = new HashSet<string>(GetCatalogs(connectionString), StringComparer.OrdinalIgnoreCase);
			}
			catch (SqlException sqlException)
			{
                // 18487 - password expired
                // 18488 - must change password
                if (sqlException.Number == 18487 || sqlException.Number == 18488)
                {
                    // On failure the database list is always empty.
                    return new ConnectivityTestResult(ConnectivityTestStatus.PasswordChangeRequired, GridResources.ConnectivityTester_PasswordNeedsChanging, new string[] { });
                }
                return new ConnectivityTestResult(ConnectivityTestStatus.CannotConnectToServer, string.Format(System.Globalization.CultureInfo.CurrentCulture, GridResources.ConnectivityTester_CannotLogIn, sqlException.Message), new string[] { });
			}
			catch (Exception ex)
			{
				// We should never see this.
				return new ConnectivityTestResult(ConnectivityTestStatus.CannotConnectToServer, 
								string.Format(System.Globalization.CultureInfo.CurrentCulture, GridResources.ConnectivityTester_CannotLogIn, ex.Message), new string[] { });
			}

			// now connect to the database and see if it's there. This FAILS if security is not set up right
			// on the server, so be careful not to validate this operation if you don't have to.
			if (!string.IsNullOrEmpty(csb.InitialCatalog))
			{
				// A missing database is reported without attempting to open it.
				if (!foundDatabaseList.Contains(csb.InitialCatalog))
				{
					// the primary database does not exist.
					return new ConnectivityTestResult(ConnectivityTestStatus.DatabaseDoesNotExist, 
					                                  string.Format(System.Globalization.CultureInfo.CurrentCulture, GridResources.ConnectivityTester_DatabaseDoesNotExist, csb.InitialCatalog), 
					                                  new string[]{});
				}

				// A short timeout and no pooling make each attempt a real, fresh login that cannot
				// hang for long.
				csb.ConnectTimeout = 5;
				csb.Pooling = false;
				using (var sscs = new SqlConnection(csb.ToString()))
				{
				    try
				    {
				        sscs.Open();
				    }
					catch (SqlException sqlException)
					{
                        // 18487 - password expired
                        // 18488 - must change password
                        if (sqlException.Number == 18487 || sqlException.Number == 18488)
                        {
                            return new ConnectivityTestResult(ConnectivityTestStatus.PasswordChangeRequired, GridResources.ConnectivityTester_PasswordNeedsChanging, new string[] { });
                        }
                        // The server login worked but the catalog refused it, so this maps to a
                        // database-level denial rather than a server failure.
                        return new ConnectivityTestResult(ConnectivityTestStatus.DatabaseLoginDenied, string.Format(System.Globalization.CultureInfo.CurrentCulture, GridResources.ConnectivityTester_CannotLogInToDatabase, sqlException.Message), new string[] { });
					}
					catch (Exception ex)
				    {
                        return new ConnectivityTestResult(ConnectivityTestStatus.DatabaseLoginDenied, string.Format(System.Globalization.CultureInfo.CurrentCulture, GridResources.ConnectivityTester_CannotLogInToDatabase, ex.Message), new string[] { });
                    }
				}
			}

            // Reached when the catalog opened or when none was named. In both cases the full
            // database list is returned.
            return new ConnectivityTestResult(ConnectivityTestStatus.ConnectedOk, string.Empty, foundDatabaseList);
		}

		private static IEnumerable<string> GetCatalogs(string connectionString)
		{
			// Overrides the caller's timeout and pooling so the probe is quick and does not reuse
			// a pooled connection.
			var csb = new SqlConnectionStringBuilder(connectionString) {ConnectTimeout = 5, Pooling = false};

			using (var cd = new SqlConnection(csb.ToString()))
			{
				cd.Open();

				using (var cmd = new SqlCommand("SELECT name FROM sys.databases ORDER BY name;", cd))
				{
					cmd.CommandType = CommandType.Text;
					// Zero means the command may wait indefinitely once connected. Only the
					// connect step is bounded.
					cmd.CommandTimeout = 0;

					using (SqlDataReader sdr = cmd.ExecuteReader())
					{
						// Lazily evaluated: the connection opens only when the caller enumerates,
						// which happens inside the HashSet constructor within the try.
						while (sdr.Read())
							yield return sdr.GetString(0);
					}
				}
			}
		}
	}
}
