/*
 * Dialog that collects search text and options for the grid viewer and passes them to a callback
 * supplied by the caller. Each find, started by the button or by Enter in the text box, records
 * the text in the recent list, copies the control states into the options object and then invokes
 * the callback with it. The drop-down is refilled from the recent list each time it opens, and
 * Escape closes the window.
 */
#region

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GarbeNix.Common.Helper;
using GarbeNix.UI.Sql.Properties;

#endregion

namespace GarbeNix.UI.Sql.Controls.GridViewer
{
    /// <summary>
    /// Find dialog for the grid viewer
    /// </summary>
    public class GridViewerFindWindow : Form
    {
        /// <summary>
        /// GridViewerFindWindow contructor
        /// </summary>
        /// <param name="findOptions"></param>
        /// <param name="callback"></param>
        public GridViewerFindWindow( GridViewerFindOptions findOptions, GridViewerFindDelegate callback )
        {
            if ( findOptions == null )
            {
                throw new ArgumentNullException( "findOptions" );
            }

            if ( callback == null )
            {
                throw new ArgumentNullException( "callback" );
            }

            InitializeComponent();
            // The caller's options object is kept by reference, so changes made by
            // UpdateFindOptions and the recent list are visible to the caller.
            _findOptions = findOptions;
            _callback = callback;
        }

        private void FindButtonClick( object sender, EventArgs e )
        {
            // The text is recorded and the options refreshed before the callback runs, so the
            // callback sees the current text, check box states and recent list.
            _findOptions.RecentFindList.AddToList( findTextBox.Text );
            UpdateFindOptions();
            _callback( _findOptions );
        }

        private void FindTextBoxDropDown( object sender, EventArgs e )
        {
            // The caret position is saved before the items are rebuilt and restored afterwards, so
            // opening the list does not move where the user is typing.
            int ss = findTextBox.SelectionStart;
            findTextBox.Items.Clear();
            _findOptions.RecentFindList.Each( x => findTextBox.Items.Add( x ) );
            findTextBox.SelectionStart = ss;
        }
        private void FindTextBoxKeyPress( object sender, KeyPressEventArgs e )
        {
            // Either newline character counts as pressing Find.
            if ( e.KeyChar == '\n' || e.KeyChar == '\r' )
            {
                FindButtonClick( sender, EventArgs.Empty );
            }
        }

        private void GridViewerFindWindowKeyDown( object sender, KeyEventArgs e )
        {
            // KeyPreview is set on the form, so Escape reaches this handler whichever control has
            // focus; suppressing the key stops the focused control from also handling it.
            if ( e.KeyCode == Keys.Escape )
            {
                e.SuppressKeyPress = true;
                Close();
            }
        }

        private void NormalCheckBoxClick( object sender, EventArgs e )
        {
            // The two search type boxes are kept exclusive here: clicking either one checks it and
            // clears the other, even if it was already checked.
            normalCheckBox.Checked = true;
            regexCheckBox.Checked = false;
        }

        private void RegexCheckBoxClick( object sender, EventArgs e )
        {
            normalCheckBox.Checked = false;
            regexCheckBox.Checked = true;
        }

        private void UpdateFindOptions()
        {
            _findOptions.MatchCase = matchCaseCheckBox.Checked;
            // Regex is chosen only when the regex box is checked; otherwise the match type is
            // Normal.
            _findOptions.MatchType = regexCheckBox.Checked
                                         ? GridViewerFindMatchType.Regex
                                         : GridViewerFindMatchType.Normal;
            _findOptions.MatchText = findTextBox.Text;
        }

        #region Private Read-Only Fields

        private readonly GridViewerFindDelegate _callback;
        private readonly GridViewerFindOptions _findOptions = new GridViewerFindOptions();

        #endregion

        #region Private Fields

        private IContainer components;
        private ComboBox findTextBox;
        private GroupBox groupBox2;
        private GarbeNix.UI.Input.CheckBox normalCheckBox;
        private GarbeNix.UI.Input.CheckBox regexCheckBox;
        private GroupBox groupBox1;
        private GarbeNix.UI.Input.CheckBox matchCaseCheckBox;
        private GarbeNix.UI.CommandLinks.CommandLinkControl findButton;
        private UI.DisplayElements.VistaLabel vistaLabel1;

        #endregion

        #region Protected Methods

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose( bool disposing )
        {
            if ( disposing && ( components != null ) )
            {
                components.Dispose();
            }

            base.Dispose( disposing );
        }

        #endregion

