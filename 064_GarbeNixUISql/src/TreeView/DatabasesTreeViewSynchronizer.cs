using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Text;
using GarbeNix.Common.Collections.Generic;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Events;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.Common.Sql.Helper;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.TreeView.DistributionEvents;
using GarbeNix.UI.Sql.TreeView.Events;

namespace GarbeNix.UI.Sql.TreeView
{
	/// <summary>
	/// A class for synchronizing updates between multiple database trees.
	/// </summary>
	public class DatabasesTreeViewSynchronizer : IConnectivityCheckResultProcessor
	{
		private readonly GroupingDatabaseList _gdbl;

		private bool _distributeNodeFoldingEvents;
		private readonly List<string> _dbcdRemovedDatabases = new List<string>();
		private readonly StringBuilder _sbAddedDatabases = new StringBuilder(1024);
		private readonly List<DatabasesTreeView> _treeViewList = new List<DatabasesTreeView>();

		/// <summary>
		/// Gets the known database list.
		/// </summary>
		/// <value>A <see cref="GroupingDatabaseList" /> class object representing the list of databases the
		/// user has previously identified as of interest.</value>
		public GroupingDatabaseList DatabaseList
		{
			get { return _gdbl; }
		}

		/// <summary>
		/// Gets or sets a value indicating whether folding events should occur outside the specific tree node.
		/// </summary>
		/// <value>A Boolean value indicating whether folding events should occur outside the specific tree node.</value>
		public bool DistributeNodeFoldingEvents
		{
			get { return _distributeNodeFoldingEvents; }
			set { _distributeNodeFoldingEvents = value; }
		}

		/// <summary>
		/// Gets a value that indicates whether this instance is registered with a tree view.
		/// </summary>
		/// <value>Is <c>true</c> if this instance is registered with a tree view; otherwise <c>false</c>.</value>
		public bool TreeViewsAreRegistered
		{
			get { return _treeViewList.Count > 0; }
		}

		/// <summary>
		/// Occurs when new databases are found.
		/// </summary>
		public event EventHandler<NewDatabasesFoundEvent> DatabasesFound;

		/// <summary>
		/// Occurs when known databases are removed.
		/// </summary>
		public event EventHandler<DatabasesRemovedEvent> DatabasesRemoved;

		/// <summary>
		/// Initializes a new instance of the <see cref="DatabasesTreeViewSynchronizer" /> class.
		/// </summary>
		/// <param name="databaseList">The known database list.</param>
		/// <exception cref="ArgumentNullException">If <paramref name="databaseList" /> is <c>null</c>.</exception>
		public DatabasesTreeViewSynchronizer(GroupingDatabaseList databaseList)
		{
			if (databaseList == null) throw new ArgumentNullException("databaseList");

			_gdbl = databaseList;
			_gdbl.GroupEntries.Added += GroupEntriesAdded;
			_gdbl.GroupEntries.Removed += GroupEntriesRemoved;
		}

		/// <summary>
		/// Adds a tree view to the set of linked tree views.
		/// </summary>
		/// <param name="treeView">The tree view.</param>
		public void AddTreeView(DatabasesTreeView treeView)
		{
			if (!_treeViewList.Contains(treeView))
			{
				_treeViewList.Add(treeView);
			}
		}

		/// <summary>
		/// Begins connectivity checking.
		/// </summary>
		/// <param name="refresh">Whether a full refresh is requested.</param>
		public void BeginConnectivityChecking(bool refresh)
		{
			ConnectivityChecker checker = ConnectivityChecker.Instance;
			// A second call while a check is running does nothing, so handlers are never attached
			// twice.
			if (!checker.IsActive)
			{
				DistributeEvent(null, new DatabasesTreeConnectivityCheckingEventArgs());

				checker.ConnectionChecked += ConnectivityCheckerConnectionChecked;
				checker.ConnectionChecking += ConnectivityCheckerConnectionChecking;
				checker.CheckingComplete += ConnectivityCheckerCheckingComplete;
				checker.Begin(_gdbl, refresh);
			}
		}

		/// <summary>
		/// Processes the <see cref="ConnectivityCheckKnownServerAvailabilityDetermined"/> connectivity check result.
		/// </summary>
		/// <param name="result">The connectivity check result.</param>
		public void ProcessAvailabilityDetermined(ConnectivityCheckKnownServerAvailabilityDetermined result)
		{
			if (result == null) throw new ArgumentNullException("result");

			DistributeEvent(null, new DatabasesTreeKnownServerAvailabilityDeterminedEventArgs(result.ServerRecord));
		}

