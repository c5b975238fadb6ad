/*
 * A WinForms user control collects a SQL Server name, an authentication mode, optional SQL login
 * credentials and, in database mode, a database name, and assembles them into a connection string
 * with SqlConnectionStringBuilder. The ConnectionString setter runs the other way: it parses a
 * string back into the combo boxes and text boxes and switches the security mode to match.
 * Changing the server or the security mode calls ServerModified, which discards the cached
 * database list so the next drop-down of the database combo tests the connection again and refills
 * it. Reading Validity checks the fields, then runs a live connectivity test that can prompt for a
 * password change. Pressing Enter in the input fields moves focus forward or raises Completed.
 */
using System;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Drawing;
using System.Globalization;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Sql;
using GarbeNix.Common.Sql.ConnectivityChecking;
using GarbeNix.UI.Dialog;
using GarbeNix.UI.Helper;
using GarbeNix.UI.Sql.Properties;
using System.Windows.Forms;

namespace GarbeNix.UI.Sql.Controls
{
    public class DatabaseConnector : UserControl
    {
        /// <summary>
        /// True once a successful drop-down test has filled the database list; ServerModified
        /// clears it so the next drop-down queries again.
        /// </summary>
        private bool _databaseComboInitialised;
        /// <summary>
        /// Fallback database name that ServerModified puts into the database combo when its text is
        /// blank.
        /// </summary>
        private string _defaultDatabaseName;
        /// <summary>
        /// Guards DatabaseConnectorEnter so the known servers are merged into the server combo only
        /// the first time focus enters the control.
        /// </summary>
        private bool _initialisationDone;
        private bool _isIntegratedSecurityOnly;
        private IContainer components;
        private DisplayElements.VistaLabel sqlServerLabel;
        private CommandLinks.CommandLinkControl findLocalServersButton;
        private ComboBox sqlServerNameCombo;
        private TableLayoutPanel tableLayoutPanel1;
        private DisplayElements.VistaLabel databaseLabel;
        private DisplayElements.VistaLabel passwordLabel;
        private CommandLinks.CommandLinkControl sqlServerSecurityButton;
        private TextBox usernameTextBox;
        private TextBox passwordTextBox;
        private DisplayElements.VistaLabel userNameLabel;
        private CommandLinks.CommandLinkControl integratedSecurityButton;
        private ComboBox databaseCombo;
        private DisplayElements.WaitPointer searchActiveWait;
        /// <summary>
        /// Starts true, so the database row is shown and InitialCatalog goes into ConnectionString
        /// until DatabaseMode is set false.
        /// </summary>
        private bool _databaseMode = true;
        /// <summary>
        /// Starts true, so the constructor's UsingIntegratedSecurity call does not trigger
        /// ServerModified; it only sets the button highlights and hides the login rows.
        /// </summary>
        private bool _usingIntegratedSecurity = true;

        public DatabaseConnector()
        {
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);

            InitializeComponent();

            // Applies the initial integrated-security layout: the user and password rows collapse,
            // and SetHeight sizes the control to match.
            UsingIntegratedSecurity();

            IsShowConnectionErrorsOnDatabasesComboBoxOpen = true;
        }

        /// <summary>
        /// Raised when Enter is pressed in the last relevant field: the database combo, or the
        /// server combo or password box when database mode is off.
        /// </summary>
        public event EventHandler<EventArgs> Completed;

