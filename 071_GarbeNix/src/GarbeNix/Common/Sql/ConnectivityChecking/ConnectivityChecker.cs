using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Threading;
using BatchRunner;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.Events;
using GarbeNix.Common.Sql.Grouping;

namespace GarbeNix.Common.Sql.ConnectivityChecking
{
	/// <summary>
	/// Allows you to check the availability of a database list
	/// </summary>
	public sealed class ConnectivityChecker
	{
		/// <summary>
		/// Cached test status per connection, keyed by connection identity rather than raw string.
		/// Cleared when a refresh begins; read and written under the lock.
		/// </summary>
		private readonly Dictionary<SqlConnectionIdentity, ConnectivityTestResult>
			_connectivityTestResults = new Dictionary<SqlConnectionIdentity, ConnectivityTestResult>();

		#region Variables

		private ConnectivityCheckData _results;

		private static readonly object __lock = new object();
		private bool _currentlyActive;
		private Thread _thread;

		#endregion

		private ConnectivityChecker()
		{
		}

		/// <summary>
		/// Created eagerly, so the null check in the getter never fires in practice. It stays as a
		/// guard.
		/// </summary>
		private static ConnectivityChecker _instance = new ConnectivityChecker();
		public static ConnectivityChecker Instance
		{
			get
			{
				lock (__lock)
				{
					return _instance ?? (_instance = new ConnectivityChecker());
				}
			}
		}

		public event EventHandler<EventArgs> CheckingComplete;
		public event EventHandler<DatabaseConnectionDetailsEventArgs> ConnectionChecked;
		public event EventHandler<DatabaseConnectionDetailsEventArgs> ConnectionChecking;

		public bool IsActive
		{
			get { lock (__lock) { return _currentlyActive; } }
		}

		/// <summary>
		/// Gets the connectivity results.
		/// </summary>
		public IList<ConnectivityCheckResult> Results
		{
			get { lock (__lock) { return _results == null ? null : _results.Results; } }
		}

		public void Abort()
		{
			// Reads the thread and active flag without the lock. An abort only starts when a check
			// is in progress.
			if (_thread == null || !_currentlyActive) return;
			// The abort runs on a separate thread so the caller does not block while the check
			// thread unwinds.
			new Thread(() => AbortThreadProc(_thread)) { Name = "Connectivity Check Abort Thread" }.Start();
		}

		private static void AbortThreadProc(Thread thread)
		{
			thread.SafeAbort();
		}

		public void Begin(GroupingDatabaseList databaseList, bool refresh)
		{
			lock (__lock)
			{
				// Only one check runs at a time. A second Begin while active is silently ignored,
				// including its refresh flag.
				if (_currentlyActive)
				{
					return;
				}
				// Set under the lock before the thread starts, so IsActive is true as soon as
				// Begin returns.
				_currentlyActive = true;
				if (refresh)
				{
					// A refresh discards every cached status so each connection is retested.
					// Without a refresh, earlier results stay until overwritten.
					_connectivityTestResults.Clear();
				}

				var ccd = new ConnectivityCheckData(databaseList, refresh);
				_thread = new Thread(() => ConnectivityCheckThread(ccd)) { Name = "Connectivity Check Thread" };
				_thread.Start();
			}
		}
		
		public void ClearConnectivityStatus(string connectionString)
		{
			var lcs = new SqlConnectionIdentity(connectionString);
			lock (__lock)
			{
				if (_connectivityTestResults.ContainsKey(lcs))
				{
					_connectivityTestResults.Remove(lcs);
				}
			}
		}

		public ConnectivityTestStatus ConnectivityStatus(string connectionString)
		{
			if (connectionString == null)
			{
				throw new ArgumentNullException("connectionString");
			}
			var key = new SqlConnectionIdentity(connectionString);
			ConnectivityTestResult result;
			lock (__lock)
			{
				return _connectivityTestResults.TryGetValue(key, out result) ? result.Status : ConnectivityTestStatus.None;
			}
		}

		public void SetConnectivityState(string connectionString, ConnectivityTestStatus status)
		{
			var result = new ConnectivityTestResult(status, string.Empty, new string[]{});
			var key = new SqlConnectionIdentity(connectionString);
			lock (__lock)
			{
				_connectivityTestResults[key] = result;
			}
		}

