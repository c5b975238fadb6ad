/*
 * A modal dialog for editing one database registration's connection string, driven by the event
 * args object passed to its constructor. The constructor loads that object's connection string
 * into a database connector control and lays out the buttons below it. OK, or the connector's
 * Completed event, checks the connector's validity. Each failed check shows an error and leaves
 * the dialog open. A valid result is written back to the same args object only if it differs, and
 * Cancel or Escape closes without writing anything.
 */
namespace GarbeNix.UI.Sql.TreeView
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Windows.Forms;
    using GarbeNix.Common.Sql.Helper;
    using GarbeNix.UI.Dialog;
    using GarbeNix.UI.Sql.Controls;
    using GarbeNix.UI.Sql.Properties;
    using GarbeNix.UI.Sql.TreeView.Events;

    public class DatabaseRegistrationEdit : Form
    {
        /// <summary>
        /// Supplies the starting connection string and receives the edited one and the changed
        /// flag.
        /// </summary>
        private readonly RegistrationEditNeededEventArgs _registrationEventArgs;

        private System.ComponentModel.IContainer components;
        private ImageList imageList1;
        private CommandLinks.CommandLinkControl Cancel_Button;
        private CommandLinks.CommandLinkControl OKButton;
        private Controls.DatabaseConnector databaseConnector1;

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ConnectionDetails", Justification = "Correct.")]
        public DatabaseRegistrationEdit(RegistrationEditNeededEventArgs registrationEditEventArgs)
        {
            // This check runs before InitializeComponent, so a null argument builds no controls.
            if (registrationEditEventArgs == null)
            {
                throw new ArgumentNullException("registrationEditEventArgs");
            }

            InitializeComponent();

            _registrationEventArgs = registrationEditEventArgs;

            if (_registrationEventArgs.ConnectionDetails == null)
            {
                throw new InvalidOperationException("Cannot edit registration when ConnectionDetails is NULL.");
            }

            // Routes the connector's own completion through the same validation and write-back as
            // the OK button.
            databaseConnector1.Completed += OKButtonClick;

            databaseConnector1.ConnectionString = _registrationEventArgs.ConnectionDetails;
            // Runs the resize layout once by hand, because the connector may not raise Resize
            // while the string is loaded.
            DatabaseConnector1Resize(null, null);
        }

        private void CancelButtonClick(object sender, EventArgs e)
        {
            Close();
        }

        private void DatabaseConnector1Resize(object sender, EventArgs e)
        {
            // Keeps the buttons 18 pixels below the connector; with the designer height of 302, OK
            // sits at 320.
            OKButton.Top = databaseConnector1.Height + 18;
            Cancel_Button.Top = OKButton.Top;

            // This is the non-client border and title height, added so the client area ends 12
            // pixels below the OK button.
            var borderHeight = Height - ClientRectangle.Height;
            Height = this.OKButton.Bottom + 12 + borderHeight;
        }

        private void DatabaseRegistrationKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                // KeyPreview sends Escape here first; suppressing it keeps it from reaching the
                // focused child control.
                e.SuppressKeyPress = true;
                CancelButtonClick(sender, e);
            }
        }

        private void OKButtonClick(object sender, EventArgs e)
        {
            // Any validity not listed here falls through and is accepted.
            switch (databaseConnector1.Validity)
            {
                case DatabaseConnectionValidity.ServerNotSelected:
                    ErrorDialog.Show(Strings.DatabaseRegistrationEdit_No_Server_Configured, Strings.DatabaseRegistrationEdit_You_must_specify_a_server_before_continuing_, Application.ProductName, this);
                    return;

                case DatabaseConnectionValidity.DatabaseNotSelected:
                    ErrorDialog.Show(Strings.DatabaseRegistrationEdit_No_Database_Configured, Strings.DatabaseRegistrationEdit_You_must_specify_a_database_before_continuing_, Application.ProductName, this);
                    return;

                case DatabaseConnectionValidity.UserNameNotEntered:
                    ErrorDialog.Show(Strings.DatabaseRegistrationEdit_No_Username_Configured, Strings.DatabaseRegistrationEdit_You_must_specify_a_username_before_continuing_, Application.ProductName, this);
                    return;

                case DatabaseConnectionValidity.DatabaseConnectivityTestFailed:
                    ErrorDialog.Show(
                        Strings.DatabaseRegistrationEdit_Could_Not_Connect_To_Database, 
                        string.Format(CultureInfo.CurrentCulture, Strings.DatabaseRegistrationEdit_CouldNotConnect, databaseConnector1.LastTestErrorMessage), 
                        Application.ProductName, 
                        this);
                    return;
            }

            string cs = databaseConnector1.ConnectionString;
            // Compares the strings with ConnectionStringHelper instead of plain string equality,
            // and sets the changed flag only when they differ.
            if (!ConnectionStringHelper.AreEqual(cs, _registrationEventArgs.ConnectionDetails))
            {
                _registrationEventArgs.ConnectionDetailsChanged = true;
                _registrationEventArgs.ConnectionDetails = cs;
            }

            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls. The form is a fixed dialog with KeyPreview on, so Escape reaches
        /// DatabaseRegistrationKeyDown.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DatabaseRegistrationEdit));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.Cancel_Button = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.OKButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.databaseConnector1 = new GarbeNix.UI.Sql.Controls.DatabaseConnector();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "RegistrationNode.png");
            this.imageList1.Images.SetKeyName(1, "GroupNode.png");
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
            this.Cancel_Button.Location = new System.Drawing.Point(449, 320);
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new System.Drawing.Size(116, 52);
            this.Cancel_Button.SubInstruction = null;
            this.Cancel_Button.TabIndex = 8;
            this.Cancel_Button.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistrationEdit_Cancel;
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
            this.OKButton.Location = new System.Drawing.Point(327, 320);
            this.OKButton.Name = "OKButton";
            this.OKButton.Size = new System.Drawing.Size(116, 52);
            this.OKButton.SubInstruction = null;
            this.OKButton.TabIndex = 7;
            this.OKButton.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistrationEdit_OK;
            this.OKButton.Click += new System.EventHandler(this.OKButtonClick);
            // 
            // databaseConnector1
            // 
            this.databaseConnector1.BackColor = System.Drawing.Color.Transparent;
            this.databaseConnector1.DatabaseMode = true;
            this.databaseConnector1.Location = new System.Drawing.Point(12, 12);
            this.databaseConnector1.Name = "databaseConnector1";
            this.databaseConnector1.Size = new System.Drawing.Size(555, 302);
            this.databaseConnector1.TabIndex = 9;
            this.databaseConnector1.Resize += new System.EventHandler(this.DatabaseConnector1Resize);
            // 
            // DatabaseRegistrationEdit
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(579, 385);
            this.Controls.Add(this.databaseConnector1);
            this.Controls.Add(this.Cancel_Button);
            this.Controls.Add(this.OKButton);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DatabaseRegistrationEdit";
            this.Text = global::GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistrationEdit_Edit_Database_Registration;
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DatabaseRegistrationKeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