        /// <summary>
        /// When true, Validity accepts an empty database name even in database mode.
        /// </summary>
        public bool AllowServerOnly { get; set; }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string ConnectionString
        {
            // The string is rebuilt from the current UI state on every read. Under integrated
            // security, any text left in the user and password boxes is ignored. For example,
            // server "srv", integrated mode and database "Sales" produce entries for Data Source,
            // Integrated Security and Initial Catalog.
            get
            {
                var connectionString = new SqlConnectionStringBuilder
                                           {
                                               DataSource = sqlServerNameCombo.Text
                                           };


                if (_usingIntegratedSecurity)
                {
                    connectionString.IntegratedSecurity = true;
                }
                else
                {
                    connectionString.UserID = usernameTextBox.Text;
                    connectionString.Password = passwordTextBox.Text;
                }

                // Outside database mode the catalog is omitted, even if the database combo still
                // holds text.
                if (_databaseMode)
                {
                    connectionString.InitialCatalog = databaseCombo.Text;
                }

                return connectionString.ToString();
            }
            // A null value, or a string the builder rejects with FormatException or
            // ArgumentException, is silently ignored and leaves the control unchanged.
            set
            {
                if (value == null)
                {
                    return;
                }

                SqlConnectionStringBuilder connectionStringBuilder;

                try
                {
                    connectionStringBuilder = new SqlConnectionStringBuilder(value);
                }
                catch (FormatException)
                {
                    return;
                }
                catch (ArgumentException)
                {
                    return;
                }

                // The parsed server is added to the list if missing, so it shows as a choice as
                // well as the current text.
                if (sqlServerNameCombo.Items.Contains(connectionStringBuilder.DataSource) == false)
                {
                    sqlServerNameCombo.Items.Add(connectionStringBuilder.DataSource);
                }

                // If the text changes, TextChanged runs ServerModified and clears the database
                // list. The database text is therefore written afterwards, so the parsed catalog
                // is what remains.
                sqlServerNameCombo.Text = connectionStringBuilder.DataSource;

                databaseCombo.Text = connectionStringBuilder.InitialCatalog;

                // The mode switch can call ServerModified again, but it keeps a non-blank database
                // name. The credentials are written after the switch so the matching boxes are
                // visible.
                if (connectionStringBuilder.IntegratedSecurity)
                {
                    UsingIntegratedSecurity();
                    usernameTextBox.Text = string.Empty;
                    passwordTextBox.Text = string.Empty;
                }
                else
                {
                    UsingSqlServerSecurity();
                    usernameTextBox.Text = connectionStringBuilder.UserID;
                    passwordTextBox.Text = connectionStringBuilder.Password;
                }
            }
        }

        public bool DatabaseMode
        {
            get { return _databaseMode; }
            set
            {
                // Does nothing when the value is unchanged. The field must be updated before
                // SetHeight, because SetHeight reads it to decide which element ends the control.
                if (_databaseMode == value)
                {
                    return;
                }
                databaseCombo.Visible = value;
                databaseLabel.Visible = value;
                _databaseMode = value;
                SetHeight();
            }
        }

        public bool IsIntegratedSecurityOnly
        {
            get { return _isIntegratedSecurityOnly; }
            // Setting true forces integrated mode and disables the SQL login button. Setting false
            // only re-enables the button; the current mode is left as it is.
            set
            {
                _isIntegratedSecurityOnly = value;
                if (_isIntegratedSecurityOnly)
                {
                    UsingIntegratedSecurity();
                }

                sqlServerSecurityButton.Enabled = !_isIntegratedSecurityOnly;
            }
        }

        /// <summary>
        /// When false, a failed connection on opening the database drop-down fails silently and the
        /// list stays empty.
        /// </summary>
        public bool IsShowConnectionErrorsOnDatabasesComboBoxOpen { get; set; }

        /// <summary>
        /// Copied from every Validity test that gets as far as connecting, whether the test
        /// succeeds or fails.
        /// </summary>
        public string LastTestErrorMessage { get; private set; }

        public DatabaseConnectionValidity Validity
        {
            // Checks run in order: server, then user name (SQL login only), then database
            // (database mode without AllowServerOnly). Only after those does it open a live
            // connection. Each read can therefore block on the network, show a modal dialog,
            // replace the database list and record the server, so it should not be read casually.
            get
            {
                if (string.IsNullOrEmpty(sqlServerNameCombo.Text))
                {
                    return DatabaseConnectionValidity.ServerNotSelected;
                }

                if (string.IsNullOrEmpty(usernameTextBox.Text) && _usingIntegratedSecurity == false)
                {
                    return DatabaseConnectionValidity.UserNameNotEntered;
                }

                if (string.IsNullOrEmpty(databaseCombo.Text) && _databaseMode && AllowServerOnly == false)
                {
                    return DatabaseConnectionValidity.DatabaseNotSelected;
                }

                var result = ConnectivityTester.TestConnection(ConnectionString);

                // The dialog gets the current connection string. On OK the new password goes into
                // the box and the test is repeated. On cancel the status stays
                // PasswordChangeRequired, which is not ConnectedOk, so the result is failure.
                if (result.Status == ConnectivityTestStatus.PasswordChangeRequired)
                {
                    using (var form = new DatabaseConnectorChangePassword(ConnectionString))
                    {
                        if (form.ShowDialog() == DialogResult.OK)
                        {
                            passwordTextBox.Text = form.NewPassword;
                            result = ConnectivityTester.TestConnection(ConnectionString);
                        }
                    }
                }

                LastTestErrorMessage = result.ErrorMessage;

                // A successful test replaces the database list with the names it found.
                // _databaseComboInitialised is not set here, so the next drop-down still runs its
                // own test.
                if (result.Status == ConnectivityTestStatus.ConnectedOk)
                {
                    databaseCombo.Items.Clear();
                    result.FoundDatabaseNames.Each(x => databaseCombo.Items.Add(x));
                }
                else
                {
                    return DatabaseConnectionValidity.DatabaseConnectivityTestFailed;
                }

                // The server name is passed to SqlServerEnumerator.AddServerName only after a
                // successful connection.
                SqlServerEnumerator.AddServerName(sqlServerNameCombo.Text);

                return DatabaseConnectionValidity.Valid;
            }
        }

