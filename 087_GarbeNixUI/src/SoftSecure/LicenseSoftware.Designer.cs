namespace GarbeNix.UI.SoftSecure {
    partial class LicenseSoftware {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        private void InitializeComponent() {
            System.Windows.Forms.Panel panel1;
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LicenseSoftware));
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.manualPageTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.backButton = new System.Windows.Forms.Button();
            this.copyToClipboardButton = new System.Windows.Forms.Button();
            this.nextButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this._notebook = new GarbeNix.UI.PagedContainers.NotebookControl();
            this._selectModePage = new GarbeNix.UI.PagedContainers.NotebookPage();
            this.vistaLabel1 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this._manualCmdLink = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this._actKeyCmdLink = new GarbeNix.UI.CommandLinks.CommandLinkControl();
            this._actKeyPage = new GarbeNix.UI.PagedContainers.NotebookPage();
            this.vistaLabel5 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this._actKeyEdit = new System.Windows.Forms.TextBox();
            this._validityIcon = new System.Windows.Forms.PictureBox();
            this._manualPage = new GarbeNix.UI.PagedContainers.NotebookPage();
            this.vistaLabel2 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this.vistaLabel4 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this.vistaLabel3 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this._licenceBlockEdit = new System.Windows.Forms.TextBox();
            this._environmentKeyEdit = new System.Windows.Forms.TextBox();
            this._activatingPage = new GarbeNix.UI.PagedContainers.NotebookPage();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.waitPointer1 = new GarbeNix.UI.DisplayElements.WaitPointer();
            this._activationCompletePage = new GarbeNix.UI.PagedContainers.NotebookPage();
            this._licensedApplicationsList = new System.Windows.Forms.ListBox();
            this._activationSuccessLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            this._licenseAcceptedLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            this._activationFailurePage = new GarbeNix.UI.PagedContainers.NotebookPage();
            this._activationFailedErrorMessageLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            this._failedCaptionLabel = new GarbeNix.UI.DisplayElements.VistaLabel();
            this.mirrorHeader = new GarbeNix.UI.Branding.MirrorHeader();
            this._environmentIdentifierTextBox = new System.Windows.Forms.TextBox();
            this.vistaLabel8 = new GarbeNix.UI.DisplayElements.VistaLabel();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            panel1 = new System.Windows.Forms.Panel();
            panel1.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.manualPageTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._notebook)).BeginInit();
            this._notebook.SuspendLayout();
            this._selectModePage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel1)).BeginInit();
            this._actKeyPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._validityIcon)).BeginInit();
            this._manualPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel3)).BeginInit();
            this._activatingPage.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this._activationCompletePage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._activationSuccessLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._licenseAcceptedLabel)).BeginInit();
            this._activationFailurePage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._activationFailedErrorMessageLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this._failedCaptionLabel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel8)).BeginInit();
            this.tableLayoutPanel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            panel1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            panel1.Controls.Add(this.tableLayoutPanel2);
            panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            panel1.Location = new System.Drawing.Point(0, 459);
            panel1.Margin = new System.Windows.Forms.Padding(0);
            panel1.Name = "panel1";
            panel1.Size = new System.Drawing.Size(772, 48);
            panel1.TabIndex = 11;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 3;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.Controls.Add(this.backButton, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.nextButton, 1, 0);
            this.tableLayoutPanel2.Controls.Add(this.cancelButton, 2, 0);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel2.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 1;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(772, 48);
            this.tableLayoutPanel2.TabIndex = 3;
            // 
            // backButton
            // 
            this.backButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.backButton.AutoSize = true;
            this.backButton.Enabled = false;
            this.backButton.Location = new System.Drawing.Point(545, 12);
            this.backButton.Margin = new System.Windows.Forms.Padding(12, 12, 0, 12);
            this.backButton.MinimumSize = new System.Drawing.Size(67, 24);
            this.backButton.Name = "backButton";
            this.backButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
            this.backButton.Size = new System.Drawing.Size(67, 24);
            this.backButton.TabIndex = 2;
            this.backButton.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Back;
            this.backButton.Click += new System.EventHandler(this.BackButtonClick);
            // 
            // copyToClipboardButton
            // 
            this.copyToClipboardButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)));
            this.copyToClipboardButton.AutoSize = true;
            this.copyToClipboardButton.Enabled = true;
            this.copyToClipboardButton.Location = new System.Drawing.Point(12, 64);
            this.copyToClipboardButton.Margin = new System.Windows.Forms.Padding(0, 12, 0, 12);
            this.copyToClipboardButton.MinimumSize = new System.Drawing.Size(67, 24);
            this.copyToClipboardButton.Name = "copyToClipboardButton";
            this.copyToClipboardButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
            this.copyToClipboardButton.Size = new System.Drawing.Size(67, 24);
            this.copyToClipboardButton.TabIndex = 2;
            this.copyToClipboardButton.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Copy_details_to_clipboard;
            this.copyToClipboardButton.Click += new System.EventHandler(this.CopyLicensingDetails);
            // 
            // nextButton
            // 
            this.nextButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.nextButton.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.nextButton.AutoSize = true;
            this.nextButton.Location = new System.Drawing.Point(624, 12);
            this.nextButton.Margin = new System.Windows.Forms.Padding(12, 12, 0, 12);
            this.nextButton.MinimumSize = new System.Drawing.Size(50, 24);
            this.nextButton.Name = "nextButton";
            this.nextButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
            this.nextButton.Size = new System.Drawing.Size(53, 24);
            this.nextButton.TabIndex = 2;
            this.nextButton.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_OK;
            this.nextButton.Click += new System.EventHandler(this.NextButtonClick);
            // 
            // cancelButton
            // 
            this.cancelButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cancelButton.AutoSize = true;
            this.cancelButton.Location = new System.Drawing.Point(689, 12);
            this.cancelButton.Margin = new System.Windows.Forms.Padding(12);
            this.cancelButton.MinimumSize = new System.Drawing.Size(50, 24);
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.Padding = new System.Windows.Forms.Padding(16, 0, 16, 0);
            this.cancelButton.Size = new System.Drawing.Size(71, 24);
            this.cancelButton.TabIndex = 2;
            this.cancelButton.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Cancel;
            this.cancelButton.Click += new System.EventHandler(this.CancelButtonClick);
            // 
            // _notebook
            // 
            this._notebook.ActivePageIndex = 1;
            this._notebook.BackColor = System.Drawing.Color.White;
            this._notebook.Controls.Add(this._selectModePage);
            this._notebook.Controls.Add(this._actKeyPage);
            this._notebook.Controls.Add(this._manualPage);
            this._notebook.Controls.Add(this._activatingPage);
            this._notebook.Controls.Add(this._activationCompletePage);
            this._notebook.Controls.Add(this._activationFailurePage);
            this._notebook.Dock = System.Windows.Forms.DockStyle.Fill;
            this._notebook.Location = new System.Drawing.Point(0, 63);
            this._notebook.Margin = new System.Windows.Forms.Padding(2);
            this._notebook.Name = "_notebook";
            this._notebook.Pages.Add(this._selectModePage);
            this._notebook.Pages.Add(this._actKeyPage);
            this._notebook.Pages.Add(this._manualPage);
            this._notebook.Pages.Add(this._activatingPage);
            this._notebook.Pages.Add(this._activationCompletePage);
            this._notebook.Pages.Add(this._activationFailurePage);
            this._notebook.Size = new System.Drawing.Size(772, 396);
            this._notebook.TabIndex = 5;
            this._notebook.ActivePageChanged += new System.EventHandler<GarbeNix.UI.Events.NotebookActivePageChangedEventArgs>(this.NotebookActivePageChanged);
            // 
            // _selectModePage
            // 
            this._selectModePage.Controls.Add(this.vistaLabel1);
            this._selectModePage.Controls.Add(this._manualCmdLink);
            this._selectModePage.Controls.Add(this._actKeyCmdLink);
            this._selectModePage.Description = null;
            this._selectModePage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._selectModePage.Location = new System.Drawing.Point(0, 0);
            this._selectModePage.Margin = new System.Windows.Forms.Padding(2);
            this._selectModePage.Name = "_selectModePage";
            this._selectModePage.Selectable = true;
            this._selectModePage.Size = new System.Drawing.Size(790, 396);
            this._selectModePage.TabIndex = 0;
            this._selectModePage.Title = null;
            // 
            // vistaLabel1
            // 
            this.vistaLabel1.AutoSizeHeight = true;
            this.vistaLabel1.AutoSizeWidth = true;
            this.vistaLabel1.BackColor = System.Drawing.Color.Transparent;
            this.vistaLabel1.FileNameEllipsis = false;
            this.vistaLabel1.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.vistaLabel1.Location = new System.Drawing.Point(13, 2);
            this.vistaLabel1.Margin = new System.Windows.Forms.Padding(2);
            this.vistaLabel1.Name = "vistaLabel1";
            this.vistaLabel1.Size = new System.Drawing.Size(298, 15);
            this.vistaLabel1.TabIndex = 0;
            this.vistaLabel1.TabStop = false;
            this.vistaLabel1.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Please_select_how_you_would_like_to_license_this_software_;
            this.vistaLabel1.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            // 
            // _manualCmdLink
            // 
            this._manualCmdLink.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._manualCmdLink.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this._manualCmdLink.AutoWidthAdjust = false;
            this._manualCmdLink.BackColor = System.Drawing.Color.Transparent;
            this._manualCmdLink.DisabledGlyph = null;
            this._manualCmdLink.FocusRectColor = new System.Nullable<System.Drawing.Color>();
            this._manualCmdLink.FocusRectForced = false;
            this._manualCmdLink.FocusRectInhibited = false;
            this._manualCmdLink.ForceDesaturatedGlyph = false;
            this._manualCmdLink.Glyph = ((System.Drawing.Image)(resources.GetObject("_manualCmdLink.Glyph")));
            this._manualCmdLink.GlyphOffset = new System.Drawing.Point(0, 0);
            this._manualCmdLink.HotGlyph = null;
            this._manualCmdLink.Location = new System.Drawing.Point(45, 110);
            this._manualCmdLink.Margin = new System.Windows.Forms.Padding(2);
            this._manualCmdLink.Name = "_manualCmdLink";
            this._manualCmdLink.Size = new System.Drawing.Size(700, 64);
            this._manualCmdLink.SubInstruction = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_This_method_requires_direct_contact_with_GarbeNix_Support_in_order_to_receive_your_license_;
            this._manualCmdLink.TabIndex = 2;
            this._manualCmdLink.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_I_want_to_activate_manually;
            this._manualCmdLink.ToolTipText = null;
            this._manualCmdLink.Click += new System.EventHandler(this.ManualCmdLinkClick);
            // 
            // _actKeyCmdLink
            // 
            this._actKeyCmdLink.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._actKeyCmdLink.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this._actKeyCmdLink.AutoWidthAdjust = false;
            this._actKeyCmdLink.BackColor = System.Drawing.Color.Transparent;
            this._actKeyCmdLink.DisabledGlyph = null;
            this._actKeyCmdLink.FocusRectColor = new System.Nullable<System.Drawing.Color>();
            this._actKeyCmdLink.FocusRectForced = false;
            this._actKeyCmdLink.FocusRectInhibited = false;
            this._actKeyCmdLink.ForceDesaturatedGlyph = false;
            this._actKeyCmdLink.Glyph = ((System.Drawing.Image)(resources.GetObject("_actKeyCmdLink.Glyph")));
            this._actKeyCmdLink.GlyphOffset = new System.Drawing.Point(0, 0);
            this._actKeyCmdLink.HotGlyph = null;
            this._actKeyCmdLink.Location = new System.Drawing.Point(45, 42);
            this._actKeyCmdLink.Margin = new System.Windows.Forms.Padding(2);
            this._actKeyCmdLink.Name = "_actKeyCmdLink";
            this._actKeyCmdLink.Size = new System.Drawing.Size(700, 64);
            this._actKeyCmdLink.SubInstruction = global::GarbeNix.UI.Properties.Strings.LicenseSoftwareFrm_This_method_requires_an_internet_connection;
            this._actKeyCmdLink.TabIndex = 1;
            this._actKeyCmdLink.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_I_have_an_activation_key;
            this._actKeyCmdLink.ToolTipText = null;
            this._actKeyCmdLink.Click += new System.EventHandler(this.ActKeyCmdLinkClick);
            // 
            // _actKeyPage
            // 
            this._actKeyPage.Controls.Add(this.tableLayoutPanel3);
            this._actKeyPage.Description = null;
            this._actKeyPage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._actKeyPage.Location = new System.Drawing.Point(0, 0);
            this._actKeyPage.Margin = new System.Windows.Forms.Padding(2);
            this._actKeyPage.Name = "_actKeyPage";
            this._actKeyPage.Selectable = true;
            this._actKeyPage.Size = new System.Drawing.Size(772, 396);
            this._actKeyPage.TabIndex = 0;
            this._actKeyPage.Title = null;
            // 
            // vistaLabel5
            // 
            this.vistaLabel5.AutoSizeHeight = true;
            this.vistaLabel5.AutoSizeWidth = true;
            this.vistaLabel5.BackColor = System.Drawing.Color.Transparent;
            this.vistaLabel5.FileNameEllipsis = false;
            this.vistaLabel5.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.vistaLabel5.Location = new System.Drawing.Point(13, 2);
            this.vistaLabel5.Margin = new System.Windows.Forms.Padding(2, 2, 2, 13);
            this.vistaLabel5.Name = "vistaLabel5";
            this.vistaLabel5.Size = new System.Drawing.Size(169, 15);
            this.vistaLabel5.TabIndex = 0;
            this.vistaLabel5.TabStop = false;
            this.vistaLabel5.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Please_enter_your_activation_key_;
            this.vistaLabel5.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            // 
            // _actKeyEdit
            // 
            this._actKeyEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._actKeyEdit.Font = new System.Drawing.Font("Lucida Console", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._actKeyEdit.Location = new System.Drawing.Point(13, 32);
            this._actKeyEdit.Margin = new System.Windows.Forms.Padding(2);
            this._actKeyEdit.MaxLength = 30;
            this._actKeyEdit.Name = "_actKeyEdit";
            this._actKeyEdit.Size = new System.Drawing.Size(720, 28);
            this._actKeyEdit.TabIndex = 2;
            this._actKeyEdit.TextChanged += new System.EventHandler(this.ActKeyEditTextChanged);
            // 
            // _validityIcon
            // 
            this._validityIcon.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this._validityIcon.Image = global::GarbeNix.UI.Properties.Resources.cross;
            this._validityIcon.Location = new System.Drawing.Point(737, 32);
            this._validityIcon.Margin = new System.Windows.Forms.Padding(2);
            this._validityIcon.Name = "_validityIcon";
            this._validityIcon.Size = new System.Drawing.Size(22, 25);
            this._validityIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this._validityIcon.TabIndex = 13;
            this._validityIcon.TabStop = false;
            this._validityIcon.Visible = false;
            // 
            // manualPageTableLayoutPanel
            // 
            this.manualPageTableLayoutPanel.ColumnCount = 2;
            this.manualPageTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.manualPageTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.manualPageTableLayoutPanel.Controls.Add(this.vistaLabel4, 0, 0);
            this.manualPageTableLayoutPanel.SetColumnSpan(this.vistaLabel4, 2);
            this.manualPageTableLayoutPanel.Controls.Add(this.vistaLabel2, 0, 1);
            this.manualPageTableLayoutPanel.Controls.Add(this._environmentKeyEdit, 1, 1);
            this.manualPageTableLayoutPanel.Controls.Add(this.copyToClipboardButton, 0, 2);
            this.manualPageTableLayoutPanel.SetColumnSpan(this.copyToClipboardButton, 2);
            this.manualPageTableLayoutPanel.Controls.Add(this.vistaLabel3, 0, 3);
            this.manualPageTableLayoutPanel.SetColumnSpan(this.vistaLabel3, 2);
            this.manualPageTableLayoutPanel.Controls.Add(this._licenceBlockEdit, 0, 4);
            this.manualPageTableLayoutPanel.SetColumnSpan(this._licenceBlockEdit, 2);
            this.manualPageTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.manualPageTableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.manualPageTableLayoutPanel.Margin = new System.Windows.Forms.Padding(0);
            this.manualPageTableLayoutPanel.Padding = new System.Windows.Forms.Padding(11, 2, 12, 12);
            this.manualPageTableLayoutPanel.Name = "tableLayoutPanel2";
            this.manualPageTableLayoutPanel.RowCount = 5;
            this.manualPageTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.manualPageTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.manualPageTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.manualPageTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize));
            this.manualPageTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.manualPageTableLayoutPanel.Size = new System.Drawing.Size(772, 48);
            this.manualPageTableLayoutPanel.TabIndex = 3;
            // 
            // _manualPage
            // 
            this._manualPage.Controls.Add(this.manualPageTableLayoutPanel);
            this._manualPage.Description = null;
            this._manualPage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._manualPage.Location = new System.Drawing.Point(0, 0);
            this._manualPage.Margin = new System.Windows.Forms.Padding(2);
            this._manualPage.Name = "_manualPage";
            this._manualPage.Selectable = true;
            this._manualPage.Size = new System.Drawing.Size(772, 396);
            this._manualPage.TabIndex = 1;
            this._manualPage.Title = null;
            // 
            // vistaLabel2
            // 
            this.vistaLabel2.AutoSizeHeight = true;
            this.vistaLabel2.AutoSizeWidth = true;
            this.vistaLabel2.BackColor = System.Drawing.Color.Transparent;
            this.vistaLabel2.FileNameEllipsis = false;
            this.vistaLabel2.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.vistaLabel2.Location = new System.Drawing.Point(11, 33);
            this.vistaLabel2.Margin = new System.Windows.Forms.Padding(2);
            this.vistaLabel2.Name = "vistaLabel2";
            this.vistaLabel2.Size = new System.Drawing.Size(131, 15);
            this.vistaLabel2.TabIndex = 1;
            this.vistaLabel2.TabStop = false;
            this.vistaLabel2.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Your_environment_key_is_;
            this.vistaLabel2.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            this.vistaLabel2.Wrap = true;
            // 
            // vistaLabel4
            // 
            this.vistaLabel4.AutoSizeHeight = true;
            this.vistaLabel4.AutoSizeWidth = false;
            this.vistaLabel4.BackColor = System.Drawing.Color.Transparent;
            this.vistaLabel4.FileNameEllipsis = false;
            this.vistaLabel4.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.vistaLabel4.Location = new System.Drawing.Point(11, 2);
            this.vistaLabel4.Margin = new System.Windows.Forms.Padding(2, 0, 2, 12);
            this.vistaLabel4.Name = "vistaLabel4";
            this.vistaLabel4.Size = new System.Drawing.Size(748, 15);
            this.vistaLabel4.MaximumSize = new System.Drawing.Size(748, 9999);
            this.vistaLabel4.TabIndex = 0;
            this.vistaLabel4.TabStop = false;
            this.vistaLabel4.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_ManualPageHeader;
            this.vistaLabel4.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            this.vistaLabel4.Wrap = true;
            // 
            // vistaLabel3
            // 
            this.vistaLabel3.AutoSizeHeight = true;
            this.vistaLabel3.AutoSizeWidth = true;
            this.vistaLabel3.BackColor = System.Drawing.Color.Transparent;
            this.vistaLabel3.FileNameEllipsis = false;
            this.vistaLabel3.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.vistaLabel3.Location = new System.Drawing.Point(11, 61);
            this.vistaLabel3.Margin = new System.Windows.Forms.Padding(2);
            this.vistaLabel3.Name = "vistaLabel3";
            this.vistaLabel3.Size = new System.Drawing.Size(223, 15);
            this.vistaLabel3.TabIndex = 3;
            this.vistaLabel3.TabStop = false;
            this.vistaLabel3.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Please_paste_your_license_in_the_box_below_;
            this.vistaLabel3.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Instruction;
            // 
            // _licenceBlockEdit
            // 
            this._licenceBlockEdit.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._licenceBlockEdit.Font = new System.Drawing.Font("Lucida Console", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._licenceBlockEdit.Location = new System.Drawing.Point(11, 80);
            this._licenceBlockEdit.Margin = new System.Windows.Forms.Padding(2);
            this._licenceBlockEdit.Multiline = true;
            this._licenceBlockEdit.Name = "_licenceBlockEdit";
            this._licenceBlockEdit.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this._licenceBlockEdit.Size = new System.Drawing.Size(749, 303);
            this._licenceBlockEdit.TabIndex = 4;
            // 
            // _environmentKeyEdit
            // 
            this._environmentKeyEdit.Font = new System.Drawing.Font("Lucida Console", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._environmentKeyEdit.Location = new System.Drawing.Point(152, 31);
            this._environmentKeyEdit.Margin = new System.Windows.Forms.Padding(2);
            this._environmentKeyEdit.Name = "_environmentKeyEdit";
            this._environmentKeyEdit.ReadOnly = true;
            this._environmentKeyEdit.Size = new System.Drawing.Size(278, 19);
            this._environmentKeyEdit.TabIndex = 2;
            // 
            // _activatingPage
            // 
            this._activatingPage.Controls.Add(this.tableLayoutPanel1);
            this._activatingPage.Description = null;
            this._activatingPage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._activatingPage.Location = new System.Drawing.Point(0, 0);
            this._activatingPage.Margin = new System.Windows.Forms.Padding(2);
            this._activatingPage.Name = "_activatingPage";
            this._activatingPage.Selectable = true;
            this._activatingPage.Size = new System.Drawing.Size(790, 396);
            this._activatingPage.TabIndex = 3;
            this._activatingPage.Title = null;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Controls.Add(this.waitPointer1, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(790, 396);
            this.tableLayoutPanel1.TabIndex = 3;
            // 
            // waitPointer1
            // 
            this.waitPointer1.Active = true;
            this.waitPointer1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.waitPointer1.BackColor = System.Drawing.Color.Transparent;
            this.waitPointer1.Location = new System.Drawing.Point(320, 123);
            this.waitPointer1.Margin = new System.Windows.Forms.Padding(2);
            this.waitPointer1.Name = "waitPointer1";
            this.waitPointer1.ProgressColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(130)))), ((int)(((byte)(164)))));
            this.waitPointer1.ProgressPercent = 0;
            this.waitPointer1.ProgressSegmentShown = false;
            this.waitPointer1.ProgressShown = false;
            this.waitPointer1.SegmentBottomWidth = 8;
            this.waitPointer1.SegmentWidth = 13;
            this.waitPointer1.Size = new System.Drawing.Size(150, 150);
            this.waitPointer1.TabIndex = 2;
            // 
            // _activationCompletePage
            // 
            this._activationCompletePage.Controls.Add(this._licensedApplicationsList);
            this._activationCompletePage.Controls.Add(this._activationSuccessLabel);
            this._activationCompletePage.Controls.Add(this._licenseAcceptedLabel);
            this._activationCompletePage.Description = null;
            this._activationCompletePage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._activationCompletePage.Location = new System.Drawing.Point(0, 0);
            this._activationCompletePage.Margin = new System.Windows.Forms.Padding(2);
            this._activationCompletePage.Name = "_activationCompletePage";
            this._activationCompletePage.Selectable = true;
            this._activationCompletePage.Size = new System.Drawing.Size(790, 396);
            this._activationCompletePage.TabIndex = 0;
            this._activationCompletePage.Title = null;
            // 
            // _licensedApplicationsList
            // 
            this._licensedApplicationsList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._licensedApplicationsList.Font = new System.Drawing.Font("Segoe UI", 9F);
            this._licensedApplicationsList.FormattingEnabled = true;
            this._licensedApplicationsList.IntegralHeight = false;
            this._licensedApplicationsList.ItemHeight = 15;
            this._licensedApplicationsList.Location = new System.Drawing.Point(11, 45);
            this._licensedApplicationsList.Margin = new System.Windows.Forms.Padding(2);
            this._licensedApplicationsList.Name = "_licensedApplicationsList";
            this._licensedApplicationsList.Size = new System.Drawing.Size(767, 336);
            this._licensedApplicationsList.TabIndex = 2;
            // 
            // _activationSuccessLabel
            // 
            this._activationSuccessLabel.AutoSizeHeight = true;
            this._activationSuccessLabel.AutoSizeWidth = false;
            this._activationSuccessLabel.BackColor = System.Drawing.Color.Transparent;
            this._activationSuccessLabel.FileNameEllipsis = false;
            this._activationSuccessLabel.Font = new System.Drawing.Font("Segoe UI", 9F);
            this._activationSuccessLabel.Location = new System.Drawing.Point(11, 27);
            this._activationSuccessLabel.Margin = new System.Windows.Forms.Padding(2);
            this._activationSuccessLabel.Name = "vistaLabel7";
            this._activationSuccessLabel.Size = new System.Drawing.Size(720, 15);
            this._activationSuccessLabel.TabIndex = 1;
            this._activationSuccessLabel.TabStop = false;
            this._activationSuccessLabel.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Thank_you_for_your_purchase__The_following_products_are_currently_licensed_for_usage_;
            this._activationSuccessLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            this._activationSuccessLabel.Wrap = true;
            // 
            // _licenseAcceptedLabel
            // 
            this._licenseAcceptedLabel.AutoSizeHeight = true;
            this._licenseAcceptedLabel.AutoSizeWidth = true;
            this._licenseAcceptedLabel.BackColor = System.Drawing.Color.Transparent;
            this._licenseAcceptedLabel.FileNameEllipsis = false;
            this._licenseAcceptedLabel.Font = new System.Drawing.Font("Segoe UI", 12F);
            this._licenseAcceptedLabel.Location = new System.Drawing.Point(11, 2);
            this._licenseAcceptedLabel.Margin = new System.Windows.Forms.Padding(2);
            this._licenseAcceptedLabel.Name = "vistaLabel6";
            this._licenseAcceptedLabel.Size = new System.Drawing.Size(118, 21);
            this._licenseAcceptedLabel.TabIndex = 0;
            this._licenseAcceptedLabel.TabStop = false;
            this._licenseAcceptedLabel.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_License_Accepted;
            this._licenseAcceptedLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            // 
            // _activationFailurePage
            // 
            this._activationFailurePage.Controls.Add(this._activationFailedErrorMessageLabel);
            this._activationFailurePage.Controls.Add(this._failedCaptionLabel);
            this._activationFailurePage.Description = null;
            this._activationFailurePage.Dock = System.Windows.Forms.DockStyle.Fill;
            this._activationFailurePage.Location = new System.Drawing.Point(0, 0);
            this._activationFailurePage.Margin = new System.Windows.Forms.Padding(2);
            this._activationFailurePage.Name = "_activationFailurePage";
            this._activationFailurePage.Selectable = true;
            this._activationFailurePage.Size = new System.Drawing.Size(790, 396);
            this._activationFailurePage.TabIndex = 5;
            this._activationFailurePage.Title = null;
            // 
            // _activationFailedErrorMessageLabel
            // 
            this._activationFailedErrorMessageLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this._activationFailedErrorMessageLabel.AutoSizeHeight = true;
            this._activationFailedErrorMessageLabel.AutoSizeWidth = false;
            this._activationFailedErrorMessageLabel.BackColor = System.Drawing.Color.Transparent;
            this._activationFailedErrorMessageLabel.FileNameEllipsis = false;
            this._activationFailedErrorMessageLabel.Font = new System.Drawing.Font("Segoe UI", 9F);
            this._activationFailedErrorMessageLabel.Location = new System.Drawing.Point(11, 27);
            this._activationFailedErrorMessageLabel.Margin = new System.Windows.Forms.Padding(2);
            this._activationFailedErrorMessageLabel.Name = "_activationFailedErrorMessageLabel";
            this._activationFailedErrorMessageLabel.Size = new System.Drawing.Size(740, 0);
            this._activationFailedErrorMessageLabel.TabIndex = 17;
            this._activationFailedErrorMessageLabel.TabStop = false;
            this._activationFailedErrorMessageLabel.Text = string.Empty;
            this._activationFailedErrorMessageLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            this._activationFailedErrorMessageLabel.Wrap = true;
            // 
            // _failedCaptionLabel
            // 
            this._failedCaptionLabel.AutoSizeHeight = true;
            this._failedCaptionLabel.AutoSizeWidth = true;
            this._failedCaptionLabel.BackColor = System.Drawing.Color.Transparent;
            this._failedCaptionLabel.FileNameEllipsis = false;
            this._failedCaptionLabel.Font = new System.Drawing.Font("Segoe UI", 12F);
            this._failedCaptionLabel.Location = new System.Drawing.Point(11, 2);
            this._failedCaptionLabel.Margin = new System.Windows.Forms.Padding(2);
            this._failedCaptionLabel.Name = "_failedCaptionLabel";
            this._failedCaptionLabel.Size = new System.Drawing.Size(114, 21);
            this._failedCaptionLabel.TabIndex = 16;
            this._failedCaptionLabel.TabStop = false;
            this._failedCaptionLabel.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Activation_Failed;
            this._failedCaptionLabel.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            // 
            // mirrorHeader
            // 
            this.mirrorHeader.BackColor = System.Drawing.Color.White;
            this.mirrorHeader.Dock = System.Windows.Forms.DockStyle.Top;
            this.mirrorHeader.Font = new System.Drawing.Font("Segoe UI", 26.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.mirrorHeader.Image = global::GarbeNix.UI.Properties.Resources.SysPrimaryKeyConstraint48;
            this.mirrorHeader.Location = new System.Drawing.Point(0, 0);
            this.mirrorHeader.Margin = new System.Windows.Forms.Padding(0);
            this.mirrorHeader.Name = "mirrorHeader";
            this.mirrorHeader.Size = new System.Drawing.Size(772, 63);
            this.mirrorHeader.TabIndex = 10;
            this.mirrorHeader.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Licensing;
            // 
            // _environmentIdentifierTextBox
            // 
            this._environmentIdentifierTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanel3.SetColumnSpan(this._environmentIdentifierTextBox, 2);
            this._environmentIdentifierTextBox.Font = new System.Drawing.Font("Lucida Console", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this._environmentIdentifierTextBox.Location = new System.Drawing.Point(13, 105);
            this._environmentIdentifierTextBox.Margin = new System.Windows.Forms.Padding(2);
            this._environmentIdentifierTextBox.MaxLength = 200;
            this._environmentIdentifierTextBox.Name = "_environmentIdentifierTextBox";
            this._environmentIdentifierTextBox.Size = new System.Drawing.Size(746, 28);
            this._environmentIdentifierTextBox.TabIndex = 2;
            this._environmentIdentifierTextBox.TextChanged += new System.EventHandler(this.ActKeyEditTextChanged);
            // 
            // vistaLabel8
            // 
            this.vistaLabel8.AutoSizeHeight = true;
            this.vistaLabel8.AutoSizeWidth = true;
            this.vistaLabel8.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanel3.SetColumnSpan(this.vistaLabel8, 2);
            this.vistaLabel8.FileNameEllipsis = false;
            this.vistaLabel8.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.vistaLabel8.Location = new System.Drawing.Point(13, 75);
            this.vistaLabel8.Margin = new System.Windows.Forms.Padding(2, 13, 2, 13);
            this.vistaLabel8.Name = "vistaLabel8";
            this.vistaLabel8.Size = new System.Drawing.Size(586, 15);
            this.vistaLabel8.TabIndex = 0;
            this.vistaLabel8.TabStop = false;
            this.vistaLabel8.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_We_recommend_that_you_enter_a_name_for_this_environment_so_that_you_can_identify_it_more_easily_in_the_future_;
            this.vistaLabel8.UILabelType = GarbeNix.UI.DisplayElements.UILabelType.Custom;
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.ColumnCount = 2;
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel3.Controls.Add(this.vistaLabel5, 0, 0);
            this.tableLayoutPanel3.Controls.Add(this._environmentIdentifierTextBox, 0, 3);
            this.tableLayoutPanel3.Controls.Add(this.vistaLabel8, 0, 2);
            this.tableLayoutPanel3.Controls.Add(this._actKeyEdit, 0, 1);
            this.tableLayoutPanel3.Controls.Add(this._validityIcon, 1, 1);
            this.tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel3.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel3.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.Padding = new System.Windows.Forms.Padding(11, 0, 11, 0);
            this.tableLayoutPanel3.RowCount = 4;
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.Size = new System.Drawing.Size(772, 396);
            this.tableLayoutPanel3.TabIndex = 14;
            // 
            // LicenseSoftware
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.ClientSize = new System.Drawing.Size(772, 507);
            this.Controls.Add(this._notebook);
            this.Controls.Add(this.mirrorHeader);
            this.Controls.Add(panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Margin = new System.Windows.Forms.Padding(2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(468, 423);
            this.Name = "LicenseSoftware";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = global::GarbeNix.UI.Properties.Strings.LicenseSoftware_Licensing;
            this.Load += new System.EventHandler(this.LicenceSoftwareFrmLoad);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.LicenceSoftwareFrmKeyDown);
            panel1.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.manualPageTableLayoutPanel.ResumeLayout(false);
            this.manualPageTableLayoutPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this._notebook)).EndInit();
            this._notebook.ResumeLayout(false);
            this._selectModePage.ResumeLayout(false);
            this._selectModePage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel1)).EndInit();
            this._actKeyPage.ResumeLayout(false);
            this._actKeyPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._validityIcon)).EndInit();
            this._manualPage.ResumeLayout(false);
            this._manualPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel3)).EndInit();
            this._activatingPage.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this._activationCompletePage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._activationSuccessLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._licenseAcceptedLabel)).EndInit();
            this._activationFailurePage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._activationFailedErrorMessageLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this._failedCaptionLabel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.vistaLabel8)).EndInit();
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.TableLayoutPanel manualPageTableLayoutPanel;
        private System.Windows.Forms.Button copyToClipboardButton;
        private System.Windows.Forms.Button backButton;
        private System.Windows.Forms.Button nextButton;
        private System.Windows.Forms.Button cancelButton;
        private GarbeNix.UI.PagedContainers.NotebookControl _notebook;
        private GarbeNix.UI.PagedContainers.NotebookPage _selectModePage;
        private GarbeNix.UI.DisplayElements.VistaLabel vistaLabel1;
        private GarbeNix.UI.CommandLinks.CommandLinkControl _manualCmdLink;
        private GarbeNix.UI.CommandLinks.CommandLinkControl _actKeyCmdLink;
        private GarbeNix.UI.PagedContainers.NotebookPage _actKeyPage;
        private GarbeNix.UI.PagedContainers.NotebookPage _manualPage;
        private System.Windows.Forms.TextBox _environmentKeyEdit;
        private GarbeNix.UI.DisplayElements.VistaLabel vistaLabel3;
        private System.Windows.Forms.TextBox _licenceBlockEdit;
        private GarbeNix.UI.DisplayElements.VistaLabel vistaLabel4;
        private System.Windows.Forms.TextBox _actKeyEdit;
        private GarbeNix.UI.PagedContainers.NotebookPage _activatingPage;
        private GarbeNix.UI.PagedContainers.NotebookPage _activationCompletePage;
        private GarbeNix.UI.PagedContainers.NotebookPage _activationFailurePage;
        private System.Windows.Forms.PictureBox _validityIcon;
        private GarbeNix.UI.DisplayElements.VistaLabel vistaLabel2;
        private GarbeNix.UI.DisplayElements.VistaLabel vistaLabel5;
        private GarbeNix.UI.DisplayElements.WaitPointer waitPointer1;
        private System.Windows.Forms.ListBox _licensedApplicationsList;
        private GarbeNix.UI.DisplayElements.VistaLabel _activationSuccessLabel;
        private GarbeNix.UI.DisplayElements.VistaLabel _licenseAcceptedLabel;
        private GarbeNix.UI.DisplayElements.VistaLabel _activationFailedErrorMessageLabel;
        private GarbeNix.UI.DisplayElements.VistaLabel _failedCaptionLabel;
        private GarbeNix.UI.Branding.MirrorHeader mirrorHeader;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        private System.Windows.Forms.TextBox _environmentIdentifierTextBox;
        private GarbeNix.UI.DisplayElements.VistaLabel vistaLabel8;
    }
}
