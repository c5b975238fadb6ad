namespace GarbeNix.UI.Sql.TreeView
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using System.Windows.Forms;

    using GarbeNix.Common.Sql.Helper;

    public partial class DatabasesTreeViewCredentialEditor : Form
    {
        #region Fields (11)

        private readonly Events.CredentialEditNeededEventArgs _credentialEventArgs;

        private System.ComponentModel.IContainer components;

        private UI.CommandLinks.CommandLinkControl Cancel_Button;

        private UI.CommandLinks.CommandLinkControl OKButton;

        private UI.DisplayElements.VistaLabel TargetPasswordLabel;

        private CommandLinks.CommandLinkControl TargetSQLServerSecurityButton;

        private TableLayoutPanel tableLayoutPanel1;

        private TextBox TargetUsernameTextBox;

        private TextBox TargetPasswordTextBox;

        private DisplayElements.VistaLabel TargetUserNameLabel;

        private CommandLinks.CommandLinkControl TargetIntegratedSecurityButton;

        #endregion Fields

        #region Constructors (1)

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ConnectionDetails", Justification = "Correct.")]
        public DatabasesTreeViewCredentialEditor(Events.CredentialEditNeededEventArgs credentialEventArgs)
        {
            if (credentialEventArgs == null)
            {
                throw new ArgumentNullException("credentialEventArgs");
            }

            InitializeComponent();

            this._credentialEventArgs = credentialEventArgs;

            if (this._credentialEventArgs.ConnectionDetails != null)
            {
                System.Data.SqlClient.SqlConnectionStringBuilder builder = new System.Data.SqlClient.SqlConnectionStringBuilder(this._credentialEventArgs.ConnectionDetails);

                if (builder.IntegratedSecurity)
                {
                    this.TargetIntegratedSecurityButtonClick(null, null);
                }
                else
                {
                    this.TargetUsernameTextBox.Text = builder.UserID;
                    this.TargetPasswordTextBox.Text = builder.Password;

                    this.TargetSqlServerSecurityButtonClick(null, null);
                }

                this.databaseLabel.Text = string.Format(System.Globalization.CultureInfo.CurrentCulture, Properties.Strings.DatabasesTreeViewCredentialEditor_, builder.RepresentativeName());
            }
            else
            {
                throw new InvalidOperationException("Cannot edit credential for NULL ConnectionDetails object.");
            }
        }

        #endregion Constructors

        #region Methods (11)

        // Private Methods (10) 

        private void CancelButtonClick(object sender, EventArgs e)
        {
            this.Close();
        }

        private void DatabasesTreeViewCredentialEditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                e.SuppressKeyPress = true;
                this.CancelButtonClick(sender, EventArgs.Empty);
            }
        }

        private void GenericKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                e.SuppressKeyPress = true;
                this.CancelButtonClick(sender, e);
            }
        }

        private void OKButtonClick(object sender, EventArgs e)
        {
            System.Data.SqlClient.SqlConnectionStringBuilder builder = new System.Data.SqlClient.SqlConnectionStringBuilder(this._credentialEventArgs.ConnectionDetails);

            // Check to see if the person changed anything.
            if (builder.IntegratedSecurity != this._targetUsingIntegratedSecurity)
            {
                // Security method changed, definitely send down a new credential.
                this._credentialEventArgs.CredentialChanged = true;
            }
            else if (this._targetUsingIntegratedSecurity == false)
            {
                // Check to make sure the username or passwords didn't change
                if (builder.UserID != this.TargetUsernameTextBox.Text || builder.Password != this.TargetPasswordTextBox.Text)
                {
                    this._credentialEventArgs.CredentialChanged = true;
                }
            }

            // Build the connection string including credentials
            builder.IntegratedSecurity = this._targetUsingIntegratedSecurity;
            if (this._targetUsingIntegratedSecurity == true)
            {
                builder.UserID = string.Empty;
                builder.Password = string.Empty;
            }
            else
            {
                builder.UserID = this.TargetUsernameTextBox.Text;
                builder.Password = this.TargetPasswordTextBox.Text;
            }

            this._credentialEventArgs.ConnectionDetails = builder.ConnectionString;

            this.Close();
        }

        private void ShowTargetSqlServerAuthBoxes(bool show)
        {
            this.TargetUserNameLabel.Visible = show;
            this.TargetPasswordLabel.Visible = show;

            this.TargetUsernameTextBox.Visible = show;
            this.TargetPasswordTextBox.Visible = show;
        }

        private void TargetIntegratedSecurityButtonClick(object sender, EventArgs e)
        {
            this.TargetIntegratedSecurityButton.SelectHighlight();
            this.TargetSQLServerSecurityButton.DeselectHighlight();

            this._targetUsingIntegratedSecurity = true;

            this.ShowTargetSqlServerAuthBoxes(false);
        }

        private void TargetPasswordTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r' || e.KeyChar == '\n')
            {
                e.Handled = true;
                e.KeyChar = '\0';
                this.OKButtonClick(sender, EventArgs.Empty);
            }
        }

        private void TargetSqlServerSecurityButtonClick(object sender, EventArgs e)
        {
            this.TargetSQLServerSecurityButton.SelectHighlight();
            this.TargetIntegratedSecurityButton.DeselectHighlight();

            this._targetUsingIntegratedSecurity = false;

            this.ShowTargetSqlServerAuthBoxes(true);
            this.TargetUsernameTextBox.Focus();

            this.TargetUsernameTextBox.SelectionStart = this.TargetUsernameTextBox.Text.Length;
        }

        private void TargetUsernameTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\r' || e.KeyChar == '\n')
            {
                e.Handled = true;
                e.KeyChar = '\0';
                this.TargetPasswordTextBox.Focus();
                this.TargetPasswordTextBox.SelectionStart = this.TargetPasswordTextBox.Text.Length;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DatabasesTreeViewCredentialEditor));
            Cancel_Button = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            OKButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            tableLayoutPanel1 = new TableLayoutPanel();
            TargetPasswordLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            TargetSQLServerSecurityButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            TargetUsernameTextBox = new TextBox();
            TargetPasswordTextBox = new TextBox();
            TargetUserNameLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            TargetIntegratedSecurityButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.databaseLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(TargetPasswordLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(TargetUserNameLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.databaseLabel)).BeginInit();
            this.SuspendLayout();
            // 
            // Cancel_Button
            // 
            this.Cancel_Button.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Cancel_Button.AutoWidthAdjust = false;
            this.Cancel_Button.BackColor = System.Drawing.Color.Transparent;
            this.Cancel_Button.DisabledGlyph = null;
            this.Cancel_Button.FocusRectColor = null;
            this.Cancel_Button.FocusRectForced = false;
            this.Cancel_Button.FocusRectInhibited = false;
            this.Cancel_Button.ForceDesaturatedGlyph = false;
            this.Cancel_Button.Glyph = global::GarbeNix.UI.Sql.Properties.Images.Cancel32;
            this.Cancel_Button.GlyphOffset = new System.Drawing.Point(0, 0);
            this.Cancel_Button.HotGlyph = null;
            this.Cancel_Button.Location = new System.Drawing.Point(375, 239);
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new System.Drawing.Size(109, 52);
            this.Cancel_Button.SubInstruction = null;
            this.Cancel_Button.TabIndex = 3;
            this.Cancel_Button.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_Cancel;
            this.Cancel_Button.Click += new System.EventHandler(this.CancelButtonClick);
            // 
            // OKButton
            // 
            this.OKButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.OKButton.AutoWidthAdjust = false;
            this.OKButton.BackColor = System.Drawing.Color.Transparent;
            this.OKButton.DisabledGlyph = null;
            this.OKButton.FocusRectColor = null;
            this.OKButton.FocusRectForced = false;
            this.OKButton.FocusRectInhibited = false;
            this.OKButton.ForceDesaturatedGlyph = false;
            this.OKButton.Glyph = global::GarbeNix.UI.Sql.Properties.Images.OK32;
            this.OKButton.GlyphOffset = new System.Drawing.Point(0, 0);
            this.OKButton.HotGlyph = null;
            this.OKButton.Location = new System.Drawing.Point(247, 239);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(122, 52);
            this.OKButton.SubInstruction = null;
            this.OKButton.TabIndex = 2;
            this.OKButton.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_OK;
            this.OKButton.Click += new System.EventHandler(this.OKButtonClick);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 319F));
            this.tableLayoutPanel1.Controls.Add(TargetPasswordLabel, 0, 3);
            this.tableLayoutPanel1.Controls.Add(TargetSQLServerSecurityButton, 0, 1);
            this.tableLayoutPanel1.Controls.Add(TargetUsernameTextBox, 1, 2);
            this.tableLayoutPanel1.Controls.Add(TargetPasswordTextBox, 1, 3);
            this.tableLayoutPanel1.Controls.Add(TargetUserNameLabel, 0, 2);
            this.tableLayoutPanel1.Controls.Add(TargetIntegratedSecurityButton, 0, 0);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(12, 50);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(472, 183);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // TargetPasswordLabel
            // 
            TargetPasswordLabel.Anchor = System.Windows.Forms.AnchorStyles.Right;
            TargetPasswordLabel.AutoSizeHeight = true;
            TargetPasswordLabel.BackColor = System.Drawing.Color.Transparent;
            TargetPasswordLabel.FileNameEllipsis = false;
            TargetPasswordLabel.Font = new System.Drawing.Font("Tahoma", 9F);
            TargetPasswordLabel.Location = new System.Drawing.Point(93, 162);
            TargetPasswordLabel.Name = "TargetPasswordLabel";
            TargetPasswordLabel.Size = new System.Drawing.Size(57, 14);
            TargetPasswordLabel.TabIndex = 4;
            TargetPasswordLabel.TabStop = false;
            TargetPasswordLabel.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_Password_;
            TargetPasswordLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Normal;
            TargetPasswordLabel.Visible = false;
            // 
            // TargetSQLServerSecurityButton
            // 
            TargetSQLServerSecurityButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            TargetSQLServerSecurityButton.AutoWidthAdjust = false;
            TargetSQLServerSecurityButton.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanel1.SetColumnSpan(TargetSQLServerSecurityButton, 2);
            TargetSQLServerSecurityButton.DisabledGlyph = null;
            TargetSQLServerSecurityButton.FocusRectColor = System.Drawing.Color.Blue;
            TargetSQLServerSecurityButton.FocusRectForced = false;
            TargetSQLServerSecurityButton.FocusRectInhibited = true;
            TargetSQLServerSecurityButton.ForceDesaturatedGlyph = false;
            TargetSQLServerSecurityButton.Glyph = global::GarbeNix.UI.Sql.Properties.Images.SQLServerSecurity;
            TargetSQLServerSecurityButton.GlyphOffset = new System.Drawing.Point(0, 0);
            TargetSQLServerSecurityButton.HotGlyph = null;
            TargetSQLServerSecurityButton.Location = new System.Drawing.Point(3, 67);
            TargetSQLServerSecurityButton.Name = "TargetSQLServerSecurityButton";
            TargetSQLServerSecurityButton.Size = new System.Drawing.Size(466, 61);
            TargetSQLServerSecurityButton.SubInstruction = "Use a SQL Server logon username and password";
            TargetSQLServerSecurityButton.TabIndex = 1;
            TargetSQLServerSecurityButton.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_SQL_Server_Security;
            TargetSQLServerSecurityButton.Click += new System.EventHandler(this.TargetSqlServerSecurityButtonClick);
            // 
            // TargetUsernameTextBox
            // 
            TargetUsernameTextBox.Location = new System.Drawing.Point(156, 131);
            TargetUsernameTextBox.Name = "TargetUsernameTextBox";
            TargetUsernameTextBox.Size = new System.Drawing.Size(313, 20);
            TargetUsernameTextBox.TabIndex = 3;
            TargetUsernameTextBox.Visible = false;
            TargetUsernameTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TargetUsernameTextBoxKeyPress);
            // 
            // TargetPasswordTextBox
            // 
            TargetPasswordTextBox.Location = new System.Drawing.Point(156, 158);
            TargetPasswordTextBox.Name = "TargetPasswordTextBox";
            TargetPasswordTextBox.PasswordChar = '*';
            TargetPasswordTextBox.Size = new System.Drawing.Size(313, 20);
            TargetPasswordTextBox.TabIndex = 5;
            TargetPasswordTextBox.Visible = false;
            TargetPasswordTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.TargetPasswordTextBoxKeyPress);
            // 
            // TargetUserNameLabel
            // 
            TargetUserNameLabel.Anchor = System.Windows.Forms.AnchorStyles.Right;
            TargetUserNameLabel.AutoSizeHeight = true;
            TargetUserNameLabel.BackColor = System.Drawing.Color.Transparent;
            TargetUserNameLabel.FileNameEllipsis = false;
            TargetUserNameLabel.Font = new System.Drawing.Font("Tahoma", 9F);
            TargetUserNameLabel.Location = new System.Drawing.Point(85, 134);
            TargetUserNameLabel.Name = "TargetUserNameLabel";
            TargetUserNameLabel.Size = new System.Drawing.Size(65, 14);
            TargetUserNameLabel.TabIndex = 2;
            TargetUserNameLabel.TabStop = false;
            TargetUserNameLabel.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_User_name_;
            TargetUserNameLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Normal;
            TargetUserNameLabel.Visible = false;
            // 
            // TargetIntegratedSecurityButton
            // 
            TargetIntegratedSecurityButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            TargetIntegratedSecurityButton.AutoWidthAdjust = false;
            TargetIntegratedSecurityButton.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanel1.SetColumnSpan(TargetIntegratedSecurityButton, 2);
            TargetIntegratedSecurityButton.DisabledGlyph = null;
            TargetIntegratedSecurityButton.FocusRectColor = System.Drawing.Color.Blue;
            TargetIntegratedSecurityButton.FocusRectForced = false;
            TargetIntegratedSecurityButton.FocusRectInhibited = true;
            TargetIntegratedSecurityButton.ForceDesaturatedGlyph = false;
            TargetIntegratedSecurityButton.Glyph = global::GarbeNix.UI.Sql.Properties.Images.IntegratedSecurity;
            TargetIntegratedSecurityButton.GlyphOffset = new System.Drawing.Point(0, 0);
            TargetIntegratedSecurityButton.HotGlyph = null;
            TargetIntegratedSecurityButton.Location = new System.Drawing.Point(3, 3);
            TargetIntegratedSecurityButton.Name = "TargetIntegratedSecurityButton";
            TargetIntegratedSecurityButton.Size = new System.Drawing.Size(466, 61);
            TargetIntegratedSecurityButton.SubInstruction = "Use Windows integrated security to authenticate with the server";
            TargetIntegratedSecurityButton.TabIndex = 0;
            TargetIntegratedSecurityButton.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_Integrated_Security;
            TargetIntegratedSecurityButton.Click += new System.EventHandler(this.TargetIntegratedSecurityButtonClick);
            // 
            // databaseLabel
            // 
            this.databaseLabel.AutoSizeHeight = true;
            this.databaseLabel.BackColor = System.Drawing.Color.Transparent;
            this.databaseLabel.FileNameEllipsis = false;
            this.databaseLabel.Font = new System.Drawing.Font("Tahoma", 9F);
            this.databaseLabel.Location = new System.Drawing.Point(12, 12);
            this.databaseLabel.Name = "databaseLabel";
            this.databaseLabel.Size = new System.Drawing.Size(472, 28);
            this.databaseLabel.TabIndex = 0;
            this.databaseLabel.TabStop = false;
            this.databaseLabel.Text = string.Empty;
            this.databaseLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Normal;
            this.databaseLabel.Wrap = true;
            // 
            // DatabasesTreeViewCredentialEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(498, 305);
            this.Controls.Add(this.databaseLabel);
            this.Controls.Add(this.Cancel_Button);
            this.Controls.Add(this.OKButton);
            this.Controls.Add(this.tableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DatabasesTreeViewCredentialEditor";
            this.ShowInTaskbar = false;
            this.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabasesTreeViewCredentialEditor_Edit_Credential;
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DatabasesTreeViewCredentialEditorKeyDown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.GenericKeyDown);
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(TargetPasswordLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(TargetUserNameLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.databaseLabel)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        #endregion Methods

        #pragma warning disable 1591  // Disable missing summary message.
        private GarbeNix.UI.DisplayElements.VistaLabel databaseLabel;
        #pragma warning restore
    }
}
