namespace GarbeNix.TaskFactory.Components.UI.Destinations.OracleUpsert
{
	public partial class OracleUpsertForm
	{
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(OracleUpsertForm));
            this.XtraTabControl1 = new DevExpress.XtraTab.XtraTabControl();
            this.GeneralTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.GroupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.DestinationConnectionManagerComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.UpsertMethodLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.DestinationTableNameComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.TableAccessModeLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.LabelControl16 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl11 = new DevExpress.XtraEditors.LabelControl();
            this.UpdateActionCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.InsertActionCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.DmlActionsLabel = new DevExpress.XtraEditors.LabelControl();
            this.label1 = new System.Windows.Forms.Label();
            this.lblDestinationTableName = new System.Windows.Forms.Label();
            this.RowFlagColumnComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.TableVariableComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.MappingsGroup = new DevExpress.XtraEditors.GroupControl();
            this.GridControl1 = new DevExpress.XtraGrid.GridControl();
            this.GridView1 = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.KeyColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.RepositoryItemCheckEdit2 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.InputColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.InputColumnsLookupEdit = new DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit();
            this.DestinationColumn = new DevExpress.XtraGrid.Columns.GridColumn();
            this.RepositoryItemComboBox1 = new DevExpress.XtraEditors.Repository.RepositoryItemComboBox();
            this.UpdateMethodTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.GroupControl3 = new DevExpress.XtraEditors.GroupControl();
            this.PostUpdateColumnComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.LabelControl10 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl9 = new DevExpress.XtraEditors.LabelControl();
            this.UpdateMethodGroupBox = new DevExpress.XtraEditors.GroupControl();
            this.UpdateMethodLookupEdit = new DevExpress.XtraEditors.LookUpEdit();
            this.UpdateGroupControl = new DevExpress.XtraEditors.GroupControl();
            this.SingleColumnPanel = new DevExpress.XtraEditors.PanelControl();
            this.DestinationUpdateMethodColumnComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.SourceUpdateMethodColumnComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.LabelControl8 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl7 = new DevExpress.XtraEditors.LabelControl();
            this.TreeList1 = new DevExpress.XtraTreeList.TreeList();
            this.UpdateMethodSourceColumn = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.UpdateMethodDestinationColumn = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.RepositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.Label3 = new System.Windows.Forms.Label();
            this.DeleteMethodTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.GroupControl4 = new DevExpress.XtraEditors.GroupControl();
            this.DeleteMethodUpdateRowPanel = new DevExpress.XtraEditors.PanelControl();
            this.DeleteRowUpdateColumnComboBox = new System.Windows.Forms.ComboBox();
            this.DeleteMethodColumnValueTextBox = new DevExpress.XtraEditors.TextEdit();
            this.LabelControl5 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl4 = new DevExpress.XtraEditors.LabelControl();
            this.DeleteMethodComboBox = new System.Windows.Forms.ComboBox();
            this.Label5 = new System.Windows.Forms.Label();
            this.AdvancedTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.GroupControl2 = new DevExpress.XtraEditors.GroupControl();
            this.label8 = new System.Windows.Forms.Label();
            this.TurnOffTempTableIndexesCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.label9 = new System.Windows.Forms.Label();
            this.labelControl17 = new DevExpress.XtraEditors.LabelControl();
            this.labelControl18 = new DevExpress.XtraEditors.LabelControl();
            this.BulkCopyBatchTextbox = new DevExpress.XtraEditors.TextEdit();
            this.UpdateRowCountVariableComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.InsertRowCountVariableComboBox = new DevExpress.XtraEditors.ComboBoxEdit();
            this.Label7 = new System.Windows.Forms.Label();
            this.CommitTransactionCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.Label6 = new System.Windows.Forms.Label();
            this.LabelControl6 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl2 = new DevExpress.XtraEditors.LabelControl();
            this.Label4 = new System.Windows.Forms.Label();
            this.CommandTimeoutTextbox = new DevExpress.XtraEditors.TextEdit();
            this.Label2 = new System.Windows.Forms.Label();
            this.RowFlagTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.GroupControl5 = new DevExpress.XtraEditors.GroupControl();
            this.RejectValueForRowFlagTextbox = new System.Windows.Forms.TextBox();
            this.LabelControl15 = new DevExpress.XtraEditors.LabelControl();
            this.UpdateValueForRowFlagTextbox = new System.Windows.Forms.TextBox();
            this.LabelControl14 = new DevExpress.XtraEditors.LabelControl();
            this.DeleteValueForRowFlagTextbox = new System.Windows.Forms.TextBox();
            this.LabelControl13 = new DevExpress.XtraEditors.LabelControl();
            this.InsertValueForRowFlagTextbox = new System.Windows.Forms.TextBox();
            this.LabelControl3 = new DevExpress.XtraEditors.LabelControl();
            this.LabelControl12 = new DevExpress.XtraEditors.LabelControl();
            this.ScriptsTabPage = new DevExpress.XtraTab.XtraTabPage();
            this.splitContainerControl1 = new DevExpress.XtraEditors.SplitContainerControl();
            this.GroupControl7 = new DevExpress.XtraEditors.GroupControl();
            this.BeforeScriptDisabledLabel = new DevExpress.XtraEditors.LabelControl();
            this.BeforeScriptPanel = new System.Windows.Forms.Panel();
            this.BeforeScriptTextbox = new Alsing.Windows.Forms.SyntaxBoxControl();
            this.BeforeScriptDocument = new Alsing.SourceCode.SyntaxDocument();
            this.BeforeScriptBottomPanel = new System.Windows.Forms.Panel();
            this.FailBeforeScriptCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.BeforeScriptTopPanel = new System.Windows.Forms.Panel();
            this.labelControl20 = new DevExpress.XtraEditors.LabelControl();
            this.GroupControl8 = new DevExpress.XtraEditors.GroupControl();
            this.AfterScriptDisabledLabel = new DevExpress.XtraEditors.LabelControl();
            this.AfterScriptPanel = new System.Windows.Forms.Panel();
            this.AfterScriptTextBox = new Alsing.Windows.Forms.SyntaxBoxControl();
            this.AfterScriptDocument = new Alsing.SourceCode.SyntaxDocument();
            this.AfterScriptBottomPanel = new System.Windows.Forms.Panel();
            this.FailAfterScriptCheckbox = new DevExpress.XtraEditors.CheckEdit();
            this.AfterScriptTopPanel = new System.Windows.Forms.Panel();
            this.LabelControl19 = new DevExpress.XtraEditors.LabelControl();
            this.RefreshMetadataButton = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancelNew = new DevExpress.XtraEditors.SimpleButton();
            this.btnSave = new DevExpress.XtraEditors.SimpleButton();
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).BeginInit();
            this.PanelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.XtraTabControl1)).BeginInit();
            this.XtraTabControl1.SuspendLayout();
            this.GeneralTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl1)).BeginInit();
            this.GroupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationConnectionManagerComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpsertMethodLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationTableNameComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.TableAccessModeLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateActionCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InsertActionCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RowFlagColumnComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.TableVariableComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.MappingsGroup)).BeginInit();
            this.MappingsGroup.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GridControl1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridView1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InputColumnsLookupEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemComboBox1)).BeginInit();
            this.UpdateMethodTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl3)).BeginInit();
            this.GroupControl3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PostUpdateColumnComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateMethodGroupBox)).BeginInit();
            this.UpdateMethodGroupBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateMethodLookupEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateGroupControl)).BeginInit();
            this.UpdateGroupControl.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.SingleColumnPanel)).BeginInit();
            this.SingleColumnPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationUpdateMethodColumnComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.SourceUpdateMethodColumnComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.TreeList1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit1)).BeginInit();
            this.DeleteMethodTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl4)).BeginInit();
            this.GroupControl4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DeleteMethodUpdateRowPanel)).BeginInit();
            this.DeleteMethodUpdateRowPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DeleteMethodColumnValueTextBox.Properties)).BeginInit();
            this.AdvancedTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl2)).BeginInit();
            this.GroupControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.TurnOffTempTableIndexesCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.BulkCopyBatchTextbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateRowCountVariableComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.InsertRowCountVariableComboBox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.CommitTransactionCheckbox.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.CommandTimeoutTextbox.Properties)).BeginInit();
            this.RowFlagTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl5)).BeginInit();
            this.GroupControl5.SuspendLayout();
            this.ScriptsTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).BeginInit();
            this.splitContainerControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl7)).BeginInit();
            this.GroupControl7.SuspendLayout();
            this.BeforeScriptPanel.SuspendLayout();
            this.BeforeScriptBottomPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.FailBeforeScriptCheckbox.Properties)).BeginInit();
            this.BeforeScriptTopPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl8)).BeginInit();
            this.GroupControl8.SuspendLayout();
            this.AfterScriptPanel.SuspendLayout();
            this.AfterScriptBottomPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.FailAfterScriptCheckbox.Properties)).BeginInit();
            this.AfterScriptTopPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // PanelControl1
            // 
            this.PanelControl1.Appearance.BackColor = System.Drawing.Color.White;
            this.PanelControl1.Appearance.Options.UseBackColor = true;
            this.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat;
            this.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = false;
            this.PanelControl1.Margin = new System.Windows.Forms.Padding(4);
            this.PanelControl1.Size = new System.Drawing.Size(868, 59);
            // 
            // IconPictureBox
            // 
            this.IconPictureBox.Location = new System.Drawing.Point(7574, 5);
            this.IconPictureBox.Margin = new System.Windows.Forms.Padding(4);
            this.IconPictureBox.Size = new System.Drawing.Size(33, 34);
            // 
            // TaskDescriptionLabel
            // 
            this.TaskDescriptionLabel.Margin = new System.Windows.Forms.Padding(4);
            // 
            // TaskNameLabel
            // 
            this.TaskNameLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.TaskNameLabel.Appearance.Options.UseFont = true;
            this.TaskNameLabel.Margin = new System.Windows.Forms.Padding(4);
            // 
            // XtraTabControl1
            // 
            this.XtraTabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.XtraTabControl1.Location = new System.Drawing.Point(16, 76);
            this.XtraTabControl1.Name = "XtraTabControl1";
            this.XtraTabControl1.SelectedTabPage = this.GeneralTabPage;
            this.XtraTabControl1.Size = new System.Drawing.Size(840, 484);
            this.XtraTabControl1.TabIndex = 22;
            this.XtraTabControl1.TabPages.AddRange(new DevExpress.XtraTab.XtraTabPage[] {
            this.GeneralTabPage,
            this.UpdateMethodTabPage,
            this.DeleteMethodTabPage,
            this.AdvancedTabPage,
            this.RowFlagTabPage,
            this.ScriptsTabPage});
            // 
            // GeneralTabPage
            // 
            this.GeneralTabPage.Controls.Add(this.GroupControl1);
            this.GeneralTabPage.Controls.Add(this.MappingsGroup);
            this.GeneralTabPage.Name = "GeneralTabPage";
            this.GeneralTabPage.Size = new System.Drawing.Size(833, 456);
            this.GeneralTabPage.Text = "General";
            // 
            // GroupControl1
            // 
            this.GroupControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.GroupControl1.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl1.AppearanceCaption.Options.UseFont = true;
            this.GroupControl1.Controls.Add(this.DestinationConnectionManagerComboBox);
            this.GroupControl1.Controls.Add(this.UpsertMethodLookupEdit);
            this.GroupControl1.Controls.Add(this.DestinationTableNameComboBox);
            this.GroupControl1.Controls.Add(this.TableAccessModeLookupEdit);
            this.GroupControl1.Controls.Add(this.LabelControl16);
            this.GroupControl1.Controls.Add(this.LabelControl11);
            this.GroupControl1.Controls.Add(this.UpdateActionCheckbox);
            this.GroupControl1.Controls.Add(this.InsertActionCheckbox);
            this.GroupControl1.Controls.Add(this.DmlActionsLabel);
            this.GroupControl1.Controls.Add(this.label1);
            this.GroupControl1.Controls.Add(this.lblDestinationTableName);
            this.GroupControl1.Controls.Add(this.RowFlagColumnComboBox);
            this.GroupControl1.Controls.Add(this.TableVariableComboBox);
            this.GroupControl1.Location = new System.Drawing.Point(3, 3);
            this.GroupControl1.Name = "GroupControl1";
            this.GroupControl1.Size = new System.Drawing.Size(827, 163);
            this.GroupControl1.TabIndex = 0;
            this.GroupControl1.Text = "Destination Information";
            // 
            // DestinationConnectionManagerComboBox
            // 
            this.DestinationConnectionManagerComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DestinationConnectionManagerComboBox.Location = new System.Drawing.Point(183, 26);
            this.DestinationConnectionManagerComboBox.Name = "DestinationConnectionManagerComboBox";
            this.DestinationConnectionManagerComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DestinationConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.DestinationConnectionManagerComboBox.Size = new System.Drawing.Size(639, 20);
            this.DestinationConnectionManagerComboBox.TabIndex = 22;
            this.DestinationConnectionManagerComboBox.SelectedIndexChanged += new System.EventHandler(this.DestinationConnectionManagerComboBox_SelectedIndexChanged);
            // 
            // UpsertMethodLookupEdit
            // 
            this.UpsertMethodLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.UpsertMethodLookupEdit.Location = new System.Drawing.Point(183, 107);
            this.UpsertMethodLookupEdit.Name = "UpsertMethodLookupEdit";
            this.UpsertMethodLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.UpsertMethodLookupEdit.Properties.NullText = "";
            this.UpsertMethodLookupEdit.Size = new System.Drawing.Size(639, 20);
            this.UpsertMethodLookupEdit.TabIndex = 20;
            this.UpsertMethodLookupEdit.EditValueChanged += new System.EventHandler(this.UpsertMethodLookupEdit_EditValueChanged);
            // 
            // DestinationTableNameComboBox
            // 
            this.DestinationTableNameComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DestinationTableNameComboBox.Location = new System.Drawing.Point(183, 79);
            this.DestinationTableNameComboBox.Name = "DestinationTableNameComboBox";
            this.DestinationTableNameComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DestinationTableNameComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.DestinationTableNameComboBox.Size = new System.Drawing.Size(639, 20);
            this.DestinationTableNameComboBox.TabIndex = 18;
            this.DestinationTableNameComboBox.SelectedIndexChanged += new System.EventHandler(this.DestinationTableNameComboBox_SelectedIndexChanged);
            this.DestinationTableNameComboBox.Click += new System.EventHandler(this.DestinationTableNameComboBox_Click);
            // 
            // TableAccessModeLookupEdit
            // 
            this.TableAccessModeLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TableAccessModeLookupEdit.Location = new System.Drawing.Point(183, 52);
            this.TableAccessModeLookupEdit.Name = "TableAccessModeLookupEdit";
            this.TableAccessModeLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.TableAccessModeLookupEdit.Properties.NullText = "";
            this.TableAccessModeLookupEdit.Size = new System.Drawing.Size(639, 20);
            this.TableAccessModeLookupEdit.TabIndex = 17;
            this.TableAccessModeLookupEdit.EditValueChanged += new System.EventHandler(this.TableAccessModeLookupEdit_EditValueChanged);
            // 
            // LabelControl16
            // 
            this.LabelControl16.Location = new System.Drawing.Point(15, 55);
            this.LabelControl16.Name = "LabelControl16";
            this.LabelControl16.Size = new System.Drawing.Size(95, 13);
            this.LabelControl16.TabIndex = 13;
            this.LabelControl16.Text = "Table Access Mode:";
            // 
            // LabelControl11
            // 
            this.LabelControl11.Location = new System.Drawing.Point(15, 110);
            this.LabelControl11.Name = "LabelControl11";
            this.LabelControl11.Size = new System.Drawing.Size(75, 13);
            this.LabelControl11.TabIndex = 10;
            this.LabelControl11.Text = "Upsert Method:";
            // 
            // UpdateActionCheckbox
            // 
            this.UpdateActionCheckbox.EditValue = true;
            this.UpdateActionCheckbox.Enabled = false;
            this.UpdateActionCheckbox.Location = new System.Drawing.Point(242, 133);
            this.UpdateActionCheckbox.Name = "UpdateActionCheckbox";
            this.UpdateActionCheckbox.Properties.Caption = "Update";
            this.UpdateActionCheckbox.Size = new System.Drawing.Size(55, 18);
            this.UpdateActionCheckbox.TabIndex = 7;
            this.UpdateActionCheckbox.Tag = "Check this option if updates will be part of the upsert destination process";
            this.UpdateActionCheckbox.CheckedChanged += new System.EventHandler(this.UpdateActionCheckbox_CheckedChanged);
            // 
            // InsertActionCheckbox
            // 
            this.InsertActionCheckbox.EditValue = true;
            this.InsertActionCheckbox.Enabled = false;
            this.InsertActionCheckbox.Location = new System.Drawing.Point(181, 133);
            this.InsertActionCheckbox.Name = "InsertActionCheckbox";
            this.InsertActionCheckbox.Properties.Caption = "Insert";
            this.InsertActionCheckbox.Size = new System.Drawing.Size(55, 18);
            this.InsertActionCheckbox.TabIndex = 5;
            this.InsertActionCheckbox.Tag = "Check this option if inserts will be part of the upsert destination process";
            // 
            // DmlActionsLabel
            // 
            this.DmlActionsLabel.Location = new System.Drawing.Point(15, 136);
            this.DmlActionsLabel.Name = "DmlActionsLabel";
            this.DmlActionsLabel.Size = new System.Drawing.Size(119, 13);
            this.DmlActionsLabel.TabIndex = 4;
            this.DmlActionsLabel.Text = "Destination DML Actions:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 29);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(167, 13);
            this.label1.TabIndex = 0;
            this.label1.Tag = "Select the connection manager for the destination server. The connection manager " +
    "must be pointing to an Oracle database.";
            this.label1.Text = "Destination Connection Manager:";
            // 
            // lblDestinationTableName
            // 
            this.lblDestinationTableName.AutoSize = true;
            this.lblDestinationTableName.Location = new System.Drawing.Point(12, 82);
            this.lblDestinationTableName.Name = "lblDestinationTableName";
            this.lblDestinationTableName.Size = new System.Drawing.Size(124, 13);
            this.lblDestinationTableName.TabIndex = 1;
            this.lblDestinationTableName.Tag = "Select the name of the table that the transform will upsert data into.";
            this.lblDestinationTableName.Text = "Destination Table Name:";
            // 
            // RowFlagColumnComboBox
            // 
            this.RowFlagColumnComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.RowFlagColumnComboBox.Location = new System.Drawing.Point(183, 133);
            this.RowFlagColumnComboBox.Name = "RowFlagColumnComboBox";
            this.RowFlagColumnComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.RowFlagColumnComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.RowFlagColumnComboBox.Size = new System.Drawing.Size(639, 20);
            this.RowFlagColumnComboBox.TabIndex = 21;
            this.RowFlagColumnComboBox.Visible = false;
            // 
            // TableVariableComboBox
            // 
            this.TableVariableComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TableVariableComboBox.Location = new System.Drawing.Point(183, 79);
            this.TableVariableComboBox.Name = "TableVariableComboBox";
            this.TableVariableComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.TableVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.TableVariableComboBox.Size = new System.Drawing.Size(639, 20);
            this.TableVariableComboBox.TabIndex = 19;
            this.TableVariableComboBox.Visible = false;
            this.TableVariableComboBox.SelectedIndexChanged += new System.EventHandler(this.TableVariableComboBox_SelectedIndexChanged);
            // 
            // MappingsGroup
            // 
            this.MappingsGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.MappingsGroup.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.MappingsGroup.AppearanceCaption.Options.UseFont = true;
            this.MappingsGroup.Controls.Add(this.GridControl1);
            this.MappingsGroup.Location = new System.Drawing.Point(3, 172);
            this.MappingsGroup.Name = "MappingsGroup";
            this.MappingsGroup.Size = new System.Drawing.Size(822, 281);
            this.MappingsGroup.TabIndex = 1;
            this.MappingsGroup.Tag = "Map the columns from the source to the columns in the destination.";
            this.MappingsGroup.Text = "Column Mappings";
            // 
            // GridControl1
            // 
            this.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GridControl1.Location = new System.Drawing.Point(2, 22);
            this.GridControl1.MainView = this.GridView1;
            this.GridControl1.Name = "GridControl1";
            this.GridControl1.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.RepositoryItemCheckEdit2,
            this.RepositoryItemComboBox1,
            this.InputColumnsLookupEdit});
            this.GridControl1.Size = new System.Drawing.Size(818, 257);
            this.GridControl1.TabIndex = 22;
            this.GridControl1.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.GridView1});
            // 
            // GridView1
            // 
            this.GridView1.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.KeyColumn,
            this.InputColumn,
            this.DestinationColumn});
            this.GridView1.GridControl = this.GridControl1;
            this.GridView1.Name = "GridView1";
            this.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False;
            this.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False;
            this.GridView1.OptionsCustomization.AllowColumnMoving = false;
            this.GridView1.OptionsCustomization.AllowFilter = false;
            this.GridView1.OptionsCustomization.AllowGroup = false;
            this.GridView1.OptionsCustomization.AllowQuickHideColumns = false;
            this.GridView1.OptionsFilter.AllowFilterEditor = false;
            this.GridView1.OptionsView.ShowGroupPanel = false;
            this.GridView1.RowStyle += new DevExpress.XtraGrid.Views.Grid.RowStyleEventHandler(this.GridView1_RowStyle);
            // 
            // KeyColumn
            // 
            this.KeyColumn.Caption = "Key";
            this.KeyColumn.ColumnEdit = this.RepositoryItemCheckEdit2;
            this.KeyColumn.FieldName = "IsKey";
            this.KeyColumn.Name = "KeyColumn";
            this.KeyColumn.Visible = true;
            this.KeyColumn.VisibleIndex = 0;
            this.KeyColumn.Width = 25;
            // 
            // RepositoryItemCheckEdit2
            // 
            this.RepositoryItemCheckEdit2.AutoHeight = false;
            this.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2";
            // 
            // InputColumn
            // 
            this.InputColumn.Caption = "Input Column";
            this.InputColumn.ColumnEdit = this.InputColumnsLookupEdit;
            this.InputColumn.FieldName = "InputColumnID";
            this.InputColumn.Name = "InputColumn";
            this.InputColumn.Visible = true;
            this.InputColumn.VisibleIndex = 1;
            // 
            // InputColumnsLookupEdit
            // 
            this.InputColumnsLookupEdit.AutoHeight = false;
            this.InputColumnsLookupEdit.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit";
            this.InputColumnsLookupEdit.NullText = "";
            this.InputColumnsLookupEdit.EditValueChanged += new System.EventHandler(this.InputColumnsLookupEdit_EditValueChanged);
            // 
            // DestinationColumn
            // 
            this.DestinationColumn.Caption = "Destination Column";
            this.DestinationColumn.FieldName = "DestinationColumn";
            this.DestinationColumn.Name = "DestinationColumn";
            this.DestinationColumn.OptionsColumn.AllowEdit = false;
            this.DestinationColumn.OptionsColumn.ReadOnly = true;
            this.DestinationColumn.Visible = true;
            this.DestinationColumn.VisibleIndex = 2;
            // 
            // RepositoryItemComboBox1
            // 
            this.RepositoryItemComboBox1.AutoHeight = false;
            this.RepositoryItemComboBox1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1";
            this.RepositoryItemComboBox1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            // 
            // UpdateMethodTabPage
            // 
            this.UpdateMethodTabPage.Controls.Add(this.GroupControl3);
            this.UpdateMethodTabPage.Controls.Add(this.UpdateMethodGroupBox);
            this.UpdateMethodTabPage.Name = "UpdateMethodTabPage";
            this.UpdateMethodTabPage.PageVisible = false;
            this.UpdateMethodTabPage.Size = new System.Drawing.Size(833, 456);
            this.UpdateMethodTabPage.Text = "Update Method";
            // 
            // GroupControl3
            // 
            this.GroupControl3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.GroupControl3.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.GroupControl3.AppearanceCaption.Options.UseFont = true;
            this.GroupControl3.Controls.Add(this.PostUpdateColumnComboBox);
            this.GroupControl3.Controls.Add(this.LabelControl10);
            this.GroupControl3.Controls.Add(this.LabelControl9);
            this.GroupControl3.Location = new System.Drawing.Point(4, 370);
            this.GroupControl3.Name = "GroupControl3";
            this.GroupControl3.Size = new System.Drawing.Size(826, 83);
            this.GroupControl3.TabIndex = 19;
            this.GroupControl3.Text = "Update \"Last Modified\" Column";
            // 
            // PostUpdateColumnComboBox
            // 
            this.PostUpdateColumnComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.PostUpdateColumnComboBox.Location = new System.Drawing.Point(107, 57);
            this.PostUpdateColumnComboBox.Name = "PostUpdateColumnComboBox";
            this.PostUpdateColumnComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.PostUpdateColumnComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.PostUpdateColumnComboBox.Size = new System.Drawing.Size(711, 20);
            this.PostUpdateColumnComboBox.TabIndex = 22;
            this.PostUpdateColumnComboBox.Tag = "Select the column in the destination which will be updated if an update occurs";
            // 
            // LabelControl10
            // 
            this.LabelControl10.Location = new System.Drawing.Point(6, 62);
            this.LabelControl10.Name = "LabelControl10";
            this.LabelControl10.Size = new System.Drawing.Size(96, 13);
            this.LabelControl10.TabIndex = 1;
            this.LabelControl10.Text = "Destination Column:";
            // 
            // LabelControl9
            // 
            this.LabelControl9.Appearance.Options.UseTextOptions = true;
            this.LabelControl9.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.LabelControl9.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.LabelControl9.Location = new System.Drawing.Point(6, 26);
            this.LabelControl9.Name = "LabelControl9";
            this.LabelControl9.Size = new System.Drawing.Size(632, 28);
            this.LabelControl9.TabIndex = 0;
            this.LabelControl9.Text = resources.GetString("LabelControl9.Text");
            // 
            // UpdateMethodGroupBox
            // 
            this.UpdateMethodGroupBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.UpdateMethodGroupBox.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.UpdateMethodGroupBox.AppearanceCaption.Options.UseFont = true;
            this.UpdateMethodGroupBox.Controls.Add(this.UpdateMethodLookupEdit);
            this.UpdateMethodGroupBox.Controls.Add(this.UpdateGroupControl);
            this.UpdateMethodGroupBox.Controls.Add(this.Label3);
            this.UpdateMethodGroupBox.Location = new System.Drawing.Point(2, 3);
            this.UpdateMethodGroupBox.Name = "UpdateMethodGroupBox";
            this.UpdateMethodGroupBox.Size = new System.Drawing.Size(828, 361);
            this.UpdateMethodGroupBox.TabIndex = 18;
            this.UpdateMethodGroupBox.Text = "Update Method";
            // 
            // UpdateMethodLookupEdit
            // 
            this.UpdateMethodLookupEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.UpdateMethodLookupEdit.Location = new System.Drawing.Point(109, 26);
            this.UpdateMethodLookupEdit.Name = "UpdateMethodLookupEdit";
            this.UpdateMethodLookupEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.UpdateMethodLookupEdit.Properties.NullText = "";
            this.UpdateMethodLookupEdit.Size = new System.Drawing.Size(711, 20);
            this.UpdateMethodLookupEdit.TabIndex = 18;
            this.UpdateMethodLookupEdit.EditValueChanged += new System.EventHandler(this.UpdateMethodLookupEdit_EditValueChanged);
            // 
            // UpdateGroupControl
            // 
            this.UpdateGroupControl.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.UpdateGroupControl.Appearance.BorderColor = System.Drawing.Color.Transparent;
            this.UpdateGroupControl.Appearance.Options.UseBorderColor = true;
            this.UpdateGroupControl.AppearanceCaption.Options.UseTextOptions = true;
            this.UpdateGroupControl.AppearanceCaption.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.UpdateGroupControl.Controls.Add(this.SingleColumnPanel);
            this.UpdateGroupControl.Controls.Add(this.TreeList1);
            this.UpdateGroupControl.Location = new System.Drawing.Point(0, 52);
            this.UpdateGroupControl.Name = "UpdateGroupControl";
            this.UpdateGroupControl.Size = new System.Drawing.Size(828, 378);
            this.UpdateGroupControl.TabIndex = 16;
            this.UpdateGroupControl.Text = "Columns";
            this.UpdateGroupControl.Visible = false;
            // 
            // SingleColumnPanel
            // 
            this.SingleColumnPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.SingleColumnPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
            this.SingleColumnPanel.Controls.Add(this.DestinationUpdateMethodColumnComboBox);
            this.SingleColumnPanel.Controls.Add(this.SourceUpdateMethodColumnComboBox);
            this.SingleColumnPanel.Controls.Add(this.LabelControl8);
            this.SingleColumnPanel.Controls.Add(this.LabelControl7);
            this.SingleColumnPanel.Location = new System.Drawing.Point(1, 25);
            this.SingleColumnPanel.Name = "SingleColumnPanel";
            this.SingleColumnPanel.Size = new System.Drawing.Size(827, 58);
            this.SingleColumnPanel.TabIndex = 1;
            this.SingleColumnPanel.Visible = false;
            // 
            // DestinationUpdateMethodColumnComboBox
            // 
            this.DestinationUpdateMethodColumnComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.DestinationUpdateMethodColumnComboBox.Location = new System.Drawing.Point(108, 30);
            this.DestinationUpdateMethodColumnComboBox.Name = "DestinationUpdateMethodColumnComboBox";
            this.DestinationUpdateMethodColumnComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.DestinationUpdateMethodColumnComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.DestinationUpdateMethodColumnComboBox.Size = new System.Drawing.Size(711, 20);
            this.DestinationUpdateMethodColumnComboBox.TabIndex = 21;
            this.DestinationUpdateMethodColumnComboBox.Tag = "Select the column from the destination that will be compared to the source";
            // 
            // SourceUpdateMethodColumnComboBox
            // 
            this.SourceUpdateMethodColumnComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.SourceUpdateMethodColumnComboBox.Location = new System.Drawing.Point(108, 6);
            this.SourceUpdateMethodColumnComboBox.Name = "SourceUpdateMethodColumnComboBox";
            this.SourceUpdateMethodColumnComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.SourceUpdateMethodColumnComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.SourceUpdateMethodColumnComboBox.Size = new System.Drawing.Size(711, 20);
            this.SourceUpdateMethodColumnComboBox.TabIndex = 20;
            this.SourceUpdateMethodColumnComboBox.Tag = "Select the column from the source that will be compared to the destination";
            // 
            // LabelControl8
            // 
            this.LabelControl8.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat;
            this.LabelControl8.Location = new System.Drawing.Point(4, 32);
            this.LabelControl8.Name = "LabelControl8";
            this.LabelControl8.Size = new System.Drawing.Size(98, 15);
            this.LabelControl8.TabIndex = 17;
            this.LabelControl8.Text = "Destination Column:";
            // 
            // LabelControl7
            // 
            this.LabelControl7.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat;
            this.LabelControl7.Location = new System.Drawing.Point(4, 5);
            this.LabelControl7.Name = "LabelControl7";
            this.LabelControl7.Size = new System.Drawing.Size(77, 15);
            this.LabelControl7.TabIndex = 0;
            this.LabelControl7.Text = "Source Column:";
            // 
            // TreeList1
            // 
            this.TreeList1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.TreeList1.Columns.AddRange(new DevExpress.XtraTreeList.Columns.TreeListColumn[] {
            this.UpdateMethodSourceColumn,
            this.UpdateMethodDestinationColumn});
            this.TreeList1.Location = new System.Drawing.Point(4, 89);
            this.TreeList1.Name = "TreeList1";
            this.TreeList1.OptionsView.ShowCheckBoxes = true;
            this.TreeList1.OptionsView.ShowIndicator = false;
            this.TreeList1.OptionsView.ShowRoot = false;
            this.TreeList1.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.RepositoryItemCheckEdit1});
            this.TreeList1.Size = new System.Drawing.Size(817, 220);
            this.TreeList1.TabIndex = 0;
            this.TreeList1.Tag = "Select the rows that will be compared before an update occurs on the destination" +
    " table.";
            // 
            // UpdateMethodSourceColumn
            // 
            this.UpdateMethodSourceColumn.Caption = "Source Column";
            this.UpdateMethodSourceColumn.FieldName = "InputColumn";
            this.UpdateMethodSourceColumn.Name = "UpdateMethodSourceColumn";
            this.UpdateMethodSourceColumn.OptionsColumn.AllowEdit = false;
            this.UpdateMethodSourceColumn.Visible = true;
            this.UpdateMethodSourceColumn.VisibleIndex = 0;
            // 
            // UpdateMethodDestinationColumn
            // 
            this.UpdateMethodDestinationColumn.Caption = "Destination Column";
            this.UpdateMethodDestinationColumn.FieldName = "DestinationColumn";
            this.UpdateMethodDestinationColumn.Name = "UpdateMethodDestinationColumn";
            this.UpdateMethodDestinationColumn.OptionsColumn.AllowEdit = false;
            this.UpdateMethodDestinationColumn.Visible = true;
            this.UpdateMethodDestinationColumn.VisibleIndex = 1;
            // 
            // RepositoryItemCheckEdit1
            // 
            this.RepositoryItemCheckEdit1.AutoHeight = false;
            this.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1";
            // 
            // Label3
            // 
            this.Label3.AutoSize = true;
            this.Label3.Location = new System.Drawing.Point(8, 28);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(86, 13);
            this.Label3.TabIndex = 14;
            this.Label3.Tag = "Select the type of update that you would like the Upsert to perform.";
            this.Label3.Text = "Choose Method:";
            // 
            // DeleteMethodTabPage
            // 
            this.DeleteMethodTabPage.Controls.Add(this.GroupControl4);
            this.DeleteMethodTabPage.Name = "DeleteMethodTabPage";
            this.DeleteMethodTabPage.PageVisible = false;
            this.DeleteMethodTabPage.Size = new System.Drawing.Size(833, 456);
            this.DeleteMethodTabPage.Text = "Delete Method";
            // 
            // GroupControl4
            // 
            this.GroupControl4.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl4.AppearanceCaption.Options.UseFont = true;
            this.GroupControl4.Controls.Add(this.DeleteMethodUpdateRowPanel);
            this.GroupControl4.Controls.Add(this.DeleteMethodComboBox);
            this.GroupControl4.Controls.Add(this.Label5);
            this.GroupControl4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl4.Location = new System.Drawing.Point(0, 0);
            this.GroupControl4.Name = "GroupControl4";
            this.GroupControl4.Size = new System.Drawing.Size(833, 456);
            this.GroupControl4.TabIndex = 4;
            this.GroupControl4.Text = "Delete Method";
            // 
            // DeleteMethodUpdateRowPanel
            // 
            this.DeleteMethodUpdateRowPanel.Controls.Add(this.DeleteRowUpdateColumnComboBox);
            this.DeleteMethodUpdateRowPanel.Controls.Add(this.DeleteMethodColumnValueTextBox);
            this.DeleteMethodUpdateRowPanel.Controls.Add(this.LabelControl5);
            this.DeleteMethodUpdateRowPanel.Controls.Add(this.LabelControl4);
            this.DeleteMethodUpdateRowPanel.Location = new System.Drawing.Point(8, 53);
            this.DeleteMethodUpdateRowPanel.Name = "DeleteMethodUpdateRowPanel";
            this.DeleteMethodUpdateRowPanel.Size = new System.Drawing.Size(632, 32);
            this.DeleteMethodUpdateRowPanel.TabIndex = 19;
            this.DeleteMethodUpdateRowPanel.Visible = false;
            // 
            // DeleteRowUpdateColumnComboBox
            // 
            this.DeleteRowUpdateColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.DeleteRowUpdateColumnComboBox.FormattingEnabled = true;
            this.DeleteRowUpdateColumnComboBox.Location = new System.Drawing.Point(101, 5);
            this.DeleteRowUpdateColumnComboBox.Name = "DeleteRowUpdateColumnComboBox";
            this.DeleteRowUpdateColumnComboBox.Size = new System.Drawing.Size(172, 21);
            this.DeleteRowUpdateColumnComboBox.TabIndex = 18;
            this.DeleteRowUpdateColumnComboBox.Tag = "Select the name of the table that the transform will upsert data into.";
            // 
            // DeleteMethodColumnValueTextBox
            // 
            this.DeleteMethodColumnValueTextBox.Location = new System.Drawing.Point(389, 5);
            this.DeleteMethodColumnValueTextBox.Name = "DeleteMethodColumnValueTextBox";
            this.DeleteMethodColumnValueTextBox.Size = new System.Drawing.Size(105, 20);
            this.DeleteMethodColumnValueTextBox.TabIndex = 1;
            // 
            // LabelControl5
            // 
            this.LabelControl5.Location = new System.Drawing.Point(279, 8);
            this.LabelControl5.Name = "LabelControl5";
            this.LabelControl5.Size = new System.Drawing.Size(104, 13);
            this.LabelControl5.TabIndex = 3;
            this.LabelControl5.Text = "Deleted Column Value";
            // 
            // LabelControl4
            // 
            this.LabelControl4.Location = new System.Drawing.Point(10, 8);
            this.LabelControl4.Name = "LabelControl4";
            this.LabelControl4.Size = new System.Drawing.Size(85, 13);
            this.LabelControl4.TabIndex = 0;
            this.LabelControl4.Text = "Column to update";
            // 
            // DeleteMethodComboBox
            // 
            this.DeleteMethodComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.DeleteMethodComboBox.FormattingEnabled = true;
            this.DeleteMethodComboBox.Location = new System.Drawing.Point(109, 25);
            this.DeleteMethodComboBox.Name = "DeleteMethodComboBox";
            this.DeleteMethodComboBox.Size = new System.Drawing.Size(531, 21);
            this.DeleteMethodComboBox.TabIndex = 17;
            this.DeleteMethodComboBox.Tag = "Select the name of the table that the transform will upsert data into.";
            // 
            // Label5
            // 
            this.Label5.AutoSize = true;
            this.Label5.Location = new System.Drawing.Point(5, 28);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(86, 13);
            this.Label5.TabIndex = 16;
            this.Label5.Tag = "Select the type of update that you would like the Upsert to perform.";
            this.Label5.Text = "Choose Method:";
            // 
            // AdvancedTabPage
            // 
            this.AdvancedTabPage.Controls.Add(this.GroupControl2);
            this.AdvancedTabPage.Name = "AdvancedTabPage";
            this.AdvancedTabPage.Size = new System.Drawing.Size(833, 456);
            this.AdvancedTabPage.Text = "Advanced";
            // 
            // GroupControl2
            // 
            this.GroupControl2.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl2.AppearanceCaption.Options.UseFont = true;
            this.GroupControl2.Controls.Add(this.label8);
            this.GroupControl2.Controls.Add(this.TurnOffTempTableIndexesCheckbox);
            this.GroupControl2.Controls.Add(this.label9);
            this.GroupControl2.Controls.Add(this.labelControl17);
            this.GroupControl2.Controls.Add(this.labelControl18);
            this.GroupControl2.Controls.Add(this.BulkCopyBatchTextbox);
            this.GroupControl2.Controls.Add(this.UpdateRowCountVariableComboBox);
            this.GroupControl2.Controls.Add(this.InsertRowCountVariableComboBox);
            this.GroupControl2.Controls.Add(this.Label7);
            this.GroupControl2.Controls.Add(this.CommitTransactionCheckbox);
            this.GroupControl2.Controls.Add(this.Label6);
            this.GroupControl2.Controls.Add(this.LabelControl6);
            this.GroupControl2.Controls.Add(this.LabelControl1);
            this.GroupControl2.Controls.Add(this.LabelControl2);
            this.GroupControl2.Controls.Add(this.Label4);
            this.GroupControl2.Controls.Add(this.CommandTimeoutTextbox);
            this.GroupControl2.Controls.Add(this.Label2);
            this.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl2.Location = new System.Drawing.Point(0, 0);
            this.GroupControl2.Name = "GroupControl2";
            this.GroupControl2.Size = new System.Drawing.Size(833, 456);
            this.GroupControl2.TabIndex = 16;
            this.GroupControl2.Text = "Advanced Information";
            // 
            // label8
            // 
            this.label8.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.label8.Enabled = false;
            this.label8.ForeColor = System.Drawing.Color.Gray;
            this.label8.Location = new System.Drawing.Point(20, 250);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(811, 20);
            this.label8.TabIndex = 30;
            this.label8.Tag = "";
            this.label8.Text = "Checking this option will rebuild the temp table indexes after each buffer. ";
            // 
            // TurnOffTempTableIndexesCheckbox
            // 
            this.TurnOffTempTableIndexesCheckbox.Location = new System.Drawing.Point(161, 228);
            this.TurnOffTempTableIndexesCheckbox.Name = "TurnOffTempTableIndexesCheckbox";
            this.TurnOffTempTableIndexesCheckbox.Properties.Caption = "";
            this.TurnOffTempTableIndexesCheckbox.Size = new System.Drawing.Size(75, 18);
            this.TurnOffTempTableIndexesCheckbox.TabIndex = 29;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(8, 231);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(143, 13);
            this.label9.TabIndex = 28;
            this.label9.Tag = "";
            this.label9.Text = "Rebuild temp table Indexes?";
            // 
            // labelControl17
            // 
            this.labelControl17.Location = new System.Drawing.Point(11, 54);
            this.labelControl17.Name = "labelControl17";
            this.labelControl17.Size = new System.Drawing.Size(103, 13);
            this.labelControl17.TabIndex = 25;
            this.labelControl17.Text = "Bulk Copy Batch Size:";
            // 
            // labelControl18
            // 
            this.labelControl18.Location = new System.Drawing.Point(206, 54);
            this.labelControl18.Name = "labelControl18";
            this.labelControl18.Size = new System.Drawing.Size(249, 13);
            this.labelControl18.TabIndex = 27;
            this.labelControl18.Text = "(0 = No Batch Size, All Records Inserted Per Buffer)";
            // 
            // BulkCopyBatchTextbox
            // 
            this.BulkCopyBatchTextbox.Location = new System.Drawing.Point(163, 51);
            this.BulkCopyBatchTextbox.Name = "BulkCopyBatchTextbox";
            this.BulkCopyBatchTextbox.Properties.Mask.EditMask = "\\d+";
            this.BulkCopyBatchTextbox.Properties.MaxLength = 7;
            this.BulkCopyBatchTextbox.Size = new System.Drawing.Size(37, 20);
            this.BulkCopyBatchTextbox.TabIndex = 26;
            this.BulkCopyBatchTextbox.Tag = "Enter the bulk copy batch size";
            this.BulkCopyBatchTextbox.Validating += new System.ComponentModel.CancelEventHandler(this.BulkCopyBatchTextbox_Validating);
            // 
            // UpdateRowCountVariableComboBox
            // 
            this.UpdateRowCountVariableComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.UpdateRowCountVariableComboBox.Location = new System.Drawing.Point(163, 104);
            this.UpdateRowCountVariableComboBox.Name = "UpdateRowCountVariableComboBox";
            this.UpdateRowCountVariableComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.UpdateRowCountVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.UpdateRowCountVariableComboBox.Size = new System.Drawing.Size(665, 20);
            this.UpdateRowCountVariableComboBox.TabIndex = 24;
            this.UpdateRowCountVariableComboBox.Tag = "Select the name of the variable that will be updated with the number of rows upda" +
    "ted in the destination table";
            this.UpdateRowCountVariableComboBox.SelectedIndexChanged += new System.EventHandler(this.UpdateRowCountVariableComboBox_SelectedIndexChanged);
            // 
            // InsertRowCountVariableComboBox
            // 
            this.InsertRowCountVariableComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.InsertRowCountVariableComboBox.Location = new System.Drawing.Point(163, 77);
            this.InsertRowCountVariableComboBox.Name = "InsertRowCountVariableComboBox";
            this.InsertRowCountVariableComboBox.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.InsertRowCountVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
            this.InsertRowCountVariableComboBox.Size = new System.Drawing.Size(665, 20);
            this.InsertRowCountVariableComboBox.TabIndex = 23;
            this.InsertRowCountVariableComboBox.Tag = "Select the name of the variable that will be updated with the number of rows inse" +
    "rted into the destination table";
            this.InsertRowCountVariableComboBox.SelectedIndexChanged += new System.EventHandler(this.InsertRowCountVariableComboBox_SelectedIndexChanged);
            // 
            // Label7
            // 
            this.Label7.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Label7.Enabled = false;
            this.Label7.ForeColor = System.Drawing.Color.Gray;
            this.Label7.Location = new System.Drawing.Point(20, 176);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(811, 42);
            this.Label7.TabIndex = 17;
            this.Label7.Tag = "";
            this.Label7.Text = resources.GetString("Label7.Text");
            // 
            // CommitTransactionCheckbox
            // 
            this.CommitTransactionCheckbox.Location = new System.Drawing.Point(161, 155);
            this.CommitTransactionCheckbox.Name = "CommitTransactionCheckbox";
            this.CommitTransactionCheckbox.Properties.Caption = "";
            this.CommitTransactionCheckbox.Size = new System.Drawing.Size(75, 18);
            this.CommitTransactionCheckbox.TabIndex = 16;
            this.CommitTransactionCheckbox.CheckedChanged += new System.EventHandler(this.CommitTransactionCheckbox_CheckedChanged);
            this.CommitTransactionCheckbox.EditValueChanging += new DevExpress.XtraEditors.Controls.ChangingEventHandler(this.CommitTransactionCheckbox_EditValueChanging);
            // 
            // Label6
            // 
            this.Label6.AutoSize = true;
            this.Label6.Location = new System.Drawing.Point(8, 157);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(147, 13);
            this.Label6.TabIndex = 15;
            this.Label6.Tag = "";
            this.Label6.Text = "Turn off internal transaction?";
            // 
            // LabelControl6
            // 
            this.LabelControl6.Appearance.ForeColor = System.Drawing.Color.Gray;
            this.LabelControl6.Appearance.Options.UseForeColor = true;
            this.LabelControl6.Location = new System.Drawing.Point(23, 131);
            this.LabelControl6.Name = "LabelControl6";
            this.LabelControl6.Size = new System.Drawing.Size(284, 13);
            this.LabelControl6.TabIndex = 14;
            this.LabelControl6.Text = "Can only be used if \"Bulk Update\" is not the update method";
            // 
            // LabelControl1
            // 
            this.LabelControl1.Location = new System.Drawing.Point(11, 28);
            this.LabelControl1.Name = "LabelControl1";
            this.LabelControl1.Size = new System.Drawing.Size(92, 13);
            this.LabelControl1.TabIndex = 6;
            this.LabelControl1.Text = "Command Timeout:";
            // 
            // LabelControl2
            // 
            this.LabelControl2.Location = new System.Drawing.Point(206, 28);
            this.LabelControl2.Name = "LabelControl2";
            this.LabelControl2.Size = new System.Drawing.Size(105, 13);
            this.LabelControl2.TabIndex = 13;
            this.LabelControl2.Text = "Seconds (0 = Infinite)";
            // 
            // Label4
            // 
            this.Label4.AutoSize = true;
            this.Label4.Location = new System.Drawing.Point(8, 107);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(143, 13);
            this.Label4.TabIndex = 6;
            this.Label4.Tag = "Select the variable that will contain the number of rows affected by the update";
            this.Label4.Text = "Update Row Count Variable:";
            // 
            // CommandTimeoutTextbox
            // 
            this.CommandTimeoutTextbox.Location = new System.Drawing.Point(163, 25);
            this.CommandTimeoutTextbox.Name = "CommandTimeoutTextbox";
            this.CommandTimeoutTextbox.Properties.Mask.EditMask = "\\d+";
            this.CommandTimeoutTextbox.Properties.MaxLength = 7;
            this.CommandTimeoutTextbox.Size = new System.Drawing.Size(37, 20);
            this.CommandTimeoutTextbox.TabIndex = 7;
            this.CommandTimeoutTextbox.Tag = "Enter the command timeout";
            this.CommandTimeoutTextbox.Validating += new System.ComponentModel.CancelEventHandler(this.CommandTimeoutTextbox_Validating);
            // 
            // Label2
            // 
            this.Label2.AutoSize = true;
            this.Label2.Location = new System.Drawing.Point(8, 80);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(137, 13);
            this.Label2.TabIndex = 4;
            this.Label2.Tag = "Select the variable that will contain the number of rows affected by the insert";
            this.Label2.Text = "Insert Row Count Variable:";
            // 
            // RowFlagTabPage
            // 
            this.RowFlagTabPage.Controls.Add(this.GroupControl5);
            this.RowFlagTabPage.Name = "RowFlagTabPage";
            this.RowFlagTabPage.PageVisible = false;
            this.RowFlagTabPage.Size = new System.Drawing.Size(833, 456);
            this.RowFlagTabPage.Text = "Row Flag Column Settings";
            // 
            // GroupControl5
            // 
            this.GroupControl5.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.GroupControl5.AppearanceCaption.Options.UseFont = true;
            this.GroupControl5.Controls.Add(this.RejectValueForRowFlagTextbox);
            this.GroupControl5.Controls.Add(this.LabelControl15);
            this.GroupControl5.Controls.Add(this.UpdateValueForRowFlagTextbox);
            this.GroupControl5.Controls.Add(this.LabelControl14);
            this.GroupControl5.Controls.Add(this.DeleteValueForRowFlagTextbox);
            this.GroupControl5.Controls.Add(this.LabelControl13);
            this.GroupControl5.Controls.Add(this.InsertValueForRowFlagTextbox);
            this.GroupControl5.Controls.Add(this.LabelControl3);
            this.GroupControl5.Controls.Add(this.LabelControl12);
            this.GroupControl5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl5.Location = new System.Drawing.Point(0, 0);
            this.GroupControl5.Name = "GroupControl5";
            this.GroupControl5.Size = new System.Drawing.Size(833, 456);
            this.GroupControl5.TabIndex = 20;
            this.GroupControl5.Text = "Row Flag Column Settings";
            // 
            // RejectValueForRowFlagTextbox
            // 
            this.RejectValueForRowFlagTextbox.Location = new System.Drawing.Point(257, 86);
            this.RejectValueForRowFlagTextbox.Name = "RejectValueForRowFlagTextbox";
            this.RejectValueForRowFlagTextbox.Size = new System.Drawing.Size(100, 21);
            this.RejectValueForRowFlagTextbox.TabIndex = 8;
            // 
            // LabelControl15
            // 
            this.LabelControl15.Location = new System.Drawing.Point(187, 89);
            this.LabelControl15.Name = "LabelControl15";
            this.LabelControl15.Size = new System.Drawing.Size(64, 13);
            this.LabelControl15.TabIndex = 7;
            this.LabelControl15.Text = "Reject Value:";
            // 
            // UpdateValueForRowFlagTextbox
            // 
            this.UpdateValueForRowFlagTextbox.Location = new System.Drawing.Point(257, 59);
            this.UpdateValueForRowFlagTextbox.Name = "UpdateValueForRowFlagTextbox";
            this.UpdateValueForRowFlagTextbox.Size = new System.Drawing.Size(100, 21);
            this.UpdateValueForRowFlagTextbox.TabIndex = 6;
            // 
            // LabelControl14
            // 
            this.LabelControl14.Location = new System.Drawing.Point(183, 62);
            this.LabelControl14.Name = "LabelControl14";
            this.LabelControl14.Size = new System.Drawing.Size(68, 13);
            this.LabelControl14.TabIndex = 5;
            this.LabelControl14.Text = "Update Value:";
            // 
            // DeleteValueForRowFlagTextbox
            // 
            this.DeleteValueForRowFlagTextbox.Location = new System.Drawing.Point(74, 86);
            this.DeleteValueForRowFlagTextbox.Name = "DeleteValueForRowFlagTextbox";
            this.DeleteValueForRowFlagTextbox.Size = new System.Drawing.Size(100, 21);
            this.DeleteValueForRowFlagTextbox.TabIndex = 4;
            // 
            // LabelControl13
            // 
            this.LabelControl13.Location = new System.Drawing.Point(4, 89);
            this.LabelControl13.Name = "LabelControl13";
            this.LabelControl13.Size = new System.Drawing.Size(64, 13);
            this.LabelControl13.TabIndex = 3;
            this.LabelControl13.Text = "Delete Value:";
            // 
            // InsertValueForRowFlagTextbox
            // 
            this.InsertValueForRowFlagTextbox.Location = new System.Drawing.Point(74, 59);
            this.InsertValueForRowFlagTextbox.Name = "InsertValueForRowFlagTextbox";
            this.InsertValueForRowFlagTextbox.Size = new System.Drawing.Size(100, 21);
            this.InsertValueForRowFlagTextbox.TabIndex = 2;
            // 
            // LabelControl3
            // 
            this.LabelControl3.Location = new System.Drawing.Point(6, 62);
            this.LabelControl3.Name = "LabelControl3";
            this.LabelControl3.Size = new System.Drawing.Size(62, 13);
            this.LabelControl3.TabIndex = 1;
            this.LabelControl3.Text = "Insert Value:";
            // 
            // LabelControl12
            // 
            this.LabelControl12.Appearance.Options.UseTextOptions = true;
            this.LabelControl12.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.LabelControl12.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.LabelControl12.Location = new System.Drawing.Point(6, 26);
            this.LabelControl12.Name = "LabelControl12";
            this.LabelControl12.Size = new System.Drawing.Size(632, 28);
            this.LabelControl12.TabIndex = 0;
            this.LabelControl12.Text = "Enter each value below that represents each flag setting.";
            // 
            // ScriptsTabPage
            // 
            this.ScriptsTabPage.Controls.Add(this.splitContainerControl1);
            this.ScriptsTabPage.Margin = new System.Windows.Forms.Padding(2);
            this.ScriptsTabPage.Name = "ScriptsTabPage";
            this.ScriptsTabPage.Size = new System.Drawing.Size(833, 456);
            this.ScriptsTabPage.Text = "Scripts";
            // 
            // splitContainerControl1
            // 
            this.splitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerControl1.Horizontal = false;
            this.splitContainerControl1.Location = new System.Drawing.Point(0, 0);
            this.splitContainerControl1.Name = "splitContainerControl1";
            // 
            // splitContainerControl1.Panel1
            // 
            this.splitContainerControl1.Panel1.Controls.Add(this.GroupControl7);
            this.splitContainerControl1.Panel1.Text = "Panel1";
            // 
            // splitContainerControl1.Panel2
            // 
            this.splitContainerControl1.Panel2.Controls.Add(this.GroupControl8);
            this.splitContainerControl1.Panel2.Text = "Panel2";
            this.splitContainerControl1.Size = new System.Drawing.Size(833, 456);
            this.splitContainerControl1.SplitterPosition = 224;
            this.splitContainerControl1.TabIndex = 6;
            this.splitContainerControl1.Text = "splitContainerControl1";
            // 
            // GroupControl7
            // 
            this.GroupControl7.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl7.AppearanceCaption.Options.UseFont = true;
            this.GroupControl7.Controls.Add(this.BeforeScriptDisabledLabel);
            this.GroupControl7.Controls.Add(this.BeforeScriptPanel);
            this.GroupControl7.Controls.Add(this.BeforeScriptBottomPanel);
            this.GroupControl7.Controls.Add(this.BeforeScriptTopPanel);
            this.GroupControl7.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl7.Location = new System.Drawing.Point(0, 0);
            this.GroupControl7.Name = "GroupControl7";
            this.GroupControl7.Size = new System.Drawing.Size(833, 224);
            this.GroupControl7.TabIndex = 3;
            this.GroupControl7.Text = "Before Script";
            // 
            // BeforeScriptDisabledLabel
            // 
            this.BeforeScriptDisabledLabel.AllowHtmlString = true;
            this.BeforeScriptDisabledLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.BeforeScriptDisabledLabel.Appearance.Options.UseFont = true;
            this.BeforeScriptDisabledLabel.Appearance.Options.UseTextOptions = true;
            this.BeforeScriptDisabledLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.BeforeScriptDisabledLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.BeforeScriptDisabledLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.BeforeScriptDisabledLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BeforeScriptDisabledLabel.Location = new System.Drawing.Point(2, 52);
            this.BeforeScriptDisabledLabel.Name = "BeforeScriptDisabledLabel";
            this.BeforeScriptDisabledLabel.Padding = new System.Windows.Forms.Padding(5);
            this.BeforeScriptDisabledLabel.Size = new System.Drawing.Size(829, 146);
            this.BeforeScriptDisabledLabel.TabIndex = 25;
            this.BeforeScriptDisabledLabel.Text = "To use the scripts, go to the Advanced Tab and check the \"Turn Off Internal Transa" +
    "ctions\" checkbox.";
            // 
            // BeforeScriptPanel
            // 
            this.BeforeScriptPanel.Controls.Add(this.BeforeScriptTextbox);
            this.BeforeScriptPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BeforeScriptPanel.Location = new System.Drawing.Point(2, 52);
            this.BeforeScriptPanel.Name = "BeforeScriptPanel";
            this.BeforeScriptPanel.Size = new System.Drawing.Size(829, 146);
            this.BeforeScriptPanel.TabIndex = 28;
            // 
            // BeforeScriptTextbox
            // 
            this.BeforeScriptTextbox.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight;
            this.BeforeScriptTextbox.AutoListPosition = null;
            this.BeforeScriptTextbox.AutoListSelectedText = "a123";
            this.BeforeScriptTextbox.AutoListVisible = false;
            this.BeforeScriptTextbox.BackColor = System.Drawing.Color.White;
            this.BeforeScriptTextbox.BorderStyle = Alsing.Windows.Forms.BorderStyle.NoBorder;
            this.BeforeScriptTextbox.CopyAsRTF = false;
            this.BeforeScriptTextbox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BeforeScriptTextbox.Document = this.BeforeScriptDocument;
            this.BeforeScriptTextbox.FontName = "Courier new";
            this.BeforeScriptTextbox.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.BeforeScriptTextbox.InfoTipCount = 1;
            this.BeforeScriptTextbox.InfoTipPosition = null;
            this.BeforeScriptTextbox.InfoTipSelectedIndex = 1;
            this.BeforeScriptTextbox.InfoTipVisible = false;
            this.BeforeScriptTextbox.Location = new System.Drawing.Point(0, 0);
            this.BeforeScriptTextbox.LockCursorUpdate = false;
            this.BeforeScriptTextbox.Name = "BeforeScriptTextbox";
            this.BeforeScriptTextbox.ShowScopeIndicator = false;
            this.BeforeScriptTextbox.Size = new System.Drawing.Size(829, 146);
            this.BeforeScriptTextbox.SmoothScroll = false;
            this.BeforeScriptTextbox.SplitviewH = -4;
            this.BeforeScriptTextbox.SplitviewV = -4;
            this.BeforeScriptTextbox.TabGuideColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(233)))), ((int)(((byte)(233)))));
            this.BeforeScriptTextbox.TabIndex = 1;
            this.BeforeScriptTextbox.Text = "SyntaxBoxControl1";
            this.BeforeScriptTextbox.WhitespaceColor = System.Drawing.SystemColors.ControlDark;
            // 
            // BeforeScriptDocument
            // 
            this.BeforeScriptDocument.Lines = new string[] {
        ""};
            this.BeforeScriptDocument.MaxUndoBufferSize = 1000;
            this.BeforeScriptDocument.Modified = false;
            this.BeforeScriptDocument.UndoStep = 0;
            // 
            // BeforeScriptBottomPanel
            // 
            this.BeforeScriptBottomPanel.Controls.Add(this.FailBeforeScriptCheckbox);
            this.BeforeScriptBottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.BeforeScriptBottomPanel.Location = new System.Drawing.Point(2, 198);
            this.BeforeScriptBottomPanel.Name = "BeforeScriptBottomPanel";
            this.BeforeScriptBottomPanel.Size = new System.Drawing.Size(829, 24);
            this.BeforeScriptBottomPanel.TabIndex = 27;
            // 
            // FailBeforeScriptCheckbox
            // 
            this.FailBeforeScriptCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.FailBeforeScriptCheckbox.Location = new System.Drawing.Point(623, 3);
            this.FailBeforeScriptCheckbox.Name = "FailBeforeScriptCheckbox";
            this.FailBeforeScriptCheckbox.Properties.Caption = "Fail Component If Before Script Fails";
            this.FailBeforeScriptCheckbox.Size = new System.Drawing.Size(203, 18);
            this.FailBeforeScriptCheckbox.TabIndex = 0;
            // 
            // BeforeScriptTopPanel
            // 
            this.BeforeScriptTopPanel.Controls.Add(this.labelControl20);
            this.BeforeScriptTopPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.BeforeScriptTopPanel.Location = new System.Drawing.Point(2, 22);
            this.BeforeScriptTopPanel.Name = "BeforeScriptTopPanel";
            this.BeforeScriptTopPanel.Size = new System.Drawing.Size(829, 30);
            this.BeforeScriptTopPanel.TabIndex = 26;
            // 
            // labelControl20
            // 
            this.labelControl20.AllowHtmlString = true;
            this.labelControl20.Appearance.Options.UseTextOptions = true;
            this.labelControl20.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.labelControl20.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.labelControl20.Location = new System.Drawing.Point(3, 7);
            this.labelControl20.Name = "labelControl20";
            this.labelControl20.Size = new System.Drawing.Size(650, 17);
            this.labelControl20.TabIndex = 3;
            this.labelControl20.Text = "Use to define a SQL script to execute before each buffer of data is sent to the " +
    "destination";
            // 
            // GroupControl8
            // 
            this.GroupControl8.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.GroupControl8.AppearanceCaption.Options.UseFont = true;
            this.GroupControl8.Controls.Add(this.AfterScriptDisabledLabel);
            this.GroupControl8.Controls.Add(this.AfterScriptPanel);
            this.GroupControl8.Controls.Add(this.AfterScriptBottomPanel);
            this.GroupControl8.Controls.Add(this.AfterScriptTopPanel);
            this.GroupControl8.Dock = System.Windows.Forms.DockStyle.Fill;
            this.GroupControl8.Location = new System.Drawing.Point(0, 0);
            this.GroupControl8.Name = "GroupControl8";
            this.GroupControl8.Size = new System.Drawing.Size(833, 226);
            this.GroupControl8.TabIndex = 4;
            this.GroupControl8.Text = "After Script";
            // 
            // AfterScriptDisabledLabel
            // 
            this.AfterScriptDisabledLabel.AllowHtmlString = true;
            this.AfterScriptDisabledLabel.Appearance.Font = new System.Drawing.Font("Tahoma", 15.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.AfterScriptDisabledLabel.Appearance.Options.UseFont = true;
            this.AfterScriptDisabledLabel.Appearance.Options.UseTextOptions = true;
            this.AfterScriptDisabledLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            this.AfterScriptDisabledLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.AfterScriptDisabledLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.AfterScriptDisabledLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AfterScriptDisabledLabel.Location = new System.Drawing.Point(2, 52);
            this.AfterScriptDisabledLabel.Name = "AfterScriptDisabledLabel";
            this.AfterScriptDisabledLabel.Padding = new System.Windows.Forms.Padding(5);
            this.AfterScriptDisabledLabel.Size = new System.Drawing.Size(829, 146);
            this.AfterScriptDisabledLabel.TabIndex = 26;
            this.AfterScriptDisabledLabel.Text = "To use the scripts, go to the Advanced Tab and check the \"Turn Off Internal Transa" +
    "ctions\" checkbox.";
            // 
            // AfterScriptPanel
            // 
            this.AfterScriptPanel.Controls.Add(this.AfterScriptTextBox);
            this.AfterScriptPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AfterScriptPanel.Location = new System.Drawing.Point(2, 52);
            this.AfterScriptPanel.Name = "AfterScriptPanel";
            this.AfterScriptPanel.Size = new System.Drawing.Size(829, 146);
            this.AfterScriptPanel.TabIndex = 29;
            // 
            // AfterScriptTextBox
            // 
            this.AfterScriptTextBox.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight;
            this.AfterScriptTextBox.AutoListPosition = null;
            this.AfterScriptTextBox.AutoListSelectedText = "a123";
            this.AfterScriptTextBox.AutoListVisible = false;
            this.AfterScriptTextBox.BackColor = System.Drawing.Color.White;
            this.AfterScriptTextBox.BorderStyle = Alsing.Windows.Forms.BorderStyle.NoBorder;
            this.AfterScriptTextBox.CopyAsRTF = false;
            this.AfterScriptTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.AfterScriptTextBox.Document = this.AfterScriptDocument;
            this.AfterScriptTextBox.FontName = "Courier new";
            this.AfterScriptTextBox.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.AfterScriptTextBox.InfoTipCount = 1;
            this.AfterScriptTextBox.InfoTipPosition = null;
            this.AfterScriptTextBox.InfoTipSelectedIndex = 1;
            this.AfterScriptTextBox.InfoTipVisible = false;
            this.AfterScriptTextBox.Location = new System.Drawing.Point(0, 0);
            this.AfterScriptTextBox.LockCursorUpdate = false;
            this.AfterScriptTextBox.Name = "AfterScriptTextBox";
            this.AfterScriptTextBox.ShowScopeIndicator = false;
            this.AfterScriptTextBox.Size = new System.Drawing.Size(829, 146);
            this.AfterScriptTextBox.SmoothScroll = false;
            this.AfterScriptTextBox.SplitviewH = -4;
            this.AfterScriptTextBox.SplitviewV = -4;
            this.AfterScriptTextBox.TabGuideColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(233)))), ((int)(((byte)(233)))));
            this.AfterScriptTextBox.TabIndex = 1;
            this.AfterScriptTextBox.Text = "SyntaxBoxControl2";
            this.AfterScriptTextBox.WhitespaceColor = System.Drawing.SystemColors.ControlDark;
            // 
            // AfterScriptDocument
            // 
            this.AfterScriptDocument.Lines = new string[] {
        ""};
            this.AfterScriptDocument.MaxUndoBufferSize = 1000;
            this.AfterScriptDocument.Modified = false;
            this.AfterScriptDocument.UndoStep = 0;
            // 
            // AfterScriptBottomPanel
            // 
            this.AfterScriptBottomPanel.Controls.Add(this.FailAfterScriptCheckbox);
            this.AfterScriptBottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.AfterScriptBottomPanel.Location = new System.Drawing.Point(2, 198);
            this.AfterScriptBottomPanel.Name = "AfterScriptBottomPanel";
            this.AfterScriptBottomPanel.Size = new System.Drawing.Size(829, 26);
            this.AfterScriptBottomPanel.TabIndex = 28;
            // 
            // FailAfterScriptCheckbox
            // 
            this.FailAfterScriptCheckbox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.FailAfterScriptCheckbox.Location = new System.Drawing.Point(633, 5);
            this.FailAfterScriptCheckbox.Name = "FailAfterScriptCheckbox";
            this.FailAfterScriptCheckbox.Properties.Caption = "Fail Component If After Script Fails";
            this.FailAfterScriptCheckbox.Size = new System.Drawing.Size(203, 18);
            this.FailAfterScriptCheckbox.TabIndex = 0;
            // 
            // AfterScriptTopPanel
            // 
            this.AfterScriptTopPanel.Controls.Add(this.LabelControl19);
            this.AfterScriptTopPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.AfterScriptTopPanel.Location = new System.Drawing.Point(2, 22);
            this.AfterScriptTopPanel.Name = "AfterScriptTopPanel";
            this.AfterScriptTopPanel.Size = new System.Drawing.Size(829, 30);
            this.AfterScriptTopPanel.TabIndex = 27;
            // 
            // LabelControl19
            // 
            this.LabelControl19.AllowHtmlString = true;
            this.LabelControl19.Appearance.Options.UseTextOptions = true;
            this.LabelControl19.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap;
            this.LabelControl19.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical;
            this.LabelControl19.Location = new System.Drawing.Point(3, 3);
            this.LabelControl19.Name = "LabelControl19";
            this.LabelControl19.Size = new System.Drawing.Size(650, 24);
            this.LabelControl19.TabIndex = 3;
            this.LabelControl19.Text = "Use to define a SQL script to execute after each buffer of data is sent to the de" +
    "stination";
            // 
            // RefreshMetadataButton
            // 
            this.RefreshMetadataButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.RefreshMetadataButton.Location = new System.Drawing.Point(16, 566);
            this.RefreshMetadataButton.Name = "RefreshMetadataButton";
            this.RefreshMetadataButton.Size = new System.Drawing.Size(166, 23);
            this.RefreshMetadataButton.TabIndex = 24;
            this.RefreshMetadataButton.Text = "&Refresh Metadata";
            this.RefreshMetadataButton.Click += new System.EventHandler(this.RefreshMetadataButton_Click);
            // 
            // btnCancelNew
            // 
            this.btnCancelNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancelNew.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancelNew.Location = new System.Drawing.Point(781, 566);
            this.btnCancelNew.Name = "btnCancelNew";
            this.btnCancelNew.Size = new System.Drawing.Size(75, 23);
            this.btnCancelNew.TabIndex = 24;
            this.btnCancelNew.Text = "&Cancel";
            // 
            // btnSave
            // 
            this.btnSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSave.Location = new System.Drawing.Point(699, 566);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 23;
            this.btnSave.Text = "&OK";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // OracleUpsertForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(868, 669);
            this.Controls.Add(this.RefreshMetadataButton);
            this.Controls.Add(this.btnCancelNew);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.XtraTabControl1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MinimumSize = new System.Drawing.Size(884, 592);
            this.Name = "OracleUpsertForm";
            this.Text = "TF Oracle Upsert Destination";
            this.Load += new System.EventHandler(this.OracleUpsertForm_Load);
            this.Controls.SetChildIndex(this.XtraTabControl1, 0);
            this.Controls.SetChildIndex(this.PanelControl1, 0);
            this.Controls.SetChildIndex(this.btnSave, 0);
            this.Controls.SetChildIndex(this.btnCancelNew, 0);
            this.Controls.SetChildIndex(this.RefreshMetadataButton, 0);
            ((System.ComponentModel.ISupportInitialize)(this.PanelControl1)).EndInit();
            this.PanelControl1.ResumeLayout(false);
            this.PanelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.IconPictureBox)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.XtraTabControl1)).EndInit();
            this.XtraTabControl1.ResumeLayout(false);
            this.GeneralTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl1)).EndInit();
            this.GroupControl1.ResumeLayout(false);
            this.GroupControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationConnectionManagerComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpsertMethodLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationTableNameComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.TableAccessModeLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateActionCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InsertActionCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RowFlagColumnComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.TableVariableComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.MappingsGroup)).EndInit();
            this.MappingsGroup.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GridControl1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.GridView1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InputColumnsLookupEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemComboBox1)).EndInit();
            this.UpdateMethodTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl3)).EndInit();
            this.GroupControl3.ResumeLayout(false);
            this.GroupControl3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PostUpdateColumnComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateMethodGroupBox)).EndInit();
            this.UpdateMethodGroupBox.ResumeLayout(false);
            this.UpdateMethodGroupBox.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateMethodLookupEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateGroupControl)).EndInit();
            this.UpdateGroupControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.SingleColumnPanel)).EndInit();
            this.SingleColumnPanel.ResumeLayout(false);
            this.SingleColumnPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DestinationUpdateMethodColumnComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.SourceUpdateMethodColumnComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.TreeList1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.RepositoryItemCheckEdit1)).EndInit();
            this.DeleteMethodTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl4)).EndInit();
            this.GroupControl4.ResumeLayout(false);
            this.GroupControl4.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DeleteMethodUpdateRowPanel)).EndInit();
            this.DeleteMethodUpdateRowPanel.ResumeLayout(false);
            this.DeleteMethodUpdateRowPanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DeleteMethodColumnValueTextBox.Properties)).EndInit();
            this.AdvancedTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl2)).EndInit();
            this.GroupControl2.ResumeLayout(false);
            this.GroupControl2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.TurnOffTempTableIndexesCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.BulkCopyBatchTextbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.UpdateRowCountVariableComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.InsertRowCountVariableComboBox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.CommitTransactionCheckbox.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.CommandTimeoutTextbox.Properties)).EndInit();
            this.RowFlagTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl5)).EndInit();
            this.GroupControl5.ResumeLayout(false);
            this.GroupControl5.PerformLayout();
            this.ScriptsTabPage.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).EndInit();
            this.splitContainerControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl7)).EndInit();
            this.GroupControl7.ResumeLayout(false);
            this.BeforeScriptPanel.ResumeLayout(false);
            this.BeforeScriptBottomPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.FailBeforeScriptCheckbox.Properties)).EndInit();
            this.BeforeScriptTopPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.GroupControl8)).EndInit();
            this.GroupControl8.ResumeLayout(false);
            this.AfterScriptPanel.ResumeLayout(false);
            this.AfterScriptBottomPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.FailAfterScriptCheckbox.Properties)).EndInit();
            this.AfterScriptTopPanel.ResumeLayout(false);
            this.ResumeLayout(false);

		}
	}
}