		/// <summary>
		/// Processes the <see cref="ConnectivityCheckCredentialAdded"/> connectivity check result.
		/// </summary>
		/// <param name="result">The connectivity check result.</param>
		public void ProcessCredentialAdded(ConnectivityCheckCredentialAdded result)
		{
			if (result == null) throw new ArgumentNullException("result");

			KnownServerRecord ksr = FindKnownServer(result.ServerRecord);
			if (ksr != null)
			{
				ksr.Credentials.Add(result.Credential);
			}
		}

		/// <summary>
		/// Processes the <see cref="ConnectivityCheckCredentialRemoved"/> connectivity check result.
		/// </summary>
		/// <param name="result">The connectivity check result.</param>
		public void ProcessCredentialRemoved(ConnectivityCheckCredentialRemoved result)
		{
			if (result == null) throw new ArgumentNullException("result");

			KnownServerRecord ksr = FindKnownServer(result.ServerRecord);
			if (ksr != null)
			{
				ksr.Credentials.Remove(result.Credential);
			}
		}

		/// <summary>
		/// Processes the <see cref="ConnectivityCheckDatabaseAdded"/> connectivity check result.
		/// </summary>
		/// <param name="result">The connectivity check result.</param>
		public void ProcessDatabaseAdded(ConnectivityCheckDatabaseAdded result)
		{
			if (result == null) throw new ArgumentNullException("result");

			KnownServerRecord ksr = FindKnownServer(result.ServerRecord);
			bool dbExists = false;
			if (ksr != null)
			{
				// The name match ignores case, so "Sales" and "SALES" count as one database and no
				// second entry or notice is produced.
				if (
					ksr.DatabaseNames.Any(
						s => s.Equals(result.DatabaseName, StringComparison.OrdinalIgnoreCase)))
				{
					dbExists = true;
				}

				if (!dbExists)
				{
					ksr.DatabaseNames.Add(result.DatabaseName);
				}
			}

			// When the server record is not found, the database is still reported and distributed,
			// but it is not stored in any record.
			if (!dbExists)
			{
				_sbAddedDatabases.AppendLine(string.Format(
					CultureInfo.CurrentCulture, Strings.DatabasesTreeViewSynchroniser__0___1_, 
					result.ServerRecord.ServerName,
					result.DatabaseName));

				DistributeEvent(null, new DatabasesTreeKnownServerDatabaseAddedEventArgs(
						result.ServerRecord, result.DatabaseName));
			}
		}

		/// <summary>
		/// Processes the <see cref="ConnectivityCheckDatabaseRemoved"/> connectivity check result.
		/// </summary>
		/// <param name="result">The connectivity check result.</param>
		public void ProcessDatabaseRemoved(ConnectivityCheckDatabaseRemoved result)
		{
			if (result == null) throw new ArgumentNullException("result");

			KnownServerRecord ksr = FindKnownServer(result.ServerRecord);
			if (ksr != null)
			{
				// This walks backwards, so RemoveAt does not shift entries still to be visited,
				// and every case-insensitive duplicate is removed.
				for (int i = ksr.DatabaseNames.Count - 1; i >= 0; i--)
				{
					if (string.Equals(ksr.DatabaseNames[i], result.DatabaseName, StringComparison.OrdinalIgnoreCase))
					{
						ksr.DatabaseNames.RemoveAt(i);
					}
				}
			}

			// Registrations are compared by server and database only, so a credential-free
			// connection string is built here as the key; only databases that are still registered
			// in some group are queued for removal.
			SqlConnectionStringBuilder csBuilder = new SqlConnectionStringBuilder
				{
					DataSource = result.ServerRecord.ServerName,
					InitialCatalog = result.DatabaseName,
					UserID = string.Empty,
					Password = string.Empty,
					IntegratedSecurity = false
				};
			string dbcd = csBuilder.ConnectionString;

			if (IsDatabaseRegistered(dbcd))
			{
				_dbcdRemovedDatabases.Add(dbcd);
			}

			// Also distribute deletion of significant node.
			DistributeEvent(null, new DatabasesTreeKnownServerDatabaseRemovedEventArgs(
				result.ServerRecord, result.DatabaseName));
		}

		/// <summary>
		/// Processes the <see cref="ConnectivityCheckKnownServerAdded"/> connectivity check result.
		/// </summary>
		/// <param name="result">The connectivity check result.</param>
		public void ProcessKnownServerAdded(ConnectivityCheckKnownServerAdded result)
		{
			if (result == null) throw new ArgumentNullException("result");

			_gdbl.KnownServers.Add(result.ServerRecord);

			DistributeEvent(null, new DatabasesTreeKnownServerAddedEventArgs(result.ServerRecord));
		}

