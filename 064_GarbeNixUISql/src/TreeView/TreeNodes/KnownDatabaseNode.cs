/*
 * Tree node for one database on a known server, labelled with the database name and holding the
 * server record. Its connection string is built on each read from the server name, the node text
 * as catalog and a credential. When the server has several credentials and none has been chosen,
 * the CredentialChoiceNeeded event lets a handler pick one, which is then stored on the record.
 * Each string it builds is also registered with the shared ConnectivityChecker as connected or
 * unreachable, following the server's Available flag.
 */
using System;
using System.Data.SqlClient;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.UI.Sql.TreeView.Events;

namespace GarbeNix.UI.Sql.TreeView.TreeNodes
{
	internal class KnownDatabaseNode : DatabaseLeafTreeNode
	{
		private readonly KnownServerRecord _ksr;

		public KnownDatabaseNode(string databaseName, KnownServerRecord ksr) : base(databaseName, 3)
		{
			_ksr = ksr;
			StateImageIndex = (int)CurrentStateImage;
		}

		public KnownDatabaseNode(string databaseName, KnownServerRecord ksr, bool isNew) : base(databaseName, 3)
		{
			_ksr = ksr;
			StateImageIndex = (int)CurrentStateImage;

			if (isNew)
			{
				ImageIndex = 8;
				SelectedImageIndex = 8;
			}
		}

		/// <summary>
		/// Occurs when a credential needs to be displayed to the user to override the default choice.
		/// </summary>
		public event EventHandler<CredentialChoiceNeededEventArgs> CredentialChoiceNeeded;

		public KnownServerRecord ServerEntry
		{
			get { return _ksr; }
		}

		internal override string ConnectionDetails
		{
			get
			{
				if (_ksr != null)
				{
					// Without a credential no usable string can be built, so null is returned.
					if (_ksr.Credentials.Count == 0)
					{
						return null;
					}

					if (_ksr.Credentials.Count > 1)
					{
						// Handle multiple associations.
						KnownServerCredential cred = _ksr.ChosenCredential;
						// A choice already stored on the record is reused, so the event is raised
						// only while ChosenCredential is unset.
						if (cred == null)
						{
							// Require the user to choose.
							CredentialChoiceNeededEventArgs e = new CredentialChoiceNeededEventArgs(_ksr);
							OnCredentialChoiceNeeded(e);
							// A cancelled event, or a handler that picks no credential, leaves
							// cred null; nothing is stored and the getter returns null.
							if (!e.Cancel)
							{
								if (e.ChosenCredential != null)
								{
									cred = _ksr.ChosenCredential = e.ChosenCredential;
								}
							}
						}
						if (cred != null)
						{
							SqlConnectionStringBuilder csBuilder = new SqlConnectionStringBuilder
							{
								DataSource = _ksr.ServerName,
								InitialCatalog = Text,
								UserID = cred.UserName,
								Password = cred.Password,
								IntegratedSecurity = cred.UseIntegratedSecurity
							};
							string dbcd = csBuilder.ConnectionString;
							ApplyConnectivityStatusToDbcd(dbcd);
							return dbcd;
						}
						return null;
					}

					// Handle single association.
					SqlConnectionStringBuilder csBuilder2 = new SqlConnectionStringBuilder
					{
						DataSource = _ksr.ServerName,
						InitialCatalog = Text,
						UserID = _ksr.Credentials[0].UserName,
						Password = _ksr.Credentials[0].Password,
						IntegratedSecurity = _ksr.Credentials[0].UseIntegratedSecurity
					};
					string dbcd2 = csBuilder2.ConnectionString;
					ApplyConnectivityStatusToDbcd(dbcd2);
					return dbcd2;
				}
				return null;
			}
			set
			{
			}
		}

		/// <summary>
		/// Builds the server-and-catalog string with empty user, empty password and integrated
		/// security off, the same form ProcessDatabaseRemoved uses as its lookup key; it still
		/// returns null when the server has no credentials.
		/// </summary>
		internal string ConnectionDetailsWithDefaultCredentials
		{
			get
			{
				if (_ksr != null)
				{
					if (_ksr.Credentials.Count == 0)
					{
						return null;
					}
					SqlConnectionStringBuilder csBuilder = new SqlConnectionStringBuilder
					{
						DataSource = _ksr.ServerName,
						InitialCatalog = Text,
						UserID = string.Empty,
						Password = string.Empty,
						IntegratedSecurity = false
					};
					string dbcd = csBuilder.ConnectionString;

					ApplyConnectivityStatusToDbcd(dbcd);
					return dbcd;
				}
				return null;
			}
		}

		/// <summary>
		/// Sealed so every known database node takes its state image only from the server's
		/// Available flag.
		/// </summary>
		internal sealed override DatabasesTreeView.StateImages CurrentStateImage
		{
			get
			{
				return _ksr.Available
					? DatabasesTreeView.StateImages.Available
					: DatabasesTreeView.StateImages.NotAvailable;
			}
		}

		/// <summary>
		/// Known database nodes report no owning group entry.
		/// </summary>
		internal override GroupEntry ParentGroupEntry { get { return null; } }

		protected void OnCredentialChoiceNeeded(CredentialChoiceNeededEventArgs e)
		{
			CredentialChoiceNeeded.Raise(this, e);
		}

		/// <summary>
		/// Applies the connectivity status to a specified database connection details.
		/// </summary>
		/// <param name="dbcd">The database connection details.</param>
		private void ApplyConnectivityStatusToDbcd(string dbcd)
		{
			ConnectivityChecker.Instance.SetConnectivityState(dbcd,
			                                                  _ksr.Available
				                                                  ? ConnectivityTestStatus.ConnectedOk
				                                                  : ConnectivityTestStatus.CannotConnectToServer);
		}
	}
}