        #region Private Methods

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager( typeof( GridViewerFindWindow ) );
            this.findTextBox = new System.Windows.Forms.ComboBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.normalCheckBox = new GarbeNix.UI.Input.CheckBox();
            this.regexCheckBox = new GarbeNix.UI.Input.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.matchCaseCheckBox = new GarbeNix.UI.Input.CheckBox();
            this.findButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.vistaLabel1 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this.groupBox2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ( (System.ComponentModel.ISupportInitialize) ( this.vistaLabel1 ) ).BeginInit();
            this.SuspendLayout();
            // 
            // findTextBox
            // 
            this.findTextBox.FormattingEnabled = true;
            this.findTextBox.Location = new System.Drawing.Point( 67, 12 );
            this.findTextBox.Name = "findTextBox";
            this.findTextBox.Size = new System.Drawing.Size( 260, 21 );
            this.findTextBox.TabIndex = 23;
            this.findTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler( this.FindTextBoxKeyPress );
            this.findTextBox.DropDown += new System.EventHandler( this.FindTextBoxDropDown );
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add( this.normalCheckBox );
            this.groupBox2.Controls.Add( this.regexCheckBox );
            this.groupBox2.Location = new System.Drawing.Point( 169, 39 );
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size( 158, 79 );
            this.groupBox2.TabIndex = 29;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = Strings.GridViewerFindWindow_Search_Type;
            // 
            // normalCheckBox
            // 
            this.normalCheckBox.BackColor = System.Drawing.Color.Transparent;
            this.normalCheckBox.Checked = true;
            this.normalCheckBox.Location = new System.Drawing.Point( 6, 19 );
            this.normalCheckBox.Name = "normalCheckBox";
            this.normalCheckBox.RadioMode = true;
            this.normalCheckBox.Size = new System.Drawing.Size( 69, 24 );
            this.normalCheckBox.TabIndex = 5;
            this.normalCheckBox.Text = Strings.GridViewerFindWindow_Normal;
            this.normalCheckBox.Click += new System.EventHandler( this.NormalCheckBoxClick );
            // 
            // regexCheckBox
            // 
            this.regexCheckBox.BackColor = System.Drawing.Color.Transparent;
            this.regexCheckBox.Checked = false;
            this.regexCheckBox.Location = new System.Drawing.Point( 6, 49 );
            this.regexCheckBox.Name = "regexCheckBox";
            this.regexCheckBox.RadioMode = true;
            this.regexCheckBox.Size = new System.Drawing.Size( 133, 24 );
            this.regexCheckBox.TabIndex = 6;
            this.regexCheckBox.Text = Strings.GridViewerFindWindow_Regular_Expression;
            this.regexCheckBox.Click += new System.EventHandler( this.RegexCheckBoxClick );
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add( this.matchCaseCheckBox );
            this.groupBox1.Location = new System.Drawing.Point( 12, 39 );
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size( 151, 79 );
            this.groupBox1.TabIndex = 28;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = Strings.GridViewerFindWindow_Match_Options;
            // 
            // matchCaseCheckBox
            // 
            this.matchCaseCheckBox.BackColor = System.Drawing.Color.Transparent;
            this.matchCaseCheckBox.Checked = false;
            this.matchCaseCheckBox.Location = new System.Drawing.Point( 6, 19 );
            this.matchCaseCheckBox.Name = "matchCaseCheckBox";
            this.matchCaseCheckBox.RadioMode = false;
            this.matchCaseCheckBox.Size = new System.Drawing.Size( 94, 24 );
            this.matchCaseCheckBox.TabIndex = 2;
            this.matchCaseCheckBox.Text = Strings.GridViewerFindWindow_Match_Case;
            // 
            // findButton
            // 
            this.findButton.AutoWidthAdjust = false;
            this.findButton.BackColor = System.Drawing.Color.Transparent;
            this.findButton.FocusRectColor = new System.Nullable<System.Drawing.Color>( System.Drawing.Color.DarkGray );
            this.findButton.Location = new System.Drawing.Point( 333, 12 );
            this.findButton.Name = "FindButton";
            this.findButton.Size = new System.Drawing.Size( 116, 29 );
            this.findButton.SubInstruction = null;
            this.findButton.TabIndex = 25;
            this.findButton.Text = Strings.GridViewerFindWindow_Find;
            this.findButton.Click += new System.EventHandler( this.FindButtonClick );
            // 
            // vistaLabel1
            // 
            this.vistaLabel1.AutoSizeHeight = true;
            this.vistaLabel1.BackColor = System.Drawing.Color.Transparent;
            this.vistaLabel1.FileNameEllipsis = false;
            this.vistaLabel1.Font = new System.Drawing.Font( "Segoe UI", 9F );
            this.vistaLabel1.Location = new System.Drawing.Point( 33, 14 );
            this.vistaLabel1.Name = "vistaLabel1";
            this.vistaLabel1.Size = new System.Drawing.Size( 28, 14 );
            this.vistaLabel1.TabIndex = 30;
            this.vistaLabel1.TabStop = false;
            this.vistaLabel1.Text = Strings.GridViewerFindWindow_Find_;
            this.vistaLabel1.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Normal;
            // 
            // GridViewerFindWindow
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF( 6F, 13F );
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size( 461, 130 );
            this.Controls.Add( this.findTextBox );
            this.Controls.Add( this.groupBox2 );
            this.Controls.Add( this.groupBox1 );
            this.Controls.Add( this.findButton );
            this.Controls.Add( this.vistaLabel1 );
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ( (System.Drawing.Icon) ( resources.GetObject( "$this.Icon" ) ) );
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "GridViewerFindWindow";
            this.ShowInTaskbar = false;
            this.Text = Strings.GridViewerFindWindow_Find_In_Results;
            this.KeyDown += new System.Windows.Forms.KeyEventHandler( this.GridViewerFindWindowKeyDown );
            this.groupBox2.ResumeLayout( false );
            this.groupBox2.PerformLayout();
            this.groupBox1.ResumeLayout( false );
            this.groupBox1.PerformLayout();
            ( (System.ComponentModel.ISupportInitialize) ( this.vistaLabel1 ) ).EndInit();
            this.ResumeLayout( false );
            this.PerformLayout();

        }

        #endregion
    }
}