		/// <summary>
		/// Removes registrations for databases recently found to have been removed.
		/// </summary>
		public void RemoveRegistrationsForRemovedDatabases()
		{
			// Deletion events are collected first and sent after all removals, so trees are
			// notified only when the group entries are already consistent.
			List<DatabasesTreeRegistrationDeletedEventArgs> eventArgsList
				= new List<DatabasesTreeRegistrationDeletedEventArgs>();
			foreach (string dbcd in _dbcdRemovedDatabases)
			{
				foreach (GroupEntry ge in _gdbl.GroupEntries)
				{
					// This iterates backwards so RemoveAt keeps the remaining indices valid.
					for (int j = ge.Registrations.Count - 1; j >= 0; j--)
					{
						if (ConnectionStringHelper.ServerAndDatabaseAreEqual(ge.Registrations[j], dbcd))
						{
							eventArgsList.Add(new DatabasesTreeRegistrationDeletedEventArgs(ge.Registrations[j], ge));
							ge.Registrations.RemoveAt(j);
						}
					}
				}
			}

			foreach (DatabasesTreeRegistrationDeletedEventArgs args in eventArgsList)
			{
				DistributeEvent(null, args);
			}
		}

		/// <summary>
		/// Removes a tree view from the set of linked tree views.
		/// </summary>
		/// <param name="treeView">The tree view.</param>
		public void RemoveTreeView(DatabasesTreeView treeView)
		{
			if (_treeViewList.Contains(treeView))
			{
				_treeViewList.Remove(treeView);
			}
		}

		/// <summary>
		/// Distributes the specified event to all affected tree controls.
		/// </summary>
		/// <param name="originator">The originating tree view.</param>
		/// <param name="e">The <see cref="DatabasesTreeEventArgs" /> instance containing the event data.</param>
		internal void DistributeEvent(DatabasesTreeView originator, DatabasesTreeEventArgs e)
		{
			// Collapse and expand events are dropped here unless distribution is switched on, so
			// each tree keeps its own folding state by default.
			if (!_distributeNodeFoldingEvents)
			{
				switch (e)
				{
					case DatabasesTreeNodeCollapsedEventArgs collapsed:
					case DatabasesTreeNodeExpandedEventArgs expanded:
						return;
				}
			}

			// The list is copied first, so a tree that adds or removes tree views while processing
			// an event does not break the loop; the originator is skipped because it has already
			// applied the change itself.
			foreach (DatabasesTreeView dtv in new List<DatabasesTreeView>(_treeViewList).Where(dtv => dtv != originator))
			{
				dtv.ProcessEvent(e);
			}

			// Only data modification events mark the database list as modified; folding, checking
			// and availability events leave it untouched.
			if (e.IsDataModificationEvent)
			{
				// Set significant data as modified.
				Modified();
			}
		}

		/// <summary>
		/// Finds the group entry that matches the specified group name.
		/// </summary>
		/// <param name="groupName">Name of the group.</param>
		/// <returns>A <see cref="GroupEntry" /> class object representing the group.</returns>
		internal GroupEntry FindGroupEntry(string groupName)
		{
			return _gdbl.GroupEntries.FirstOrDefault(ge => string.Equals(ge.GroupName, groupName, StringComparison.OrdinalIgnoreCase));
		}

		/// <summary>
		/// Identifies that the data in the <see cref="GroupingDatabaseList" /> has been modified.
		/// </summary>
		internal void Modified()
		{
			if (_gdbl != null)
			{
				_gdbl.Modified = true;
			}
		}

		/// <summary>
		/// Raises the <see cref="E:DatabasesFound" /> event.
		/// </summary>
		/// <param name="e">The <see cref="NewDatabasesFoundEvent" /> instance containing the event data.</param>
		protected void OnDatabasesFound(NewDatabasesFoundEvent e)
		{
			DatabasesFound.Raise(this, e);
		}

		/// <summary>
		/// Raises the <see cref="E:DatabasesRemoved" /> event.
		/// </summary>
		/// <param name="e">The <see cref="DatabasesRemovedEvent" /> instance containing the event data.</param>
		protected void OnDatabasesRemoved(DatabasesRemovedEvent e)
		{
			DatabasesRemoved.Raise(this, e);
		}

