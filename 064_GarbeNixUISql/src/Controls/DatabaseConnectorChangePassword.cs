/*
 * Shows a fixed-size modal form that lets the user set a new SQL Server password for the login in
 * a given connection string. The constructor reads the user ID from the connection string to word
 * the prompt. Enter in the first box moves to the confirmation box, and Enter there runs the same
 * code as the OK button. OK checks that the two entries match and then calls
 * SqlConnection.ChangePassword. The form closes with OK only when that call succeeds; Cancel or
 * Escape close it with Cancel.
 */
#region Using Statements

using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

using GarbeNix.UI.Dialog;

#endregion

namespace GarbeNix.UI.Sql.Controls
{
    /// <summary>
    ///     <see cref="Form" /> used to change the Database Connector password.
    /// </summary>
    public class DatabaseConnectorChangePassword : Form
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="DatabaseConnectorChangePassword" /> class.
        /// </summary>
        /// <param name="connectionString">String that represents the database connection for which a password should be changed.</param>
        public DatabaseConnectorChangePassword(string connectionString)
        {
            InitializeComponent();
            // Kept for the OK handler, which passes it to SqlConnection.ChangePassword.
            this._connectionString = connectionString;
            // The builder parses the string only to read UserID; a malformed connection string
            // throws here, before the form is shown.
            var csb = new System.Data.SqlClient.SqlConnectionStringBuilder(connectionString);
            // An empty UserID, as with integrated security, gets the generic prompt; otherwise the
            // user name is formatted into the message.
            this._usernameLabel.Text = string.IsNullOrEmpty(csb.UserID)
                                           ? Properties.Strings.DatabaseConnectorChangePassword_PasswordMustBeChangedCurrentUser
                                           : string.Format(CultureInfo.CurrentCulture, Properties.Strings.DatabaseConnectorChangePassword_PasswordMustBeChangedSpecificUser, csb.UserID);
            this._passwordTextBox.Focus();
        }

        /// <summary>
        ///     Gets the new password.
        /// </summary>
        /// <value>The new password.</value>
        public string NewPassword
        {
            // Returns the first box's text as typed; the match with the confirmation box is only
            // enforced inside OKButtonClick.
            get { return this._passwordTextBox.Text; }
        }

        /// <summary>
        ///     Clean-up Dispose call.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose, not from a finalizer.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void CancelButtonClick(object sender, EventArgs e)
        {
            // Setting DialogResult tells a ShowDialog caller the change was abandoned.
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        private void DatabaseConnectorChangePasswordKeyDown(object sender, KeyEventArgs e)
        {
            // KeyPreview is set in InitializeComponent, so the form sees Escape before the focused
            // text box does.
            if (e.KeyCode == Keys.Escape)
            {
                e.Handled = true;
                // Null arguments are fine because the cancel handler never reads them.
                this.CancelButtonClick(null, null);
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "General exception is thrown by called method on failure")]
        private void OKButtonClick(object sender, EventArgs e)
        {
            // An ordinal, case-sensitive comparison; on a mismatch the form stays open so the user
            // can retype.
            if (this._passwordTextBox.Text != this._passwordConfirmTextBox.Text)
            {
                ErrorDialog.Show(Properties.Strings.DatabaseConnectorChangePassword_PasswordsDoNotMatch, 
                    Properties.Strings.DatabaseConnectorChangePassword_EnteredPasswordsDoNotMatch, Application.ProductName, this);
                return;
            }
            try
            {
                // Connects with the stored string and asks the server to replace the login's
                // password with the typed text.
                System.Data.SqlClient.SqlConnection.ChangePassword(_connectionString, this._passwordTextBox.Text);
            }
            catch (Exception ex)
            {
                // Any failure is reported with the exception message, and the form stays open for
                // another try.
                ErrorDialog.Show(Properties.Strings.DatabaseConnectorChangePassword_PasswordChangeFailed, 
                    string.Format(CultureInfo.CurrentCulture, Properties.Strings.DatabaseConnectorChangePassword_PasswordCouldNotBeChanged, ex.Message),
                    Application.ProductName, this);
                return;
            }
            // Reached only after a successful change, so callers can treat OK as meaning the
            // password was changed.
            this.DialogResult = DialogResult.OK;
            Close();
        }

        private void PasswordConfirmTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            // Marking the key handled stops the text box from processing Enter itself before the
            // form is submitted.
            if (e.KeyChar == '\n' || e.KeyChar == '\r')
            {
                e.Handled = true;
                this.OKButtonClick(sender, e);
            }
        }