		private void ConnectivityCheckThread(ConnectivityCheckData ccd)
		{
			try
			{
				// Check the state of the servers and databases that are not
				// already part of the database list.
				foreach (string cs in ccd.Registrations)
				{
					// ConnectionChecking is raised before the test and ConnectionChecked after the
					// result is stored, so a handler for ConnectionChecked can read the new status
					// through ConnectivityStatus.
					ConnectionChecking.Raise(this, new DatabaseConnectionDetailsEventArgs(cs));
					ConnectivityTestResult ctr = ConnectivityTester.TestConnection(cs);
					var lcs = new SqlConnectionIdentity(cs);
					lock (__lock)
					{
						_connectivityTestResults[lcs] = ctr;
					}
					ConnectionChecked.Raise(this, new DatabaseConnectionDetailsEventArgs(cs));
				}

				// Create a list of the servers in the current server list. This copy will be
				// scanned at the end of the process to determine the overall 
				var allServers = new List<KnownServerRecord>();
				// Copied before fresh registrations are merged. Servers added below are therefore
				// not in this list and get no availability-determined result.
				allServers.AddRange(ccd.KnownServerRecords);

				// Iterate the data in the recent connection list and see if any of them are new. ...

				foreach (string ecs in ccd.FreshRegistrations)
				{
					var csb = new SqlConnectionStringBuilder(ecs);
					var ksr = new KnownServerRecord(csb.DataSource);
					var ksc = new KnownServerCredential(csb.UserID, csb.Password, csb.IntegratedSecurity)
					          	{
					          		Used = true
					          	};

					// Lookup relies on KnownServerRecord equality by data source.
					int index = ccd.KnownServerRecords.IndexOf(ksr);
					if (index < 0)
					{
						ccd.KnownServerRecords.Add(ksr);
						ksr.Credentials.Add(ksc);
						ccd.Results.Add(new ConnectivityCheckKnownServerAdded(ksr));
					}
					else
					{
						ksr = ccd.KnownServerRecords[index];
						// See a credential was added.
						int ci = ksr.Credentials.IndexOf(ksc);
						if (ci < 0)
						{
							// Credentials that were unused before are marked used, so the pruning
							// pass below keeps them.
							ksc.Used = true;
							ksr.Credentials.Add(ksc);
							ccd.Results.Add(new ConnectivityCheckCredentialAdded(ksr, ksc));
						}
							// Not new, just mark as used.
						else
						{
							ksr.Credentials[ci].Used = true;
						}
					}
				}

				// Do a thorough test of credentials, they may have changed

				foreach (KnownServerRecord ksr in ccd.KnownServerRecords)
				{
					// Walks backwards so RemoveAt does not shift unvisited entries. An unused
					// credential is dropped only while more than one remains, so the last one is
					// always kept.
					for (int i = ksr.Credentials.Count - 1; i >= 0; i--)
						if (!(ksr.Credentials[i].Used) && ksr.Credentials.Count > 1)
						{
							ccd.Results.Add(new ConnectivityCheckCredentialRemoved(ksr, ksr.Credentials[i]));
							ksr.Credentials.RemoveAt(i);
						}

					// A server left with no credentials is not tested for databases.
					if (ksr.Credentials.Count > 0)
					{
						ConnectivityCheckResult[] tests = ksr.TestDatabases();
						tests.Each(ccd.Results.Add);
					}
				}

				foreach (var ksr in allServers)
				{
					ccd.Results.Add(new ConnectivityCheckKnownServerAvailabilityDetermined(ksr));
				}

				// Published before the active flag is cleared, so Results is set once IsActive
				// turns false.
				_results = ccd;

				lock (__lock)
				{
					_currentlyActive = false;
				}

				// CheckingComplete is raised only on success. After an abort or any other
				// exception the flag is cleared in finally, but no completion event fires.
				CheckingComplete.Raise(this, EventArgs.Empty);
			}
			catch (ThreadAbortException)
			{
				// During aborts, we don't want lingering exceptions showing up in the logs.
			}
			finally
			{
				lock (__lock)
				{
					_currentlyActive = false;
				}
			}
		}
	}
}
