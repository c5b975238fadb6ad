/*
 * A two-page wizard form: the first page collects a server connection through the connector
 * control, and the second lists the databases found there as checkable rows. Leaving the first
 * page checks the connection, and it refills the list when the connection string differs from the
 * one last listed. When the wizard finishes, each ticked database becomes a connection string with
 * its name as the initial catalog. These strings are collected in a list that the caller reads
 * through RegistrationsSelected.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Events;
using GarbeNix.UI.Sql.Controls;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.UI.Sql.TreeView
{
	/// <summary>
	/// A wizard that registers databases found on a server.
	/// </summary>
	internal partial class DatabaseRegistration : Form
	{
	    /// <summary>
	    /// Tells whether the list currently holds the databases for _listedConnectionString; it is
	    /// reset when the second page is left in any direction but backward.
	    /// </summary>
	    private bool _targetDatabaseComboInitialised;
		/// <summary>
		/// Gets one connection string per ticked database when the wizard finishes; nothing in this
		/// class clears it.
		/// </summary>
		private readonly List<string> _addedRegistrations = new List<string>();

		/// <summary>
		/// The connection string the database list was last filled from.
		/// </summary>
		private string _listedConnectionString;
        
		public DatabaseRegistration()
		{
			InitializeComponent();

		    // Lets the connector move the wizard on by itself once it signals completion.
		    databaseConnector1.Completed += DatabaseConnector1Completed;
		}

	    private void DatabaseConnector1Completed(object sender, EventArgs e)
	    {
	        wizardControl1.NextWizardPage();
	    }

        /// <summary>
        /// Gets the registrations selected.
        /// </summary>
        /// <value>The registrations selected.</value>
        public List<string> RegistrationsSelected
        {
            // Hands out the same list instance, not a copy, so callers see what finishing added.
            get { return _addedRegistrations; }
        }

		private void DatabaseRegistrationKeyDown(object sender, KeyEventArgs e)
		{
			// KeyPreview is set on the form, so Escape reaches this handler even while a child
			// control has focus; suppressing the key press keeps it from going on to that control.
			if (e.KeyCode == Keys.Escape)
			{
				e.SuppressKeyPress = true;
				Close();
			}
		}

        private void SelectAllButtonClick(object sender, EventArgs e)
        {
            foreach (ListViewItem item in DataBasesList.Items)
            {
                item.Checked = true;
            }
        }

        private void WizardControl1ActivePageChanging(object sender, WizardActivePageChangingEventArgs e)
        {
            // On leaving the server page, each of the three validity failures shows an error and
            // cancels the page change, so the list is never built from a connection in one of
            // those states.
            if (e.CurrentPage == notebookPage1)
            {
                switch (databaseConnector1.Validity)
                {
                    case DatabaseConnectionValidity.ServerNotSelected:
                        ErrorDialog.Show(Strings.DatabaseRegistration_No_Server_Configured, Strings.DatabaseRegistration_You_must_specify_a_server_before_continuing_, Application.ProductName, this);
                        e.Allow = false;
                        return;
                    case DatabaseConnectionValidity.UserNameNotEntered:
                        ErrorDialog.Show(Strings.DatabaseRegistration_No_Username_Configured, Strings.DatabaseRegistration_You_must_specify_a_username_before_continuing_, Application.ProductName, this);
                        e.Allow = false;
                        return;
                    case DatabaseConnectionValidity.DatabaseConnectivityTestFailed:
                        ErrorDialog.Show(Strings.DatabaseRegistration_Could_Not_Connect_To_Server, string.Format(System.Globalization.CultureInfo.CurrentCulture, Strings.DatabaseRegistration_CouldNotConnect, databaseConnector1.LastTestErrorMessage), Application.ProductName, this);
                        e.Allow = false;
                        return;
                }

                // Fills the list once per server, so going back and forward without changing the
                // server keeps the user's ticks.
                if (!_targetDatabaseComboInitialised || _listedConnectionString != databaseConnector1.ConnectionString)
                {
                    // For example, if the server is edited after going back, the string no longer
                    // matches, so this block runs again and the earlier ticks are lost.
                    var testDatabaseConnectivityResult = ConnectivityTester.TestConnection(databaseConnector1.ConnectionString);
                    // The list is cleared before adding, so rows from a previous server never mix
                    // with new ones; each row uses image index 0, the first image in the list's
                    // image list.
                    DataBasesList.Items.Clear();

                    foreach (var foundDatabaseName in testDatabaseConnectivityResult.FoundDatabaseNames)
                        DataBasesList.Items.Add(new ListViewItem(foundDatabaseName, 0));

                    _listedConnectionString = databaseConnector1.ConnectionString;
                    _targetDatabaseComboInitialised = true;
                }
            }

            // Leaving the database page in any direction other than Backward drops the rows and
            // the flag, so the next pass over page one always lists again.
            if (e.CurrentPage == notebookPage2 && e.Direction != WizardPageChangeDirection.Backward)
            {
                _targetDatabaseComboInitialised = false;
                DataBasesList.Items.Clear();
            }
        }

        private void WizardControl1CancelBtnClicked(object sender, EventArgs e)
        {
            Close();
        }

        private void WizardControl1Finished(object sender, EventArgs e)
        {
            Close();
        }

        private void WizardControl1Finishing(object sender, ChangingEventArgs e)
        {
            // Only ticked rows count; with none ticked, the wizard finishes without adding
            // anything.
            foreach (ListViewItem item in DataBasesList.CheckedItems)
            {
                // Keeps the server and credentials from the connector and changes only the
                // catalog: a string for server S with the ticked row Sales gives the same settings
                // plus Initial Catalog=Sales.
                var connectionString = new SqlConnectionStringBuilder(databaseConnector1.ConnectionString)
                {
                    InitialCatalog = item.Text
                };

                _addedRegistrations.Add(connectionString.ConnectionString);
            }
        }
	}
}
