/*
 * Shows a dialog that lets the user pick one credential from those carried by a
 * CredentialChoiceNeededEventArgs, and writes the outcome back into that same object for the
 * caller to read once the form closes. The constructor fills the list with one entry per available
 * credential and words the heading for either a whole server or one database. OK, a double-click
 * on the list, or a released Enter key all lead to OKButtonClick, while Cancel and Escape set the
 * args' Cancel flag.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using GarbeNix.Common.Sql.Grouping;
using GarbeNix.UI.CommandLinks;
using GarbeNix.UI.DisplayElements;
using GarbeNix.UI.Lists;
using GarbeNix.UI.Sql.Properties;
using GarbeNix.UI.Sql.TreeView.Events;
using images = GarbeNix.UI.Sql.Properties.Images;
using strings = GarbeNix.UI.Sql.Properties.Strings;

namespace GarbeNix.UI.Sql.TreeView {
	public class DatabasesTreeViewCredentialChooser : Form {
		/// <summary>
		/// Shared with the caller: ChosenCredential and Cancel set here are how the choice is
		/// returned.
		/// </summary>
		readonly CredentialChoiceNeededEventArgs _ccnea;
		/// <summary>
		/// Set only by this form's own key-down, so an Enter whose key-down happened elsewhere,
		/// such as before the dialog opened, does not trigger OK on release.
		/// </summary>
		bool _enterPressed;
		IContainer components;
		VistaLabel serverLabel;
		VistaLabel vistaLabel2;
		DoubleImageListBox credentialListBox;
		CommandLinkControl Cancel_Button;
		CommandLinkControl OKButton;
		VistaLabel vistaLabel1;

		public DatabasesTreeViewCredentialChooser( CredentialChoiceNeededEventArgs credentialChoiceEventArgs ) {
			if( credentialChoiceEventArgs == null ) {
				throw new ArgumentNullException( "credentialChoiceEventArgs" );
			}
			InitializeComponent();

			// assign event args class instance
			_ccnea = credentialChoiceEventArgs;
			// add items to list of credentials
			foreach( var item in
				_ccnea.AvailableCredentials.Select(
					ksc => new DoubleImageItem( ksc.ToString(), images.SecurityKey, null, ksc ) ) ) {
				credentialListBox.Items.Add( item );
			}

			// if the database name isn't filled in, this is a general server credential; otherwise,
			// it is a credential for a particular database, and the database name must be displayed
			if( string.IsNullOrEmpty( credentialChoiceEventArgs.DatabaseName ) ) {
				serverLabel.Text = string.Format( CultureInfo.CurrentCulture,
				                                 strings.DatabasesTreeViewCredentialChooser_MultipleCredentialsForServer,
				                                 _ccnea.ServerName );
			} else {
				// A database-specific credential hides the note saying the credential applies to
				// the whole server.
				vistaLabel1.Visible = false;
				serverLabel.Text = string.Format( CultureInfo.CurrentCulture,
				                                  strings.DatabasesTreeViewCredentialChooser_MultipleCredentialsForDatabase,
				                                  _ccnea.ServerName,
				                                  _ccnea.DatabaseName );
			}
		}

		void CancelButtonClick( object sender, EventArgs e ) {
			_ccnea.Cancel = true;
			Close();
		}

		void CredentialListBoxDoubleClick( object sender, EventArgs e ) {
			OKButtonClick( sender, e );
		}

		void DatabaseTreeViewCredentialChooserKeyUp( object sender, KeyEventArgs e ) {
			// if the user released the enter key, and they hit enter to activate something,
			// assume the button has focus and press it
			if( e.KeyCode == Keys.Return && _enterPressed ) {
				OKButtonClick( sender, e );
			}
		}

		/// <summary>
		/// KeyPreview is on, so these keys reach the form even while a child control has focus.
		/// </summary>
		void GenericKeyDown( object sender, KeyEventArgs e ) {
			switch( e.KeyCode ) {
				case Keys.Return	:
					_enterPressed = true;
					break;
				case Keys.Escape	:
					// Stops the Escape key from also being passed on to the focused control.
					e.SuppressKeyPress = true;
					CancelButtonClick( sender, EventArgs.Empty );
					break;
			}
		}

		void OKButtonClick( object sender, EventArgs e ) {
			var succeeded = false;
			if( credentialListBox.SelectedItem != null ) {
				var dii = credentialListBox.SelectedItem;
				// Only a tag of type KnownServerCredential counts as a choice; anything else falls
				// through to the error dialog.
				if( dii.Tag is KnownServerCredential ) {
					_ccnea.ChosenCredential = dii.Tag as KnownServerCredential;
					_ccnea.Cancel = false;
					succeeded = true;
				}
			}
			// On failure the form stays open so the user can pick again.
			if( !succeeded ) {
				UI.Dialog.ErrorDialog.Show(
					strings.DatabasesTreeViewCredentialChooser_Credential_Not_Chosen,
					strings.DatabasesTreeViewCredentialChooser_You_must_select_a_credential_to_use_for_the_registration_before_continuing_,
					Application.ProductName,
					this );
			} else {
				Close();
			}
		}

		protected override void Dispose( bool disposing ) {
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		void InitializeComponent() {
			var resources = new ComponentResourceManager( typeof( DatabasesTreeViewCredentialChooser ) );
			serverLabel = new VistaLabel();
			vistaLabel2 = new VistaLabel();
			credentialListBox = new DoubleImageListBox();
			Cancel_Button = new CommandLinkControl();
			OKButton = new CommandLinkControl();
			vistaLabel1 = new VistaLabel();
			( (ISupportInitialize)serverLabel ).BeginInit();
			( (ISupportInitialize)vistaLabel2 ).BeginInit();
			( (ISupportInitialize)vistaLabel1 ).BeginInit();
			SuspendLayout();
			// 
			// serverLabel
			// 
			serverLabel.AutoSizeHeight = true;
			serverLabel.BackColor = Color.Transparent;
			serverLabel.FileNameEllipsis = false;
			serverLabel.Font = new Font( "Tahoma", 9F );
			serverLabel.Location = new Point( 12, 12 );
			serverLabel.Name = "serverLabel";
			serverLabel.Size = new Size( 490, 28 );
			serverLabel.TabIndex = 0;
			serverLabel.TabStop = false;
			serverLabel.Text = string.Empty;
			serverLabel.UILabelType = UILabelType.Normal;
			serverLabel.Wrap = true;
			// 
			// vistaLabel2
			// 
			vistaLabel2.AutoSizeHeight = true;
			vistaLabel2.BackColor = Color.Transparent;
			vistaLabel2.FileNameEllipsis = false;
			vistaLabel2.Font = new Font( "Tahoma", 9F );
			vistaLabel2.Location = new Point( 12, 47 );
			vistaLabel2.Name = "vistaLabel2";
			vistaLabel2.Size = new Size( 466, 14 );
			vistaLabel2.TabIndex = 1;
			vistaLabel2.TabStop = false;
			vistaLabel2.Text = strings.DatabasesTreeViewCredentialChooser_Please_choose_the_credential_to_use_;
			vistaLabel2.UILabelType = UILabelType.Normal;
			// 
			// credentialListBox
			// 
			credentialListBox.AllowMultiSelect = true;
			credentialListBox.AutoScroll = true;
			credentialListBox.AutoScrollMinSize = new Size( 440, 0 );
			credentialListBox.BackColor = Color.White;
			credentialListBox.BorderStyle = BorderStyle.FixedSingle;
			credentialListBox.Location = new Point( 12, 70 );
			credentialListBox.Name = "credentialListBox";
			credentialListBox.SelectedIndex = -1;
			credentialListBox.SelectedItem = null;
			credentialListBox.Size = new Size( 490, 101 );
			credentialListBox.TabIndex = 2;
			credentialListBox.DoubleClick += CredentialListBoxDoubleClick;
			// 
			// Cancel_Button
			// 
			Cancel_Button.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			Cancel_Button.AutoWidthAdjust = false;
			Cancel_Button.BackColor = Color.Transparent;
			Cancel_Button.DisabledGlyph = null;
			Cancel_Button.FocusRectColor = null;
			Cancel_Button.FocusRectForced = false;
			Cancel_Button.FocusRectInhibited = false;
			Cancel_Button.ForceDesaturatedGlyph = false;
			Cancel_Button.Glyph = images.Cancel32;
			Cancel_Button.GlyphOffset = new Point( 0, 0 );
			Cancel_Button.HotGlyph = null;
			Cancel_Button.Location = new Point( 386, 200 );
			Cancel_Button.Name = "Cancel_Button";
			Cancel_Button.Size = new Size( 116, 52 );
			Cancel_Button.SubInstruction = null;
			Cancel_Button.TabIndex = 5;
			Cancel_Button.Text = strings.DatabasesTreeViewCredentialChooser_Cancel;
			Cancel_Button.Click += CancelButtonClick;
			// 
			// OKButton
			// 
			OKButton.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			OKButton.AutoWidthAdjust = false;
			OKButton.BackColor = Color.Transparent;
			OKButton.DisabledGlyph = null;
			OKButton.FocusRectColor = null;
			OKButton.FocusRectForced = false;
			OKButton.FocusRectInhibited = false;
			OKButton.ForceDesaturatedGlyph = false;
			OKButton.Glyph = images.OK32;
			OKButton.GlyphOffset = new Point( 0, 0 );
			OKButton.HotGlyph = null;
			OKButton.Location = new Point( 264, 200 );
			OKButton.Name = "OKButton";
			OKButton.Size = new Size( 116, 52 );
			OKButton.SubInstruction = null;
			OKButton.TabIndex = 4;
			OKButton.Text = strings.DatabasesTreeViewCredentialChooser_OK;
			OKButton.Click += OKButtonClick;
			// 
			// vistaLabel1
			// 
			vistaLabel1.AutoSizeHeight = true;
			vistaLabel1.BackColor = Color.Transparent;
			vistaLabel1.FileNameEllipsis = false;
			vistaLabel1.Font = new Font( "Tahoma", 9F );
			vistaLabel1.Location = new Point( 12, 177 );
			vistaLabel1.Name = "vistaLabel1";
			vistaLabel1.Size = new Size( 490, 14 );
			vistaLabel1.TabIndex = 3;
			vistaLabel1.TabStop = false;
			vistaLabel1.Text = strings.DatabasesTreeViewCredentialChooser_The_chosen_credential_will_be_used_for_all_access_to_this_server_during_this_session_;
			vistaLabel1.UILabelType = UILabelType.Normal;
			// 
			// DatabasesTreeViewCredentialChooser
			// 
			AutoScaleDimensions = new SizeF( 6F, 13F );
			AutoScaleMode = AutoScaleMode.Font;
			BackColor = Color.White;
			ClientSize = new Size( 514, 265 );
			Controls.Add( vistaLabel1 );
			Controls.Add( Cancel_Button );
			Controls.Add( OKButton );
			Controls.Add( credentialListBox );
			Controls.Add( vistaLabel2 );
			Controls.Add( serverLabel );
			DoubleBuffered = true;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Icon = (Icon)resources.GetObject( "$this.Icon" );
			KeyPreview = true;
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "DatabasesTreeViewCredentialChooser";
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = strings.DatabasesTreeViewCredentialChooser_Choose_Credential;
			KeyUp += DatabaseTreeViewCredentialChooserKeyUp;
			KeyDown += GenericKeyDown;
			( (ISupportInitialize)serverLabel ).EndInit();
			( (ISupportInitialize)vistaLabel2 ).EndInit();
			( (ISupportInitialize)vistaLabel1 ).EndInit();
			ResumeLayout( false );
			PerformLayout();
		}
	}
}