		/// <summary>
		/// Handles the <see cref="ConnectivityChecker.CheckingComplete"/> event.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
		private void ConnectivityCheckerCheckingComplete(object sender, EventArgs e)
		{
			ConnectivityChecker checker = ConnectivityChecker.Instance;
			// Handlers are detached first, so a later check run attaches them again exactly once
			// and events from it are not handled twice.
			checker.ConnectionChecked -= ConnectivityCheckerConnectionChecked;
			checker.ConnectionChecking -= ConnectivityCheckerConnectionChecking;
			checker.CheckingComplete -= ConnectivityCheckerCheckingComplete;

			// Both accumulators are reset before the results are replayed, so the found and
			// removed notices cover only this check run.
			_sbAddedDatabases.Length = 0;

			// Do not tell tree nodes DB's were removed until results processed.
			_dbcdRemovedDatabases.Clear();

			// Results are copied into a local list before processing, so any change to the
			// checker's list during processing cannot disturb the loop.
			IList<ConnectivityCheckResult> results = ConnectivityChecker.Instance.Results;
			if (results != null)
			{
				List<ConnectivityCheckResult> resultsList = new List<ConnectivityCheckResult>();
				resultsList.AddRange(results);
				foreach (ConnectivityCheckResult result in resultsList)
				{
					result.Process(this);
				}
			}

			if (_sbAddedDatabases.Length > 0)
			{
				OnDatabasesFound(new NewDatabasesFoundEvent(_sbAddedDatabases.ToString()));
			}

			if (_dbcdRemovedDatabases.Count > 0)
			{
				StringBuilder sb = new StringBuilder(256);
				foreach (string dbcd in _dbcdRemovedDatabases)
				{
					sb.AppendLine((new SqlConnectionStringBuilder(dbcd)).RepresentativeName());
				}

				OnDatabasesRemoved(new DatabasesRemovedEvent(sb.ToString()));
			}

			// The checked event is sent last, after all results have been applied and the found
			// and removed notices raised.
			DistributeEvent(null, new DatabasesTreeConnectivityCheckedEventArgs());
		}

		/// <summary>
		/// Handles the <see cref="ConnectivityChecker.ConnectionChecked"/> event.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="DatabaseConnectionDetailsEventArgs" /> instance containing the event data.</param>
		private void ConnectivityCheckerConnectionChecked(object sender, DatabaseConnectionDetailsEventArgs e)
		{
			foreach (GroupEntry ge in _gdbl.GroupEntries)
			{
				// Only the first matching registration in each group is reported; the break ends
				// the search in that group.
				foreach (string dbcd in ge.Registrations.Where(dbcd => ConnectionStringHelper.AreEqual(dbcd, e.ConnectionString)))
				{
					DistributeEvent(null, new DatabasesTreeRegistrationConnectivityCheckedEventArgs(dbcd, ge));
					break;
				}
			}
		}

		/// <summary>
		/// Handles the <see cref="ConnectivityChecker.ConnectionChecking"/> event.
		/// </summary>
		/// <param name="sender">The sender.</param>
		/// <param name="e">The <see cref="DatabaseConnectionDetailsEventArgs" /> instance containing the event data.</param>
		private void ConnectivityCheckerConnectionChecking(object sender, DatabaseConnectionDetailsEventArgs e)
		{
			foreach (GroupEntry ge in _gdbl.GroupEntries)
			{
				foreach (string dbcd in ge.Registrations.Where(dbcd => ConnectionStringHelper.AreEqual(dbcd, e.ConnectionString)))
				{
					DistributeEvent(null, new DatabasesTreeRegistrationConnectivityCheckingEventArgs(dbcd, ge));
					break;
				}
			}
		}

		/// <summary>
		/// Finds the known server record matching the specified server record.
		/// </summary>
		/// <param name="serverRecord">The server record.</param>
		/// <returns>A <see cref="KnownServerRecord" /> class object representing the known server record.</returns>
		private KnownServerRecord FindKnownServer(KnownServerRecord serverRecord)
		{
			// This matches by reference, so an equal but separate record finds nothing and the
			// caller leaves the list unchanged.
			return _gdbl.KnownServers.FirstOrDefault(ksr => ksr == serverRecord);
		}

		/// <summary>
		/// Handles the Added event of the groupEntries control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="AddedEventArgs{GroupEntry}"/> instance containing the event data.</param>
		private void GroupEntriesAdded(object sender, AddedEventArgs<GroupEntry> e)
		{
			DistributeEvent(null, new DatabasesTreeGroupAddedEventArgs(e.Item));
		}

		/// <summary>
		/// Handles the Removed event of the groupEntries control.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="RemovedEventArgs{GroupEntry}"/> instance containing the event data.</param>
		private void GroupEntriesRemoved(object sender, RemovedEventArgs<GroupEntry> e)
		{
			DistributeEvent(null, new DatabasesTreeGroupDeletedEventArgs(e.Item));
		}

		/// <summary>
		/// Determines whether the specified database connection details is registered.
		/// </summary>
		/// <param name="dbcd">The database connection details.</param>
		/// <returns>
		/// 	<c>true</c> if the specified DBCD is registered; otherwise, <c>false</c>.
		/// </returns>
		private bool IsDatabaseRegistered(string dbcd)
		{
			return _gdbl.GroupEntries.SelectMany(ge => ge.Registrations).Any(
					dbcdReg => ConnectionStringHelper.ServerAndDatabaseAreEqual(dbcdReg, dbcd));
		}
	}
}