        /// <summary>
        /// Stores the name for ServerModified, and fills the database combo now only if its text is
        /// empty, so a name already typed or loaded is never overwritten.
        /// </summary>
        public void SetDefaultDatabaseName(string databaseName)
        {
            _defaultDatabaseName = databaseName;

            if (string.IsNullOrEmpty(databaseCombo.Text))
            {
                databaseCombo.Text = databaseName;
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            // Flipping the first four rows to Absolute and back to AutoSize makes the table layout
            // measure their heights again after the width changes.
            for (int i = 0; i < 4; i++)
            {
                tableLayoutPanel1.RowStyles[i].SizeType = SizeType.Absolute;
                tableLayoutPanel1.RowStyles[i].SizeType = SizeType.AutoSize;
            }

            // Invalidating the parent repaints the area behind this transparent control.
            Parent?.Invalidate();
        }

        private void DatabaseComboDropDown(object sender, EventArgs e)
        {
            // Once filled, the list is reused for later drop-downs until ServerModified resets the
            // flag.
            if (_databaseComboInitialised)
            {
                return;
            }

            if (string.IsNullOrEmpty(sqlServerNameCombo.Text))
            {
                ErrorDialog.Show(Strings.DatabaseConnector_NoServerSelected, Strings.DatabaseConnector_PleaseSelectASQLServer, Application.ProductName, this);
                return;
            }

            var connectionString = new SqlConnectionStringBuilder(ConnectionString);


            string[] databaseNames;

            // In database mode the typed catalog is tried first and master is the fallback. For
            // example, if "Sales" does not exist, the first test fails, the second connects to
            // master and still lists the databases. Otherwise a single attempt is made with no
            // catalog.
            if (_databaseMode)
            {
                databaseNames = new[] {connectionString.InitialCatalog, "master"};
            }
            else
            {
                connectionString.InitialCatalog = string.Empty;
                databaseNames = new[] {string.Empty};
            }

            ConnectivityTestResult connectivityResult = null;
            ConnectivityTestStatus result = default(ConnectivityTestStatus);

            for (int i = 0; i < databaseNames.Length; i++)
            {
                connectionString.InitialCatalog = databaseNames[i];

                connectivityResult = ConnectivityTester.TestConnection(connectionString.ConnectionString);
                result = connectivityResult.Status;

                if (result == ConnectivityTestStatus.ConnectedOk)
                {
                    break;
                }
            }

            // On failure the flag stays false, so the next drop-down tries again.
            if (result != ConnectivityTestStatus.ConnectedOk)
            {
                if (IsShowConnectionErrorsOnDatabasesComboBoxOpen)
                {
                    ErrorDialog.Show(Strings.DatabaseConnector_CannotConnectToServer,
                                     string.Format(CultureInfo.CurrentCulture, Strings.DatabaseConnector_CannotConnectToServerError, sqlServerNameCombo.Text,
                                                   connectivityResult?.ErrorMessage ?? Strings.ConnectToDatabase_NoDatabaseConfigured), Application.ProductName, this);
                }

                return;
            }

            // The list is replaced with the found names, and the flag is set only on this
            // successful path.
            databaseCombo.Items.Clear();
            connectivityResult?.FoundDatabaseNames?.Each(x => databaseCombo.Items.Add(x));

            _databaseComboInitialised = true;
        }

        private void DatabaseComboKeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter arrives as a carriage return or a line feed. Both are marked handled and
            // blanked so no character reaches the combo.
            if ((e.KeyChar != '\r') && (e.KeyChar != '\n'))
            {
                return;
            }

            e.Handled = true;
            e.KeyChar = '\0';

            Completed.Raise(this);
        }

