namespace GarbeNix.UI.SoftSecure
{
  public partial class UpgradeAdvisorForm
  {
    private System.ComponentModel.IContainer components;
    private System.Windows.Forms.TreeView _updateElementsTree;
    private GarbeNix.UI.PagedContainers.NotebookControl _formStateNotebook;
    private GarbeNix.UI.PagedContainers.NotebookPage _checkingPage;
    private GarbeNix.UI.PagedContainers.NotebookPage _noNewVersionPage;
    private GarbeNix.UI.PagedContainers.NotebookPage _newVersionPage;
    private GarbeNix.UI.DisplayElements.VistaLabel _noupdatesLabel;
    private GarbeNix.UI.DisplayElements.WaitPointer _checkingWaitPointer;
    private System.Windows.Forms.ImageList _treeImageList;
    private GarbeNix.UI.Branding.MirrorHeader mirrorHeader;
    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
    private System.Windows.Forms.Button downloadButton;
    private System.Windows.Forms.Button okButton;
    private System.Windows.Forms.Button cancelButton;
    private AppUpdatesListBox appUpdatesList;
    private System.Windows.Forms.Label _updateNotAvailableLabel;
    private System.Windows.Forms.TextBox _fullDescriptionTextBox;

    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.Windows.Forms.Panel panel1;
      System.Windows.Forms.TableLayoutPanel _tableLayoutPanelChecking;
      System.Windows.Forms.Label _checkingLabel;
      System.Windows.Forms.TableLayoutPanel _noUpdateLayoutPanel;
      System.Windows.Forms.Label _softwareUpToDateLabel;
      System.Windows.Forms.TableLayoutPanel _tableLayoutPanel;
      System.Windows.Forms.Label _mainLabel;
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UpgradeAdvisorForm));
      this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
      this.downloadButton = new System.Windows.Forms.Button();
      this.okButton = new System.Windows.Forms.Button();
      this.cancelButton = new System.Windows.Forms.Button();
      this._checkingWaitPointer = new GarbeNix.UI.DisplayElements.WaitPointer();
      this._noupdatesLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
      this._updateElementsTree = new System.Windows.Forms.TreeView();
      this._treeImageList = new System.Windows.Forms.ImageList(this.components);
      this.appUpdatesList = new AppUpdatesListBox();
      this._updateNotAvailableLabel = new System.Windows.Forms.Label();
      this._formStateNotebook = new GarbeNix.UI.PagedContainers.NotebookControl();
      this._checkingPage = new GarbeNix.UI.PagedContainers.NotebookPage();
      this._noNewVersionPage = new GarbeNix.UI.PagedContainers.NotebookPage();
      this._newVersionPage = new GarbeNix.UI.PagedContainers.NotebookPage();
      this.mirrorHeader = new GarbeNix.UI.Branding.MirrorHeader();
      this._fullDescriptionTextBox = new System.Windows.Forms.TextBox();
      panel1 = new System.Windows.Forms.Panel();
      _tableLayoutPanelChecking = new System.Windows.Forms.TableLayoutPanel();
      _checkingLabel = new System.Windows.Forms.Label();
      _noUpdateLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
      _softwareUpToDateLabel = new System.Windows.Forms.Label();
      _tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
      _mainLabel = new System.Windows.Forms.Label();
      panel1.SuspendLayout();
      this.tableLayoutPanel2.SuspendLayout();
      _tableLayoutPanelChecking.SuspendLayout();
      _noUpdateLayoutPanel.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this._noupdatesLabel)).BeginInit();
      _tableLayoutPanel.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this._formStateNotebook)).BeginInit();
      this._formStateNotebook.SuspendLayout();
      this._checkingPage.SuspendLayout();
      this._noNewVersionPage.SuspendLayout();
      this._newVersionPage.SuspendLayout();
      this.SuspendLayout();
      // 
      // panel1
      // 
      panel1.BackColor = System.Drawing.Color.FromArgb(224, 224, 224);
      panel1.Controls.Add(this.tableLayoutPanel2);
      panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
      panel1.Location = new System.Drawing.Point(0, 503);
      panel1.Margin = new System.Windows.Forms.Padding(0);
      panel1.Name = "panel1";
      panel1.Size = new System.Drawing.Size(756, 48);
      panel1.TabIndex = 13;
      // 
      // tableLayoutPanel2
      // 
      this.tableLayoutPanel2.ColumnCount = 3;
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
      this.tableLayoutPanel2.Controls.Add(this.downloadButton, 0, 0);
      this.tableLayoutPanel2.Controls.Add(this.okButton, 1, 0);
      this.tableLayoutPanel2.Controls.Add(this.cancelButton, 2, 0);
      this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel2.Margin = new System.Windows.Forms.Padding(0);
      this.tableLayoutPanel2.Name = "tableLayoutPanel2";
      this.tableLayoutPanel2.RowCount = 1;
      this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel2.Size = new System.Drawing.Size(756, 48);
      this.tableLayoutPanel2.TabIndex = 3;
      // 
      // downloadButton
      // 
      this.downloadButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.downloadButton.AutoSize = true;
      this.downloadButton.Enabled = false;
      this.downloadButton.Location = new System.Drawing.Point(477, 12);
      this.downloadButton.Margin = new System.Windows.Forms.Padding(12, 12, 0, 12);
      this.downloadButton.MinimumSize = new System.Drawing.Size(67, 24);
      this.downloadButton.Name = "downloadButton";
      this.downloadButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.downloadButton.Size = new System.Drawing.Size(97, 24);
      this.downloadButton.TabIndex = 2;
      this.downloadButton.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_Download;
      this.downloadButton.Click += new System.EventHandler(this.DownloadButtonClick);
      // 
      // okButton
      // 
      this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.okButton.AutoSize = true;
      this.okButton.Location = new System.Drawing.Point(586, 12);
      this.okButton.Margin = new System.Windows.Forms.Padding(12, 12, 0, 12);
      this.okButton.MinimumSize = new System.Drawing.Size(50, 24);
      this.okButton.Name = "okButton";
      this.okButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.okButton.Size = new System.Drawing.Size(64, 24);
      this.okButton.TabIndex = 2;
      this.okButton.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_OK;
      this.okButton.Click += new System.EventHandler(this.OkButtonClick);
      // 
      // cancelButton
      // 
      this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
      this.cancelButton.AutoSize = true;
      this.cancelButton.Location = new System.Drawing.Point(662, 12);
      this.cancelButton.Margin = new System.Windows.Forms.Padding(12);
      this.cancelButton.MinimumSize = new System.Drawing.Size(50, 24);
      this.cancelButton.Name = "cancelButton";
      this.cancelButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
      this.cancelButton.Size = new System.Drawing.Size(82, 24);
      this.cancelButton.TabIndex = 2;
      this.cancelButton.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_Cancel;
      this.cancelButton.Click += new System.EventHandler(this.CancelButtonClick);
      // 
      // _tableLayoutPanelChecking
      // 
      _tableLayoutPanelChecking.ColumnCount = 1;
      _tableLayoutPanelChecking.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      _tableLayoutPanelChecking.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      _tableLayoutPanelChecking.Controls.Add(_checkingLabel, 0, 0);
      _tableLayoutPanelChecking.Controls.Add(this._checkingWaitPointer, 0, 1);
      _tableLayoutPanelChecking.Dock = System.Windows.Forms.DockStyle.Fill;
      _tableLayoutPanelChecking.Location = new System.Drawing.Point(0, 0);
      _tableLayoutPanelChecking.Name = "_tableLayoutPanelChecking";
      _tableLayoutPanelChecking.Padding = new System.Windows.Forms.Padding(12);
      _tableLayoutPanelChecking.RowCount = 2;
      _tableLayoutPanelChecking.RowStyles.Add(new System.Windows.Forms.RowStyle());
      _tableLayoutPanelChecking.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      _tableLayoutPanelChecking.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      _tableLayoutPanelChecking.Size = new System.Drawing.Size(851, 372);
      _tableLayoutPanelChecking.TabIndex = 1;
      // 
      // _checkingLabel
      // 
      _checkingLabel.AutoSize = true;
      _checkingLabel.Font = new System.Drawing.Font("Segoe UI", 12F);
      _checkingLabel.ForeColor = System.Drawing.SystemColors.ControlText;
      _checkingLabel.Location = new System.Drawing.Point(15, 12);
      _checkingLabel.Name = "_checkingLabel";
      _checkingLabel.Size = new System.Drawing.Size(166, 21);
      _checkingLabel.TabIndex = 1;
      _checkingLabel.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_Checking_for_updates___;
      // 
      // _checkingWaitPointer
      // 
      this._checkingWaitPointer.Active = true;
      this._checkingWaitPointer.Anchor = System.Windows.Forms.AnchorStyles.None;
      this._checkingWaitPointer.BackColor = System.Drawing.Color.Transparent;
      this._checkingWaitPointer.Location = new System.Drawing.Point(338, 109);
      this._checkingWaitPointer.Name = "_checkingWaitPointer";
      this._checkingWaitPointer.ProgressColor = System.Drawing.Color.FromArgb(0, 130, 164);
      this._checkingWaitPointer.ProgressPercent = 0;
      this._checkingWaitPointer.ProgressSegmentShown = false;
      this._checkingWaitPointer.ProgressShown = false;
      this._checkingWaitPointer.SegmentBottomWidth = 8;
      this._checkingWaitPointer.SegmentWidth = 14;
      this._checkingWaitPointer.Size = new System.Drawing.Size(175, 175);
      this._checkingWaitPointer.TabIndex = 2;
      // 
      // _noUpdateLayoutPanel
      // 
      _noUpdateLayoutPanel.ColumnCount = 1;
      _noUpdateLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
      _noUpdateLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      _noUpdateLayoutPanel.Controls.Add(_softwareUpToDateLabel, 0, 0);
      _noUpdateLayoutPanel.Controls.Add(this._noupdatesLabel, 0, 1);
      _noUpdateLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
      _noUpdateLayoutPanel.Location = new System.Drawing.Point(0, 0);
      _noUpdateLayoutPanel.Name = "_noUpdateLayoutPanel";
      _noUpdateLayoutPanel.Padding = new System.Windows.Forms.Padding(12);
      _noUpdateLayoutPanel.RowCount = 3;
      _noUpdateLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      _noUpdateLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      _noUpdateLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      _noUpdateLayoutPanel.Size = new System.Drawing.Size(851, 372);
      _noUpdateLayoutPanel.TabIndex = 1;
      // 
      // _softwareUpToDateLabel
      // 
      _softwareUpToDateLabel.AutoSize = true;
      _softwareUpToDateLabel.Font = new System.Drawing.Font("Segoe UI", 12F);
      _softwareUpToDateLabel.ForeColor = System.Drawing.SystemColors.ControlText;
      _softwareUpToDateLabel.Location = new System.Drawing.Point(15, 12);
      _softwareUpToDateLabel.Margin = new System.Windows.Forms.Padding(3, 0, 3, 6);
      _softwareUpToDateLabel.Name = "_softwareUpToDateLabel";
      _softwareUpToDateLabel.Size = new System.Drawing.Size(185, 21);
      _softwareUpToDateLabel.TabIndex = 1;
      _softwareUpToDateLabel.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_All_software_is_up_to_date;
      // 
      // _noupdatesLabel
      // 
      this._noupdatesLabel.AutoSizeHeight = true;
      this._noupdatesLabel.AutoSizeWidth = true;
      this._noupdatesLabel.BackColor = System.Drawing.Color.Transparent;
      this._noupdatesLabel.Dock = System.Windows.Forms.DockStyle.Fill;
      this._noupdatesLabel.FileNameEllipsis = false;
      this._noupdatesLabel.Font = new System.Drawing.Font("Tahoma", 9F);
      this._noupdatesLabel.Location = new System.Drawing.Point(21, 42);
      this._noupdatesLabel.Margin = new System.Windows.Forms.Padding(9, 3, 3, 3);
      this._noupdatesLabel.Name = "_noupdatesLabel";
      this._noupdatesLabel.Size = new System.Drawing.Size(188, 14);
      this._noupdatesLabel.TabIndex = 2;
      this._noupdatesLabel.TabStop = false;
      this._noupdatesLabel.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_All_software_is_up_to_date;
      this._noupdatesLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
      // 
      // _tableLayoutPanel
      // 
      _tableLayoutPanel.ColumnCount = 2;
      _tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
      _tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
      _tableLayoutPanel.Controls.Add(_mainLabel, 0, 0);
      _tableLayoutPanel.Controls.Add(this._updateElementsTree, 1, 1);
      _tableLayoutPanel.Controls.Add(this.appUpdatesList, 0, 1);
      _tableLayoutPanel.Controls.Add(this._updateNotAvailableLabel, 0, 3);
      _tableLayoutPanel.Controls.Add(this._fullDescriptionTextBox, 1, 2);
      _tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
      _tableLayoutPanel.Location = new System.Drawing.Point(0, 0);
      _tableLayoutPanel.Name = "_tableLayoutPanel";
      _tableLayoutPanel.Padding = new System.Windows.Forms.Padding(12);
      _tableLayoutPanel.RowCount = 4;
      _tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      _tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      _tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      _tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
      _tableLayoutPanel.Size = new System.Drawing.Size(756, 440);
      _tableLayoutPanel.TabIndex = 0;
      // 
      // _mainLabel
      // 
      _mainLabel.AutoSize = true;
      _tableLayoutPanel.SetColumnSpan(_mainLabel, 2);
      _mainLabel.Font = new System.Drawing.Font("Segoe UI", 12F);
      _mainLabel.ForeColor = System.Drawing.SystemColors.ControlText;
      _mainLabel.Location = new System.Drawing.Point(15, 12);
      _mainLabel.Margin = new System.Windows.Forms.Padding(3, 0, 3, 6);
      _mainLabel.Name = "_mainLabel";
      _mainLabel.Size = new System.Drawing.Size(213, 21);
      _mainLabel.TabIndex = 1;
      _mainLabel.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_Updated_software_is_available;
      // 
      // _updateElementsTree
      // 
      this._updateElementsTree.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this._updateElementsTree.Dock = System.Windows.Forms.DockStyle.Fill;
      this._updateElementsTree.ImageIndex = 0;
      this._updateElementsTree.ImageList = this._treeImageList;
      this._updateElementsTree.Location = new System.Drawing.Point(381, 39);
      this._updateElementsTree.Margin = new System.Windows.Forms.Padding(3, 0, 0, 0);
      this._updateElementsTree.Name = "_updateElementsTree";
      this._updateElementsTree.SelectedImageIndex = 0;
      this._updateElementsTree.ShowLines = false;
      this._updateElementsTree.Size = new System.Drawing.Size(363, 355);
      this._updateElementsTree.TabIndex = 5;
      this._updateElementsTree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.UpdateElementsTreeAfterSelect);
      // 
      // _treeImageList
      // 
      this._treeImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("_treeImageList.ImageStream")));
      this._treeImageList.TransparentColor = System.Drawing.Color.Transparent;
      this._treeImageList.Images.SetKeyName(0, "Bug.png");
      this._treeImageList.Images.SetKeyName(1, "Information.png");
      this._treeImageList.Images.SetKeyName(2, "Gear.png");
      this._treeImageList.Images.SetKeyName(3, "New.png");
      this._treeImageList.Images.SetKeyName(4, "dot.png");
      // 
      // appUpdatesList
      // 
      this.appUpdatesList.AllowMultiSelect = false;
      this.appUpdatesList.AutoFocusOnMouseEnter = false;
      this.appUpdatesList.AutoScroll = true;
      this.appUpdatesList.AutoScrollMinSize = new System.Drawing.Size(313, 0);
      this.appUpdatesList.BackColor = System.Drawing.Color.White;
      this.appUpdatesList.BorderColor = System.Drawing.Color.Black;
      this.appUpdatesList.CurrentHoverItem = -1;
      this.appUpdatesList.Dock = System.Windows.Forms.DockStyle.Fill;
      this.appUpdatesList.Font = new System.Drawing.Font("Segoe UI", 9F);
      this.appUpdatesList.Location = new System.Drawing.Point(12, 39);
      this.appUpdatesList.Margin = new System.Windows.Forms.Padding(0, 0, 3, 0);
      this.appUpdatesList.Name = "appUpdatesList";
      _tableLayoutPanel.SetRowSpan(this.appUpdatesList, 2);
      this.appUpdatesList.SelectedIndex = -1;
      this.appUpdatesList.SelectedItem = null;
      this.appUpdatesList.Size = new System.Drawing.Size(363, 368);
      this.appUpdatesList.TabIndex = 6;
      this.appUpdatesList.TooltipAnchorType = GarbeNix.UI.ToolTip.ToolTipWindowAnchorType.LeftRightCentered;
      this.appUpdatesList.SelectedIndexChanged += new System.EventHandler(this.AppUpdatesListSelectedIndexChanged);
      // 
      // _updateNotAvailableLabel
      // 
      this._updateNotAvailableLabel.AutoSize = true;
      _tableLayoutPanel.SetColumnSpan(this._updateNotAvailableLabel, 2);
      this._updateNotAvailableLabel.Font = new System.Drawing.Font("Segoe UI", 9F);
      this._updateNotAvailableLabel.ForeColor = System.Drawing.Color.Maroon;
      this._updateNotAvailableLabel.Location = new System.Drawing.Point(15, 413);
      this._updateNotAvailableLabel.Margin = new System.Windows.Forms.Padding(3, 6, 3, 0);
      this._updateNotAvailableLabel.Name = "_updateNotAvailableLabel";
      this._updateNotAvailableLabel.Size = new System.Drawing.Size(0, 15);
      this._updateNotAvailableLabel.TabIndex = 1;
      // 
      // _formStateNotebook
      // 
      this._formStateNotebook.ActivePageIndex = 2;
      this._formStateNotebook.Controls.Add(this._checkingPage);
      this._formStateNotebook.Controls.Add(this._noNewVersionPage);
      this._formStateNotebook.Controls.Add(this._newVersionPage);
      this._formStateNotebook.Dock = System.Windows.Forms.DockStyle.Fill;
      this._formStateNotebook.Location = new System.Drawing.Point(0, 63);
      this._formStateNotebook.Name = "_formStateNotebook";
      this._formStateNotebook.Pages.Add(this._checkingPage);
      this._formStateNotebook.Pages.Add(this._noNewVersionPage);
      this._formStateNotebook.Pages.Add(this._newVersionPage);
      this._formStateNotebook.SelectFirstPage = false;
      this._formStateNotebook.Size = new System.Drawing.Size(756, 440);
      this._formStateNotebook.TabIndex = 1;
      // 
      // _checkingPage
      // 
      this._checkingPage.Controls.Add(_tableLayoutPanelChecking);
      this._checkingPage.Description = null;
      this._checkingPage.Dock = System.Windows.Forms.DockStyle.Fill;
      this._checkingPage.Location = new System.Drawing.Point(0, 0);
      this._checkingPage.Name = "_checkingPage";
      this._checkingPage.Selectable = true;
      this._checkingPage.Size = new System.Drawing.Size(851, 372);
      this._checkingPage.TabIndex = 0;
      this._checkingPage.Title = null;
      // 
      // _noNewVersionPage
      // 
      this._noNewVersionPage.Controls.Add(_noUpdateLayoutPanel);
      this._noNewVersionPage.Description = null;
      this._noNewVersionPage.Dock = System.Windows.Forms.DockStyle.Fill;
      this._noNewVersionPage.Location = new System.Drawing.Point(0, 0);
      this._noNewVersionPage.Name = "_noNewVersionPage";
      this._noNewVersionPage.Selectable = true;
      this._noNewVersionPage.Size = new System.Drawing.Size(851, 372);
      this._noNewVersionPage.TabIndex = 1;
      this._noNewVersionPage.Title = null;
      // 
      // _newVersionPage
      // 
      this._newVersionPage.Controls.Add(_tableLayoutPanel);
      this._newVersionPage.Description = null;
      this._newVersionPage.Dock = System.Windows.Forms.DockStyle.Fill;
      this._newVersionPage.Location = new System.Drawing.Point(0, 0);
      this._newVersionPage.Name = "_newVersionPage";
      this._newVersionPage.Selectable = true;
      this._newVersionPage.Size = new System.Drawing.Size(756, 440);
      this._newVersionPage.TabIndex = 2;
      this._newVersionPage.Title = null;
      // 
      // mirrorHeader
      // 
      this.mirrorHeader.BackColor = System.Drawing.Color.White;
      this.mirrorHeader.Dock = System.Windows.Forms.DockStyle.Top;
      this.mirrorHeader.Font = new System.Drawing.Font("Segoe UI", 26.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.mirrorHeader.Image = GarbeNix.UI.Properties.Resources.Update48;
      this.mirrorHeader.Location = new System.Drawing.Point(0, 0);
      this.mirrorHeader.Margin = new System.Windows.Forms.Padding(0);
      this.mirrorHeader.Name = "mirrorHeader";
      this.mirrorHeader.Size = new System.Drawing.Size(756, 63);
      this.mirrorHeader.TabIndex = 12;
      this.mirrorHeader.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_Update_Advisor;
      // 
      // _fullDescriptionTextBox
      // 
      this._fullDescriptionTextBox.AutoSize = false;
      this._fullDescriptionTextBox.Location = new System.Drawing.Point(381, 394);
      this._fullDescriptionTextBox.Name = "_fullDescriptionLabel";
      this._fullDescriptionTextBox.Size = new System.Drawing.Size(363, 1);
      this._fullDescriptionTextBox.ReadOnly = true;
      this._fullDescriptionTextBox.BackColor = System.Drawing.Color.White;
      this._fullDescriptionTextBox.TabIndex = 7;
      this._fullDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this._fullDescriptionTextBox.TextChanged += new System.EventHandler(this.FullDescriptionTextBoxOnTextChanged);
      this._fullDescriptionTextBox.Multiline = true;
      this._fullDescriptionTextBox.WordWrap = true;
      this._fullDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
      // 
      // UpgradeAdvisorForm
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.White;
      this.ClientSize = new System.Drawing.Size(756, 551);
      this.Controls.Add(this._formStateNotebook);
      this.Controls.Add(panel1);
      this.Controls.Add(this.mirrorHeader);
      this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
      this.KeyPreview = true;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.MinimumSize = new System.Drawing.Size(502, 350);
      this.Name = "UpgradeAdvisorForm";
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
      this.Text = GarbeNix.UI.Properties.Strings.UpgradeAdvisorForm_Update_Advisor;
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.UpgradeAdvisorFormFormClosing);
      this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.UpgradeAdvisorFormFormClosed);
      this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.UpgradeAdvisorFormKeyUp);
      panel1.ResumeLayout(false);
      this.tableLayoutPanel2.ResumeLayout(false);
      this.tableLayoutPanel2.PerformLayout();
      _tableLayoutPanelChecking.ResumeLayout(false);
      _tableLayoutPanelChecking.PerformLayout();
      _noUpdateLayoutPanel.ResumeLayout(false);
      _noUpdateLayoutPanel.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this._noupdatesLabel)).EndInit();
      _tableLayoutPanel.ResumeLayout(false);
      _tableLayoutPanel.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this._formStateNotebook)).EndInit();
      this._formStateNotebook.ResumeLayout(false);
      this._checkingPage.ResumeLayout(false);
      this._noNewVersionPage.ResumeLayout(false);
      this._newVersionPage.ResumeLayout(false);
      this.ResumeLayout(false);
    }
  }
}