        private void PasswordTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '\n' || e.KeyChar == '\r')
            {
                e.Handled = true;
                // Enter in the first box only advances focus, so both entries are filled before
                // submitting.
                this._passwordConfirmTextBox.Focus();
            }
        }

        #region Windows Form Designer generated code

        /// <summary>
        ///     Required method for Designer support - do not modify
        ///     the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof (DatabaseConnectorChangePassword));
            this._okButton = new CommandLinks.CommandLinkControl();
            this._cancelButton = new CommandLinks.CommandLinkControl();
            this._usernameLabel = new Label();
            this.vistaLabel2 = new Label();
            this.vistaLabel3 = new Label();
            this._passwordTextBox = new TextBox();
            this._passwordConfirmTextBox = new TextBox();
            (this._usernameLabel as System.ComponentModel.ISupportInitialize)?.BeginInit();
            (this.vistaLabel2 as System.ComponentModel.ISupportInitialize)?.BeginInit();
            (this.vistaLabel3 as System.ComponentModel.ISupportInitialize)?.BeginInit();
            SuspendLayout();
            // 
            // _okButton
            // 
            this._okButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._okButton.AutoWidthAdjust = false;
            this._okButton.BackColor = Color.Transparent;
            this._okButton.DisabledGlyph = null;
            this._okButton.FocusRectColor = null;
            this._okButton.FocusRectForced = false;
            this._okButton.FocusRectInhibited = false;
            this._okButton.ForceDesaturatedGlyph = false;
            this._okButton.Glyph = Properties.Images.OK32;
            this._okButton.GlyphOffset = new Point(0, 0);
            this._okButton.HotGlyph = null;
            this._okButton.Location = new Point(464, 12);
            this._okButton.Name = "_okButton";
            this._okButton.Size = new Size(126, 52);
            this._okButton.SubInstruction = null;
            this._okButton.TabIndex = 2;
            this._okButton.Text = Properties.Strings.Global_OK;
            this._okButton.Click += OKButtonClick;
            // 
            // _cancelButton
            // 
            this._cancelButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this._cancelButton.AutoWidthAdjust = false;
            this._cancelButton.BackColor = Color.Transparent;
            this._cancelButton.DisabledGlyph = null;
            this._cancelButton.FocusRectColor = null;
            this._cancelButton.FocusRectForced = false;
            this._cancelButton.FocusRectInhibited = false;
            this._cancelButton.ForceDesaturatedGlyph = false;
            this._cancelButton.Glyph = Properties.Images.Cancel32;
            this._cancelButton.GlyphOffset = new Point(0, 0);
            this._cancelButton.HotGlyph = null;
            this._cancelButton.Location = new Point(464, 70);
            this._cancelButton.Name = "_cancelButton";
            this._cancelButton.Size = new Size(126, 52);
            this._cancelButton.SubInstruction = null;
            this._cancelButton.TabIndex = 3;
            this._cancelButton.Text = Properties.Strings.Global_Cancel;
            this._cancelButton.Click += CancelButtonClick;
            // 
            // _usernameLabel
            // 
            this._usernameLabel.BackColor = Color.Transparent;
            this._usernameLabel.Font = new Font("Segoe UI", 9F);
            this._usernameLabel.Location = new Point(13, 12);
            this._usernameLabel.Name = "_usernameLabel";
            this._usernameLabel.Size = new Size(445, 30);
            this._usernameLabel.TabIndex = 2;
            this._usernameLabel.TabStop = false;
            // 
            // vistaLabel2
            // 
            this.vistaLabel2.BackColor = Color.Transparent;
            this.vistaLabel2.Font = new Font("Segoe UI", 9F);
            this.vistaLabel2.Location = new Point(55, 66);
            this.vistaLabel2.Name = "vistaLabel2";
            this.vistaLabel2.Size = new Size(80, 15);
            this.vistaLabel2.TabIndex = 3;
            this.vistaLabel2.TabStop = false;
            this.vistaLabel2.Text = Properties.Strings.DatabaseConnectorChangePassword_NewPassword;
            // 
            // vistaLabel3
            // 
            this.vistaLabel3.BackColor = Color.Transparent;
            this.vistaLabel3.Font = new Font("Segoe UI", 9F);
            this.vistaLabel3.Location = new Point(13, 96);
            this.vistaLabel3.Name = "vistaLabel3";
            this.vistaLabel3.Size = new Size(122, 15);
            this.vistaLabel3.TabIndex = 4;
            this.vistaLabel3.TabStop = false;
            this.vistaLabel3.Text = Properties.Strings.DatabaseConnectorChangePassword_ReTypeNewPassword;
            // 
            // _passwordTextBox
            // 
            this._passwordTextBox.Location = new Point(142, 64);
            this._passwordTextBox.Name = "_passwordTextBox";
            this._passwordTextBox.PasswordChar = '*';
            this._passwordTextBox.Size = new Size(316, 20);
            this._passwordTextBox.TabIndex = 0;
            this._passwordTextBox.KeyPress += PasswordTextBoxKeyPress;
            // 
            // _passwordConfirmTextBox
            // 
            this._passwordConfirmTextBox.Location = new Point(142, 94);
            this._passwordConfirmTextBox.Name = "_passwordConfirmTextBox";
            this._passwordConfirmTextBox.PasswordChar = '*';
            this._passwordConfirmTextBox.Size = new Size(316, 20);
            this._passwordConfirmTextBox.TabIndex = 1;
            this._passwordConfirmTextBox.KeyPress += PasswordConfirmTextBoxKeyPress;
            // 
            // DatabaseConnectorChangePassword
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.White;
            ClientSize = new Size(602, 142);
            Controls.Add(this._passwordConfirmTextBox);
            Controls.Add(this._passwordTextBox);
            Controls.Add(this.vistaLabel3);
            Controls.Add(this.vistaLabel2);
            Controls.Add(this._usernameLabel);
            Controls.Add(this._cancelButton);
            Controls.Add(this._okButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Icon = ((Icon) (resources.GetObject("$this.Icon")));
            KeyPreview = true;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "DatabaseConnectorChangePassword";
            Text = Properties.Strings.DatabaseConnectorChangePassword_PasswordChangeRequired;
            KeyDown += DatabaseConnectorChangePasswordKeyDown;
            (this._usernameLabel as System.ComponentModel.ISupportInitialize)?.EndInit();
            (this.vistaLabel2 as System.ComponentModel.ISupportInitialize)?.EndInit();
            (this.vistaLabel3 as System.ComponentModel.ISupportInitialize)?.EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        #endregion

        /// <summary>
        /// Set once in the constructor and read only when OK is pressed.
        /// </summary>
        private readonly string _connectionString;
        private System.ComponentModel.IContainer components;
        private CommandLinks.CommandLinkControl _okButton;
        private CommandLinks.CommandLinkControl _cancelButton;
        private Label _usernameLabel;
        private Label vistaLabel2;
        private Label vistaLabel3;
        private TextBox _passwordTextBox;
        private TextBox _passwordConfirmTextBox;
    }
}
