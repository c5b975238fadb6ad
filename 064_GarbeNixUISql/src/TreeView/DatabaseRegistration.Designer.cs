namespace GarbeNix.UI.Sql.TreeView
{
	partial class DatabaseRegistration
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DatabaseRegistration));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.wizardControl1 = new GarbeNix.UI.Wizard.WizardControl();
            this.notebookPage1 = new GarbeNix.UI.PagedContainers.NotebookPage();
            this.databaseConnector1 = new GarbeNix.UI.Sql.Controls.DatabaseConnector();
            this.notebookPage2 = new GarbeNix.UI.PagedContainers.NotebookPage();
            this.selectAllButton = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this.DataBasesList = new GarbeNix.UI.Lists.DoubleBufferedListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.notebookPage1.SuspendLayout();
            this.notebookPage2.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "RegistrationNode.png");
            this.imageList1.Images.SetKeyName(1, "GroupNode.png");
            // 
            // wizardControl1
            // 
            this.wizardControl1.AutomaticButtonDisabling = true;
            this.wizardControl1.BackButtonProperties.Caption = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Back;
            this.wizardControl1.BackButtonProperties.Enabled = true;
            this.wizardControl1.BackButtonProperties.Visible = true;
            this.wizardControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.wizardControl1.CancelButtonProperties.Caption = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Cancel;
            this.wizardControl1.CancelButtonProperties.Enabled = true;
            this.wizardControl1.CancelButtonProperties.Visible = true;
            this.wizardControl1.ChunkyTabsWidth = 173;
            this.wizardControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wizardControl1.ExtraButtonText = "extra button";
            this.wizardControl1.ExtraButtonDown = false;
            this.wizardControl1.FinishButtonProperties.Caption = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Finish;
            this.wizardControl1.FinishButtonProperties.Enabled = true;
            this.wizardControl1.FinishButtonProperties.Visible = true;
            this.wizardControl1.Location = new System.Drawing.Point(0, 0);
            this.wizardControl1.MinimumMode = false;
            this.wizardControl1.MinimumModeEnabled = false;
            this.wizardControl1.MinTabHeight = 0;
            this.wizardControl1.Name = "wizardControl1";
            this.wizardControl1.NextButtonProperties.Caption = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Next;
            this.wizardControl1.NextButtonProperties.Enabled = true;
            this.wizardControl1.NextButtonProperties.Visible = true;
            this.wizardControl1.PageMargin = new System.Windows.Forms.Padding(16);
            this.wizardControl1.ShowChunkyTabs = true;
            this.wizardControl1.ShowExtraButton = false;
            this.wizardControl1.ShowNumbers = false;
            this.wizardControl1.ShowTabFadeOut = true;
            this.wizardControl1.ShowTrail = false;
            this.wizardControl1.Size = new System.Drawing.Size(759, 372);
            this.wizardControl1.TabFadeOutWidth = 12;
            this.wizardControl1.TabIndex = 0;
            this.wizardControl1.TabsAreClickable = true;
            this.wizardControl1.TabsFillControl = false;
            this.wizardControl1.TrailWidth = 8;
            this.wizardControl1.WizardPages.AddRange(new GarbeNix.UI.PagedContainers.NotebookPage[] {
            this.notebookPage1,
            this.notebookPage2});
            this.wizardControl1.CancelButtonClicked += new System.EventHandler<System.EventArgs>(this.WizardControl1CancelBtnClicked);
            this.wizardControl1.Finishing += new System.EventHandler<GarbeNix.UI.Events.ChangingEventArgs>(this.WizardControl1Finishing);
            this.wizardControl1.Finished += new System.EventHandler<System.EventArgs>(this.WizardControl1Finished);
            this.wizardControl1.ActivePageChanging += new System.EventHandler<GarbeNix.UI.Events.WizardActivePageChangingEventArgs>(this.WizardControl1ActivePageChanging);
            // 
            // notebookPage1
            // 
            this.notebookPage1.Controls.Add(this.databaseConnector1);
            this.notebookPage1.Description = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Specify_server_to_register_database_s__from;
            this.notebookPage1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.notebookPage1.Location = new System.Drawing.Point(0, 0);
            this.notebookPage1.Name = "notebookPage1";
            this.notebookPage1.Selectable = true;
            this.notebookPage1.Size = new System.Drawing.Size(554, 299);
            this.notebookPage1.TabIndex = 0;
            this.notebookPage1.Title = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Specify_Server;
            // 
            // databaseConnector1
            // 
            this.databaseConnector1.AllowServerOnly = false;
            this.databaseConnector1.BackColor = System.Drawing.Color.Transparent;
            this.databaseConnector1.DatabaseMode = false;
            this.databaseConnector1.Location = new System.Drawing.Point(3, 3);
            this.databaseConnector1.Name = "databaseConnector1";
            this.databaseConnector1.Size = new System.Drawing.Size(555, 293);
            this.databaseConnector1.TabIndex = 0;
            // 
            // notebookPage2
            // 
            this.notebookPage2.Controls.Add(this.selectAllButton);
            this.notebookPage2.Controls.Add(this.DataBasesList);
            this.notebookPage2.Description = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Specify_database_s__to_register;
            this.notebookPage2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.notebookPage2.Location = new System.Drawing.Point(0, 0);
            this.notebookPage2.Name = "notebookPage2";
            this.notebookPage2.Selectable = true;
            this.notebookPage2.Size = new System.Drawing.Size(554, 303);
            this.notebookPage2.TabIndex = 1;
            this.notebookPage2.Title = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Specify_Database_s_;
            // 
            // selectAllButton
            // 
            this.selectAllButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.selectAllButton.AutoWidthAdjust = false;
            this.selectAllButton.BackColor = System.Drawing.Color.Transparent;
            this.selectAllButton.FocusRectColor = null;
            this.selectAllButton.Location = new System.Drawing.Point(468, 260);
            this.selectAllButton.Name = "selectAllButton";
            this.selectAllButton.Size = new System.Drawing.Size(85, 29);
            this.selectAllButton.SubInstruction = null;
            this.selectAllButton.TabIndex = 1;
            this.selectAllButton.Text = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Select_All;
            this.selectAllButton.Click += new System.EventHandler(this.SelectAllButtonClick);
            // 
            // DataBasesList
            // 
            this.DataBasesList.CheckBoxes = true;
            this.DataBasesList.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.DataBasesList.FullRowSelect = true;
            this.DataBasesList.Location = new System.Drawing.Point(0, 0);
            this.DataBasesList.Name = "DataBasesList";
            this.DataBasesList.Size = new System.Drawing.Size(553, 254);
            this.DataBasesList.SmallImageList = this.imageList1;
            this.DataBasesList.TabIndex = 0;
            this.DataBasesList.UseCompatibleStateImageBehavior = false;
            this.DataBasesList.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Database;
            this.columnHeader1.Width = 523;
            // 
            // DatabaseRegistration
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(759, 372);
            this.Controls.Add(this.wizardControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DatabaseRegistration";
            this.Text = GarbeNix.UI.Sql.Properties.Strings.DatabaseRegistration_Add_Database_Registration;
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.DatabaseRegistrationKeyDown);
            this.notebookPage1.ResumeLayout(false);
            this.notebookPage2.ResumeLayout(false);
            this.notebookPage2.PerformLayout();
            this.ResumeLayout(false);

		}

		#endregion

		private GarbeNix.UI.Wizard.WizardControl wizardControl1;
		private GarbeNix.UI.PagedContainers.NotebookPage notebookPage1;
		private GarbeNix.UI.PagedContainers.NotebookPage notebookPage2;
		private GarbeNix.UI.Lists.DoubleBufferedListView DataBasesList;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ImageList imageList1;
        private GarbeNix.UI.CommandLinks.CommandLinkControl selectAllButton;
        private GarbeNix.UI.Sql.Controls.DatabaseConnector databaseConnector1;
	}
}
