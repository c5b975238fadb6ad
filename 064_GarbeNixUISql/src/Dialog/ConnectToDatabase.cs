using System;
using System.Globalization;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Sql.Controls;
using GarbeNix.UI.Sql.Properties;

namespace GarbeNix.UI.Sql.Dialog
{
    /// <summary>
    /// Allows a user to connection a Sql Server machine.
    /// </summary>
    public partial class ConnectToDatabase : DialogueForm<string>
    {
        /// <summary>
        /// Constructs a new instance of a <see cref="ConnectToDatabase"/>
        /// dialog.
        /// </summary>
        public ConnectToDatabase()
            : this(string.Empty)
        {
        }

        /// <summary>
        /// Constructs a new instance of a <see cref="ConnectToDatabase"/>
        /// dialog with the specified connection string used to populate the dialog.
        /// </summary>
        public ConnectToDatabase(string connectionString)
        {
            // Controls exist only after InitializeComponent, so the handler and connection string
            // must be set after it.
            InitializeComponent();
            // ConnectButtonClick runs when the connector reports Completed and also when the OK
            // button is clicked, so both paths go through the same validation.
            databaseConnector1.Completed += ConnectButtonClick;

            // A null or empty string leaves the connector at its designer defaults.
            if (!string.IsNullOrEmpty(connectionString))
            {
                databaseConnector1.ConnectionString = connectionString;
            }
        }

        /// <summary>
        /// Gets or sets whether this dialog is configured to allow a user to
        /// connect to a Sql Server instance without connecting to a specific database.
        /// </summary>
        public bool AllowServerOnly
        {
            get { return databaseConnector1.AllowServerOnly; }
            set { databaseConnector1.AllowServerOnly = value; }
        }

        /// <summary>
        /// Gets or sets whether this dialog is configured to require the user to connect
        /// to a database.
        /// </summary>
        public bool DatabaseMode
        {
            get { return databaseConnector1.DatabaseMode; }
            set { databaseConnector1.DatabaseMode = value; }
        }

        /// <summary>
        /// Gets or sets whether this dialog is configured to require the user to connect to
        /// a Sql Server instance using only integrated authentication.
        /// </summary>
        public bool IsIntegratedAuthenticationOnly
        {
            get { return databaseConnector1.IsIntegratedSecurityOnly; }
            set { databaseConnector1.IsIntegratedSecurityOnly = value; }
        }

        /// <summary>
        /// Gets or sets whether connection errors will show up next to the databases Combobox.
        /// </summary>
        public bool IsShowConnectionErrorsOnDatabasesComboBoxOpen
        {
            get { return databaseConnector1.IsShowConnectionErrorsOnDatabasesComboBoxOpen; }
            set { databaseConnector1.IsShowConnectionErrorsOnDatabasesComboBoxOpen = value; }
        }

        /// <summary>
        /// Sets the default database name.
        /// </summary>
        /// <param name="databaseName">
        /// The name of the default database.
        /// </param>
        public void SetDefaultDatabaseName(string databaseName)
        {
            databaseConnector1.SetDefaultDatabaseName(databaseName);
        }

        private void CancelBtnClick(object sender, EventArgs e)
        {
            Cancel();
        }

        private void ConnectButtonClick(object sender, EventArgs e)
        {
            // Each known failure shows an error and leaves the dialog open so the user can correct
            // the input. Only a state outside these cases completes the dialog.
            switch (databaseConnector1.Validity)
            {
                case DatabaseConnectionValidity.ServerNotSelected:
                    ErrorDialog.Show(Strings.ConnectToDatabase_NoServerConfigured, Strings.ConnectToDatabase_MustSpecifyServer, System.Windows.Forms.Application.ProductName, this);

                    break;
                case DatabaseConnectionValidity.DatabaseNotSelected:
                    ErrorDialog.Show(Strings.ConnectToDatabase_NoDatabaseConfigured, Strings.ConnectToDatabase_MustSpecifyDatabase, System.Windows.Forms.Application.ProductName, this);

                    break;
                // When integrated authentication is used, the connector presumably never reports
                // this state, but the check here does not depend on that.
                case DatabaseConnectionValidity.UserNameNotEntered:
                    ErrorDialog.Show(Strings.ConnectToDatabase_No_Username_Configured, Strings.ConnectToDatabase_You_must_specify_a_username_before_continuing_, System.Windows.Forms.Application.ProductName, this);

                    break;
                case DatabaseConnectionValidity.DatabaseConnectivityTestFailed:
                    // The test's own error text is placed into the localized message using the
                    // current culture, so the user sees why the connection failed.
                    ErrorDialog.Show(Strings.ConnectToDatabase_CouldNotConnectToServer, string.Format(CultureInfo.CurrentCulture, Strings.ConnectToDatabase_CouldNotConnect, databaseConnector1.LastTestErrorMessage), System.Windows.Forms.Application.ProductName, this);
                    break;
                default:
                    // The result handed to the caller is the connector's current connection
                    // string, not the one passed to the constructor.
                    Complete(databaseConnector1.ConnectionString);
                    break;
            }
        }
    }
}