        private void DatabaseConnectorEnter(object sender, EventArgs e)
        {
            if (_initialisationDone)
            {
                return;
            }

            // Merges servers already known to SqlServerEnumerator into the combo, skipping any
            // names it already holds.
            SqlServerEnumerator.Servers.Where(serverName => sqlServerNameCombo.Items.Contains(serverName) == false).Each(serverName => sqlServerNameCombo.Items.Add(serverName));

            _initialisationDone = true;
        }

        private void FindLocalServersButtonClick(object sender, EventArgs e)
        {
            // Shows a searching message and the wait animation, then starts the search with
            // SearchComplete as the callback that ends both.
            findLocalServersButton.SubInstruction = Strings.DatabaseConnector_FindingSQLServers;
            searchActiveWait.Active = true;
            SqlServerEnumerator.PerformSearch(true, SearchComplete);
        }

        private void IntegratedSecurityButtonClick(object sender, EventArgs e)
        {
            UsingIntegratedSecurity();
        }

        private void PasswordTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the password box moves on to the database combo in database mode; otherwise
            // it completes the input.
            if ((e.KeyChar != '\n') && (e.KeyChar != '\r'))
            {
                return;
            }

            e.Handled = true;
            e.KeyChar = '\0';

            if (_databaseMode)
            {
                databaseCombo.Focus();
            }
            else
            {
                Completed.Raise(this);
            }
        }

        private void SearchComplete()
        {
            try
            {
                // The callback may arrive on another thread. It then re-posts itself to the UI
                // thread, and the second call does the work.
                if (InvokeRequired)
                {
                    this.InvokeSafe(new MethodInvoker(SearchComplete));
                }
                else
                {
                    // Add servers that were not already in the combo box's list of items and count those added

                    var numberAdded = 0;

                    SqlServerEnumerator.Servers.Where(serverName => sqlServerNameCombo.Items.Contains(serverName) == false)
                                       .Each(
                                           serverName =>
                                               {
                                                   sqlServerNameCombo.Items.Add(serverName);

                                                   numberAdded++;
                                               });

                    searchActiveWait.Active = false;
                    findLocalServersButton.Glyph = Images.SQLServerSearchDone;

                    // One new server picks the singular format. Zero, or any count above one such
                    // as 3, picks the plural.
                    var formatString = numberAdded == 1
                                           ? Strings.DatabaseConnector_SearchCompleteSingular
                                           : Strings.DatabaseConnector_SearchCompletePlural;

                    findLocalServersButton.SubInstruction = string.Format(CultureInfo.CurrentCulture, formatString, numberAdded);
                }
            }
            catch (ObjectDisposedException)
            {
            }
        }

        private void ServerModified()
        {
            // Keeps a typed database name across server changes. A blank or whitespace name is
            // replaced by the default, or by empty if no default was set.
            var currentDatabaseName = databaseCombo.Text;

            _databaseComboInitialised = false;

            // Clearing the list and the flag makes the next drop-down query the new server and
            // credentials instead of showing stale names.
            databaseCombo.Items.Clear();

            databaseCombo.Text = string.IsNullOrWhiteSpace(currentDatabaseName) ? _defaultDatabaseName ?? string.Empty : currentDatabaseName;
        }

        private void SetHeight()
        {
            // The height runs to the bottom of the last visible element plus 3 pixels: the
            // database combo in database mode, the password box under SQL login, otherwise the SQL
            // login button.
            if (_databaseMode)
            {
                Height = databaseCombo.Bottom + 3;
            }
            else if (_usingIntegratedSecurity == false)
            {
                Height = passwordTextBox.Bottom + 3;
            }
            else
            {
                Height = sqlServerSecurityButton.Bottom + 3;
            }
        }

        private void ShowSqlServerAuthBoxes(bool show)
        {
            userNameLabel.Visible = show;
            passwordLabel.Visible = show;
            usernameTextBox.Visible = show;
            passwordTextBox.Visible = show;

            // Hidden boxes are also disabled and taken out of the tab order, so focus cannot land
            // on an invisible field.
            usernameTextBox.Enabled = show;
            passwordTextBox.Enabled = show;

            usernameTextBox.TabStop = show;
            passwordTextBox.TabStop = show;


            for (int i = 0; i < 4; i++)
            {
                tableLayoutPanel1.RowStyles[i].SizeType = SizeType.Absolute;
                tableLayoutPanel1.RowStyles[i].SizeType = SizeType.AutoSize;
            }

            // Rows 4 and 5 hold the user and password fields. Shown, each is a fixed 27 pixels;
            // hidden, it becomes auto-sized with no visible content, so it collapses.
            tableLayoutPanel1.RowStyles[4].SizeType = (show ? SizeType.Absolute : SizeType.AutoSize);
            tableLayoutPanel1.RowStyles[4].Height = show ? 27 : 0;

            tableLayoutPanel1.RowStyles[5].SizeType = (show ? SizeType.Absolute : SizeType.AutoSize);
            tableLayoutPanel1.RowStyles[5].Height = show ? 27 : 0;

            SetHeight();
        }

        private void SqlServerNameComboKeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the server combo moves on to the database combo in database mode; otherwise
            // it completes the input.
            if ((e.KeyChar != '\r') && (e.KeyChar != '\n'))
            {
                return;
            }

            e.Handled = true;
            e.KeyChar = '\0';

            if (_databaseMode)
            {
                databaseCombo.Focus();
            }
            else
            {
                Completed.Raise(this);
            }
        }

        /// <summary>
        /// Both picking a listed server and typing in the server combo reset the database list
        /// through ServerModified.
        /// </summary>
        private void SqlServerNameComboSelectedIndexChanged(object sender, EventArgs e)
        {
            ServerModified();
        }

        private void SqlServerNameComboTextChanged(object sender, EventArgs e)
        {
            ServerModified();
        }

        private void SqlServerSecurityButtonClick(object sender, EventArgs e)
        {
            UsingSqlServerSecurity();
        }

        private void UsernameTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the user name box always moves on to the password box.
            if ((e.KeyChar != '\n') && (e.KeyChar != '\r'))
            {
                return;
            }

            e.Handled = true;
            e.KeyChar = '\0';

            passwordTextBox.Focus();
        }

        private void UsingIntegratedSecurity()
        {
            // ServerModified runs only when the mode actually flips from SQL login, because
            // different credentials can see different databases.
            if (_usingIntegratedSecurity == false)
            {
                ServerModified();
            }

            this.SuspendDrawing();

            integratedSecurityButton.SelectHighlight();
            sqlServerSecurityButton.DeselectHighlight();

            _usingIntegratedSecurity = true;
            ShowSqlServerAuthBoxes(false);

            this.ResumeDrawing(true);
        }

        private void UsingSqlServerSecurity()
        {
            // Mirrors UsingIntegratedSecurity: the database list is reset only when switching away
            // from integrated security.
            if (_usingIntegratedSecurity)
            {
                ServerModified();
            }

            this.SuspendDrawing();

            sqlServerSecurityButton.SelectHighlight();
            integratedSecurityButton.DeselectHighlight();

            _usingIntegratedSecurity = false;
            ShowSqlServerAuthBoxes(true);

            this.ResumeDrawing(true);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();

                sqlServerLabel.Dispose();
                findLocalServersButton.Dispose();
                sqlServerNameCombo.Dispose();
                tableLayoutPanel1.Dispose();
                databaseLabel.Dispose();
                passwordLabel.Dispose();
                sqlServerSecurityButton.Dispose();
                usernameTextBox.Dispose();
                passwordTextBox.Dispose();
                userNameLabel.Dispose();
                integratedSecurityButton.Dispose();
                databaseCombo.Dispose();
                searchActiveWait.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds a three-column table: 82 and 77 pixel fixed columns, with the third taking the
        /// remaining width. It has nine rows, where row 6 is an 8 pixel spacer and rows 4 and 5
        /// hold the initially hidden login fields. All event handlers are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            sqlServerNameCombo = new ComboBox();
            tableLayoutPanel1 = new TableLayoutPanel();
            sqlServerLabel = new DisplayElements.VistaLabel();
            findLocalServersButton = new CommandLinks.CommandLinkControl();
            searchActiveWait = new DisplayElements.WaitPointer();
            integratedSecurityButton = new CommandLinks.CommandLinkControl();
            sqlServerSecurityButton = new CommandLinks.CommandLinkControl();
            usernameTextBox = new TextBox();
            userNameLabel = new DisplayElements.VistaLabel();
            passwordLabel = new DisplayElements.VistaLabel();
            passwordTextBox = new TextBox();
            databaseLabel = new DisplayElements.VistaLabel();
            databaseCombo = new ComboBox();
            tableLayoutPanel1.SuspendLayout();
            ((ISupportInitialize)sqlServerLabel).BeginInit();
            ((ISupportInitialize)userNameLabel).BeginInit();
            ((ISupportInitialize)passwordLabel).BeginInit();
            ((ISupportInitialize)databaseLabel).BeginInit();
            SuspendLayout();
            // 
            // sqlServerNameCombo
            // 
            tableLayoutPanel1.SetColumnSpan(sqlServerNameCombo, 2);
            sqlServerNameCombo.Dock = DockStyle.Fill;
            sqlServerNameCombo.FormattingEnabled = true;
            sqlServerNameCombo.Location = new Point(84, 2);
            sqlServerNameCombo.Margin = new Padding(2, 2, 0, 2);
            sqlServerNameCombo.Name = "sqlServerNameCombo";
            sqlServerNameCombo.Size = new Size(388, 21);
            sqlServerNameCombo.TabIndex = 0;
            sqlServerNameCombo.SelectedIndexChanged += SqlServerNameComboSelectedIndexChanged;
            sqlServerNameCombo.TextChanged += SqlServerNameComboTextChanged;
            sqlServerNameCombo.KeyPress += SqlServerNameComboKeyPress;
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.ColumnCount = 3;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 82F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 77F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.Controls.Add(sqlServerLabel, 0, 0);
            tableLayoutPanel1.Controls.Add(findLocalServersButton, 1, 1);
            tableLayoutPanel1.Controls.Add(searchActiveWait, 0, 1);
            tableLayoutPanel1.Controls.Add(integratedSecurityButton, 1, 2);
            tableLayoutPanel1.Controls.Add(sqlServerSecurityButton, 1, 3);
            tableLayoutPanel1.Controls.Add(usernameTextBox, 2, 4);
            tableLayoutPanel1.Controls.Add(userNameLabel, 1, 4);
            tableLayoutPanel1.Controls.Add(passwordLabel, 1, 5);
            tableLayoutPanel1.Controls.Add(passwordTextBox, 2, 5);
            tableLayoutPanel1.Controls.Add(databaseLabel, 0, 7);
            tableLayoutPanel1.Controls.Add(sqlServerNameCombo, 1, 0);
            tableLayoutPanel1.Controls.Add(databaseCombo, 1, 7);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 0);
            tableLayoutPanel1.Margin = new Padding(2);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.Padding = new Padding(0, 0, 8, 0);
            tableLayoutPanel1.RowCount = 9;
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 8F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.Size = new Size(480, 328);
            tableLayoutPanel1.TabIndex = 0;
            // 
            // sqlServerLabel
            // 
            sqlServerLabel.Anchor = AnchorStyles.Right;
            sqlServerLabel.AutoSizeHeight = true;
            sqlServerLabel.AutoSizeWidth = true;
            sqlServerLabel.BackColor = Color.Transparent;
            sqlServerLabel.FileNameEllipsis = false;
            sqlServerLabel.Font = new Font("Segoe UI", 9F);
            sqlServerLabel.Location = new Point(21, 5);
            sqlServerLabel.Margin = new Padding(2);
            sqlServerLabel.Name = "sqlServerLabel";
            sqlServerLabel.Size = new Size(59, 15);
            sqlServerLabel.TabIndex = 0;
            sqlServerLabel.TabStop = false;
            sqlServerLabel.Text = Strings.Global_SqlServer;
            sqlServerLabel.UILabelType = DisplayElements.UILabelType.Normal;
            // 
            // findLocalServersButton
            // 
            findLocalServersButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            findLocalServersButton.AutoWidthAdjust = false;
            findLocalServersButton.BackColor = Color.Transparent;
            tableLayoutPanel1.SetColumnSpan(findLocalServersButton, 2);
            findLocalServersButton.DisabledGlyph = null;
            findLocalServersButton.Dock = DockStyle.Fill;
            findLocalServersButton.FocusRectColor = Color.Blue;
            findLocalServersButton.FocusRectForced = false;
            findLocalServersButton.FocusRectInhibited = false;
            findLocalServersButton.ForceDesaturatedGlyph = true;
            findLocalServersButton.Glyph = Images.SearchForSQLServers;
            findLocalServersButton.GlyphOffset = new Point(0, 0);
            findLocalServersButton.HotGlyph = null;
            findLocalServersButton.Location = new Point(82, 27);
            findLocalServersButton.Margin = new Padding(0, 2, 0, 2);
            findLocalServersButton.Name = "findLocalServersButton";
            findLocalServersButton.Size = new Size(390, 64);
            findLocalServersButton.SubInstruction = "Populate server list with locally available SQL Servers...";
            findLocalServersButton.TabIndex = 1;
            findLocalServersButton.Text = Strings.Global_FindLocalServers;
            findLocalServersButton.ToolTipText = null;
            findLocalServersButton.Click += FindLocalServersButtonClick;
            // 
            // searchActiveWait
            // 
            searchActiveWait.Active = false;
            searchActiveWait.BackColor = Color.Transparent;
            searchActiveWait.Dock = DockStyle.Fill;
            searchActiveWait.Location = new Point(4, 29);
            searchActiveWait.Margin = new Padding(4);
            searchActiveWait.Name = "searchActiveWait";
            searchActiveWait.ProgressColor = Color.FromArgb(0, 130, 164);
            searchActiveWait.ProgressPercent = 0;
            searchActiveWait.ProgressSegmentShown = false;
            searchActiveWait.ProgressShown = false;
            searchActiveWait.SegmentBottomWidth = 2;
            searchActiveWait.SegmentWidth = 4;
            searchActiveWait.Size = new Size(74, 60);
            searchActiveWait.TabIndex = 2;
            searchActiveWait.TabStop = false;
            // 
            // integratedSecurityButton
            // 
            integratedSecurityButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            integratedSecurityButton.AutoWidthAdjust = false;
            integratedSecurityButton.BackColor = Color.Transparent;
            tableLayoutPanel1.SetColumnSpan(integratedSecurityButton, 2);
            integratedSecurityButton.DisabledGlyph = null;
            integratedSecurityButton.Dock = DockStyle.Fill;
            integratedSecurityButton.FocusRectColor = Color.Blue;
            integratedSecurityButton.FocusRectForced = false;
            integratedSecurityButton.FocusRectInhibited = true;
            integratedSecurityButton.ForceDesaturatedGlyph = false;
            integratedSecurityButton.Glyph = Images.IntegratedSecurity;
            integratedSecurityButton.GlyphOffset = new Point(0, 0);
            integratedSecurityButton.HotGlyph = null;
            integratedSecurityButton.Location = new Point(82, 95);
            integratedSecurityButton.Margin = new Padding(0, 2, 0, 2);
            integratedSecurityButton.Name = "integratedSecurityButton";
            integratedSecurityButton.Size = new Size(390, 79);
            integratedSecurityButton.SubInstruction = "Use Windows integrated security to authenticate with the server";
            integratedSecurityButton.TabIndex = 2;
            integratedSecurityButton.Text = Strings.Global_IntegratedSecurity;
            integratedSecurityButton.ToolTipText = null;
            integratedSecurityButton.Click += IntegratedSecurityButtonClick;
            // 
            // sqlServerSecurityButton
            // 
            sqlServerSecurityButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            sqlServerSecurityButton.AutoWidthAdjust = false;
            sqlServerSecurityButton.BackColor = Color.Transparent;
            tableLayoutPanel1.SetColumnSpan(sqlServerSecurityButton, 2);
            sqlServerSecurityButton.DisabledGlyph = null;
            sqlServerSecurityButton.Dock = DockStyle.Fill;
            sqlServerSecurityButton.FocusRectColor = Color.Blue;
            sqlServerSecurityButton.FocusRectForced = false;
            sqlServerSecurityButton.FocusRectInhibited = true;
            sqlServerSecurityButton.ForceDesaturatedGlyph = false;
            sqlServerSecurityButton.Glyph = Images.SQLServerSecurity;
            sqlServerSecurityButton.GlyphOffset = new Point(0, 0);
            sqlServerSecurityButton.HotGlyph = null;
            sqlServerSecurityButton.Location = new Point(82, 178);
            sqlServerSecurityButton.Margin = new Padding(0, 2, 0, 2);
            sqlServerSecurityButton.Name = "sqlServerSecurityButton";
            sqlServerSecurityButton.Size = new Size(390, 64);
            sqlServerSecurityButton.SubInstruction = "Use a SQL Server logon username and password";
            sqlServerSecurityButton.TabIndex = 3;
            sqlServerSecurityButton.Text = Strings.Global_SqlServerSecurity;
            sqlServerSecurityButton.ToolTipText = null;
            sqlServerSecurityButton.Click += SqlServerSecurityButtonClick;
            // 
            // usernameTextBox
            // 
            usernameTextBox.Dock = DockStyle.Fill;
            usernameTextBox.Location = new Point(161, 246);
            usernameTextBox.Margin = new Padding(2, 2, 0, 2);
            usernameTextBox.Name = "usernameTextBox";
            usernameTextBox.Size = new Size(311, 20);
            usernameTextBox.TabIndex = 4;
            usernameTextBox.Visible = false;
            usernameTextBox.KeyPress += UsernameTextBoxKeyPress;
            // 
            // userNameLabel
            // 
            userNameLabel.Anchor = AnchorStyles.Right;
            userNameLabel.AutoSizeHeight = true;
            userNameLabel.AutoSizeWidth = true;
            userNameLabel.BackColor = Color.Transparent;
            userNameLabel.FileNameEllipsis = false;
            userNameLabel.Font = new Font("Segoe UI", 9F);
            userNameLabel.Location = new Point(98, 248);
            userNameLabel.Margin = new Padding(2);
            userNameLabel.Name = "userNameLabel";
            userNameLabel.Size = new Size(59, 15);
            userNameLabel.TabIndex = 6;
            userNameLabel.TabStop = false;
            userNameLabel.Text = Strings.Global_UserName;
            userNameLabel.UILabelType = DisplayElements.UILabelType.Normal;
            userNameLabel.Visible = false;
            // 
            // passwordLabel
            // 
            passwordLabel.Anchor = AnchorStyles.Right;
            passwordLabel.AutoSizeHeight = true;
            passwordLabel.AutoSizeWidth = true;
            passwordLabel.BackColor = Color.Transparent;
            passwordLabel.FileNameEllipsis = false;
            passwordLabel.Font = new Font("Segoe UI", 9F);
            passwordLabel.Location = new Point(104, 272);
            passwordLabel.Margin = new Padding(2);
            passwordLabel.Name = "passwordLabel";
            passwordLabel.Size = new Size(53, 15);
            passwordLabel.TabIndex = 8;
            passwordLabel.TabStop = false;
            passwordLabel.Text = Strings.Global_Password;
            passwordLabel.UILabelType = DisplayElements.UILabelType.Normal;
            passwordLabel.Visible = false;
            // 
            // passwordTextBox
            // 
            passwordTextBox.Dock = DockStyle.Fill;
            passwordTextBox.Location = new Point(161, 270);
            passwordTextBox.Margin = new Padding(2, 2, 0, 2);
            passwordTextBox.Name = "passwordTextBox";
            passwordTextBox.PasswordChar = '*';
            passwordTextBox.Size = new Size(311, 20);
            passwordTextBox.TabIndex = 5;
            passwordTextBox.Visible = false;
            passwordTextBox.KeyPress += PasswordTextBoxKeyPress;
            // 
            // databaseLabel
            // 
            databaseLabel.Anchor = AnchorStyles.Right;
            databaseLabel.AutoSizeHeight = true;
            databaseLabel.AutoSizeWidth = true;
            databaseLabel.BackColor = Color.Transparent;
            databaseLabel.FileNameEllipsis = false;
            databaseLabel.Font = new Font("Segoe UI", 9F);
            databaseLabel.Location = new Point(29, 305);
            databaseLabel.Margin = new Padding(2);
            databaseLabel.Name = "vistaLabel4";
            databaseLabel.Size = new Size(51, 15);
            databaseLabel.TabIndex = 10;
            databaseLabel.TabStop = false;
            databaseLabel.Text = Strings.Global_Database;
            databaseLabel.UILabelType = DisplayElements.UILabelType.Normal;
            // 
            // databaseCombo
            // 
            tableLayoutPanel1.SetColumnSpan(databaseCombo, 2);
            databaseCombo.Dock = DockStyle.Fill;
            databaseCombo.FormattingEnabled = true;
            databaseCombo.Location = new Point(84, 302);
            databaseCombo.Margin = new Padding(2, 2, 0, 2);
            databaseCombo.Name = "databaseCombo";
            databaseCombo.Size = new Size(388, 21);
            databaseCombo.TabIndex = 6;
            databaseCombo.DropDown += DatabaseComboDropDown;
            databaseCombo.KeyPress += DatabaseComboKeyPress;
            // 
            // DatabaseConnector
            // 
            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            BackColor = Color.Transparent;
            Controls.Add(tableLayoutPanel1);
            Margin = new Padding(2);
            Name = "DatabaseConnector";
            Size = new Size(480, 328);
            Enter += DatabaseConnectorEnter;
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ((ISupportInitialize)sqlServerLabel).EndInit();
            ((ISupportInitialize)userNameLabel).EndInit();
            ((ISupportInitialize)passwordLabel).EndInit();
            ((ISupportInitialize)databaseLabel).EndInit();
            ResumeLayout(false);
        }
    }
}
