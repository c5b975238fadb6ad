Imports ZENMEFEN.TaskFactory100
Imports ZENMEFEN.TaskFactory.UI
Imports ZENMEFEN.TaskFactory.SyntaxBox.UI
Namespace UpsertDestinationTask.UI
Partial Class UpsertDestinationForm
    Inherits MappedColumnsBaseForm

    Friend WithEvents cboDestinationTableName As System.Windows.Forms.ComboBox
    Friend WithEvents cboDestinationConnectionManager As System.Windows.Forms.ComboBox
    Friend WithEvents lblDestinationTableName As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents cboLvwColumnMappings As System.Windows.Forms.ComboBox
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UpdateRowCountVariableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InsertRowCountVariableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CommandTimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MappingsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents KeyColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents InputColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents DestinationColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemComboBox1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnCancelNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents GeneralTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UpdateMethodTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PostUpdateColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UpdateMethodGroupBox As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UpdateGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SingleColumnPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DestinationUpdateMethodColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SourceUpdateMethodColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeList1 As DevExpress.XtraTreeList.TreeList
    Friend WithEvents UpdateMethodSourceColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents UpdateMethodDestinationColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents UpdateMethodComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DeleteMethodTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DeleteMethodUpdateRowPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DeleteRowUpdateColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DeleteMethodColumnValueTextBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeleteMethodComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents AdvancedTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UseMergeStatementCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CommitTransactionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RowFlagTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RejectValueForRowFlagTextbox As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UpdateValueForRowFlagTextbox As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeleteValueForRowFlagTextbox As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InsertValueForRowFlagTextbox As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TempTableDefinitionTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl6 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents RebuildTempTableDefinitionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TempTableSyntaxBox As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents SyntaxDocument1 As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents UseCustomTempTableCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ScriptsTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents GroupControl7 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BeforeScriptTextbox As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents BeforeScriptDocument As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents FailBeforeScriptCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupControl8 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AfterScriptTextBox As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents AfterScriptDocument As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents FailAfterScriptCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents RefreshMetadataButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmbErrorHandling As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents DmlActionsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InsertActionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents UpdateActionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UpsertMethodCombobox As System.Windows.Forms.ComboBox
    Friend WithEvents chkEnableIdentityInsert As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BeforeScriptTopPanel As System.Windows.Forms.Panel
    Friend WithEvents BeforeScriptBottomPanel As System.Windows.Forms.Panel
    Friend WithEvents BeforeScriptPanel As System.Windows.Forms.Panel
    Friend WithEvents AfterScriptTopPanel As System.Windows.Forms.Panel
    Friend WithEvents AfterScriptBottomPanel As System.Windows.Forms.Panel
    Friend WithEvents AfterScriptPanel As System.Windows.Forms.Panel
    Friend WithEvents RowFlagColumnSourceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RowFlagColumnCombobox As System.Windows.Forms.ComboBox
    Friend WithEvents TableVariableCombobox As System.Windows.Forms.ComboBox
    Friend WithEvents TableAccessModeCombobox As System.Windows.Forms.ComboBox
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpsertDestinationForm))
        Me.cboDestinationTableName = New System.Windows.Forms.ComboBox()
        Me.cboDestinationConnectionManager = New System.Windows.Forms.ComboBox()
        Me.lblDestinationTableName = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.cboLvwColumnMappings = New System.Windows.Forms.ComboBox()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.TableVariableCombobox = New System.Windows.Forms.ComboBox()
        Me.TableAccessModeCombobox = New System.Windows.Forms.ComboBox()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.chkEnableIdentityInsert = New DevExpress.XtraEditors.CheckEdit()
        Me.UpdateActionCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.InsertActionCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.DmlActionsLabel = New DevExpress.XtraEditors.LabelControl()
        Me.UpdateRowCountVariableComboBox = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.InsertRowCountVariableComboBox = New System.Windows.Forms.ComboBox()
        Me.CommandTimeoutTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.MappingsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.KeyColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.InputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.InputColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.DestinationColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemComboBox1 = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.btnCancelNew = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.GeneralTabPage = New DevExpress.XtraTab.XtraTabPage()
        Me.UpdateMethodTabPage = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.PostUpdateColumnComboBox = New System.Windows.Forms.ComboBox()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.UpdateMethodGroupBox = New DevExpress.XtraEditors.GroupControl()
        Me.UpdateGroupControl = New DevExpress.XtraEditors.GroupControl()
        Me.SingleColumnPanel = New DevExpress.XtraEditors.PanelControl()
        Me.DestinationUpdateMethodColumnComboBox = New System.Windows.Forms.ComboBox()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.SourceUpdateMethodColumnComboBox = New System.Windows.Forms.ComboBox()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeList1 = New DevExpress.XtraTreeList.TreeList()
        Me.UpdateMethodSourceColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.UpdateMethodDestinationColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.UpdateMethodComboBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DeleteMethodTabPage = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.DeleteMethodUpdateRowPanel = New DevExpress.XtraEditors.PanelControl()
        Me.DeleteRowUpdateColumnComboBox = New System.Windows.Forms.ComboBox()
        Me.DeleteMethodColumnValueTextBox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.DeleteMethodComboBox = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.AdvancedTabPage = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.RowFlagColumnSourceLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RowFlagColumnCombobox = New System.Windows.Forms.ComboBox()
        Me.UpsertMethodCombobox = New System.Windows.Forms.ComboBox()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.UseMergeStatementCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CommitTransactionCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.RowFlagTabPage = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl5 = New DevExpress.XtraEditors.GroupControl()
        Me.RejectValueForRowFlagTextbox = New System.Windows.Forms.TextBox()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.UpdateValueForRowFlagTextbox = New System.Windows.Forms.TextBox()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.DeleteValueForRowFlagTextbox = New System.Windows.Forms.TextBox()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.InsertValueForRowFlagTextbox = New System.Windows.Forms.TextBox()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.TempTableDefinitionTab = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl6 = New DevExpress.XtraEditors.GroupControl()
        Me.RebuildTempTableDefinitionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.TempTableSyntaxBox = New Alsing.Windows.Forms.SyntaxBoxControl()
        Me.SyntaxDocument1 = New Alsing.SourceCode.SyntaxDocument()
        Me.UseCustomTempTableCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.ScriptsTab = New DevExpress.XtraTab.XtraTabPage()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.GroupControl7 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.BeforeScriptTextbox = New Alsing.Windows.Forms.SyntaxBoxControl()
        Me.BeforeScriptDocument = New Alsing.SourceCode.SyntaxDocument()
        Me.FailBeforeScriptCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupControl8 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl19 = New DevExpress.XtraEditors.LabelControl()
        Me.AfterScriptTextBox = New Alsing.Windows.Forms.SyntaxBoxControl()
        Me.AfterScriptDocument = New Alsing.SourceCode.SyntaxDocument()
        Me.FailAfterScriptCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.RefreshMetadataButton = New DevExpress.XtraEditors.SimpleButton()
        Me.cmbErrorHandling = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BeforeScriptTopPanel = New System.Windows.Forms.Panel()
        Me.BeforeScriptBottomPanel = New System.Windows.Forms.Panel()
        Me.BeforeScriptPanel = New System.Windows.Forms.Panel()
        Me.AfterScriptTopPanel = New System.Windows.Forms.Panel()
        Me.AfterScriptBottomPanel = New System.Windows.Forms.Panel()
        Me.AfterScriptPanel = New System.Windows.Forms.Panel()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.chkEnableIdentityInsert.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpdateActionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InsertActionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommandTimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MappingsGroup.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.GeneralTabPage.SuspendLayout()
        Me.UpdateMethodTabPage.SuspendLayout()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.UpdateMethodGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UpdateMethodGroupBox.SuspendLayout()
        CType(Me.UpdateGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UpdateGroupControl.SuspendLayout()
        CType(Me.SingleColumnPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SingleColumnPanel.SuspendLayout()
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DeleteMethodTabPage.SuspendLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.DeleteMethodUpdateRowPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DeleteMethodUpdateRowPanel.SuspendLayout()
        CType(Me.DeleteMethodColumnValueTextBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvancedTabPage.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.UseMergeStatementCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CommitTransactionCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RowFlagTabPage.SuspendLayout()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl5.SuspendLayout()
        Me.TempTableDefinitionTab.SuspendLayout()
        CType(Me.GroupControl6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl6.SuspendLayout()
        CType(Me.UseCustomTempTableCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ScriptsTab.SuspendLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.GroupControl7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl7.SuspendLayout()
        CType(Me.FailBeforeScriptCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl8.SuspendLayout()
        CType(Me.FailAfterScriptCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BeforeScriptTopPanel.SuspendLayout()
        Me.BeforeScriptBottomPanel.SuspendLayout()
        Me.BeforeScriptPanel.SuspendLayout()
        Me.AfterScriptTopPanel.SuspendLayout()
        Me.AfterScriptBottomPanel.SuspendLayout()
        Me.AfterScriptPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.PanelControl1.Size = New System.Drawing.Size(697, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        Me.TaskNameLabel.Margin = New System.Windows.Forms.Padding(6)
        '
        'TaskDescriptionLabel
        '
        Me.TaskDescriptionLabel.Margin = New System.Windows.Forms.Padding(6)
        Me.TaskDescriptionLabel.Size = New System.Drawing.Size(0, 13)
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 588)
        Me.HelpPanel.Margin = New System.Windows.Forms.Padding(4)
        Me.HelpPanel.Size = New System.Drawing.Size(697, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(647, 5)
        Me.IconPictureBox.Margin = New System.Windows.Forms.Padding(4)
        Me.IconPictureBox.Size = New System.Drawing.Size(33, 34)
        '
        'cboDestinationTableName
        '
        Me.cboDestinationTableName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDestinationTableName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDestinationTableName.FormattingEnabled = True
        Me.cboDestinationTableName.Location = New System.Drawing.Point(183, 79)
        Me.cboDestinationTableName.Name = "cboDestinationTableName"
        Me.cboDestinationTableName.Size = New System.Drawing.Size(335, 21)
        Me.cboDestinationTableName.TabIndex = 3
        Me.cboDestinationTableName.Tag = "Select the name of the table that the transform will upsert data into."
        '
        'cboDestinationConnectionManager
        '
        Me.cboDestinationConnectionManager.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboDestinationConnectionManager.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDestinationConnectionManager.FormattingEnabled = True
        Me.cboDestinationConnectionManager.Location = New System.Drawing.Point(183, 25)
        Me.cboDestinationConnectionManager.Name = "cboDestinationConnectionManager"
        Me.cboDestinationConnectionManager.Size = New System.Drawing.Size(466, 21)
        Me.cboDestinationConnectionManager.TabIndex = 2
        Me.cboDestinationConnectionManager.Tag = "Select the connection manager for the destination server. The connection manager must be pointing to a SQL Server 2005 or above server."
        '
        'lblDestinationTableName
        '
        Me.lblDestinationTableName.AutoSize = True
        Me.lblDestinationTableName.Location = New System.Drawing.Point(12, 82)
        Me.lblDestinationTableName.Name = "lblDestinationTableName"
        Me.lblDestinationTableName.Size = New System.Drawing.Size(124, 13)
        Me.lblDestinationTableName.TabIndex = 1
        Me.lblDestinationTableName.Tag = "Select the name of the table that the transform will upsert data into."
        Me.lblDestinationTableName.Text = "Destination Table Name:"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 26)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(167, 13)
        Me.label1.TabIndex = 0
        Me.label1.Tag = "Select the connection manager for the destination server. The connection manager must be pointing to a SQL Server 2005 or above server."
        Me.label1.Text = "Destination Connection Manager:"
        '
        'cboLvwColumnMappings
        '
        Me.cboLvwColumnMappings.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLvwColumnMappings.FormattingEnabled = True
        Me.cboLvwColumnMappings.Location = New System.Drawing.Point(382, 511)
        Me.cboLvwColumnMappings.Name = "cboLvwColumnMappings"
        Me.cboLvwColumnMappings.Size = New System.Drawing.Size(121, 21)
        Me.cboLvwColumnMappings.TabIndex = 2
        Me.cboLvwColumnMappings.Visible = False
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.TableVariableCombobox)
        Me.GroupControl1.Controls.Add(Me.TableAccessModeCombobox)
        Me.GroupControl1.Controls.Add(Me.LabelControl16)
        Me.GroupControl1.Controls.Add(Me.chkEnableIdentityInsert)
        Me.GroupControl1.Controls.Add(Me.UpdateActionCheckbox)
        Me.GroupControl1.Controls.Add(Me.InsertActionCheckbox)
        Me.GroupControl1.Controls.Add(Me.DmlActionsLabel)
        Me.GroupControl1.Controls.Add(Me.cboDestinationConnectionManager)
        Me.GroupControl1.Controls.Add(Me.label1)
        Me.GroupControl1.Controls.Add(Me.cboDestinationTableName)
        Me.GroupControl1.Controls.Add(Me.lblDestinationTableName)
        Me.GroupControl1.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(654, 132)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Destination Information"
        '
        'TableVariableCombobox
        '
        Me.TableVariableCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableVariableCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TableVariableCombobox.FormattingEnabled = True
        Me.TableVariableCombobox.Location = New System.Drawing.Point(183, 79)
        Me.TableVariableCombobox.Name = "TableVariableCombobox"
        Me.TableVariableCombobox.Size = New System.Drawing.Size(335, 21)
        Me.TableVariableCombobox.TabIndex = 15
        Me.TableVariableCombobox.Tag = "Select the name of the table that the transform will upsert data into."
        Me.TableVariableCombobox.Visible = False
        '
        'TableAccessModeCombobox
        '
        Me.TableAccessModeCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableAccessModeCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TableAccessModeCombobox.FormattingEnabled = True
        Me.TableAccessModeCombobox.Location = New System.Drawing.Point(183, 52)
        Me.TableAccessModeCombobox.Name = "TableAccessModeCombobox"
        Me.TableAccessModeCombobox.Size = New System.Drawing.Size(466, 21)
        Me.TableAccessModeCombobox.TabIndex = 14
        Me.TableAccessModeCombobox.Tag = "Select the name of the table that the transform will upsert data into."
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(15, 55)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl16.TabIndex = 13
        Me.LabelControl16.Text = "Table Access Mode:"
        '
        'chkEnableIdentityInsert
        '
        Me.chkEnableIdentityInsert.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.chkEnableIdentityInsert.EditValue = True
        Me.chkEnableIdentityInsert.Enabled = False
        Me.chkEnableIdentityInsert.Location = New System.Drawing.Point(524, 80)
        Me.chkEnableIdentityInsert.Name = "chkEnableIdentityInsert"
        Me.chkEnableIdentityInsert.Properties.Caption = "Enable Identity Insert"
        Me.chkEnableIdentityInsert.Size = New System.Drawing.Size(125, 18)
        Me.chkEnableIdentityInsert.TabIndex = 8
        Me.chkEnableIdentityInsert.Tag = "Select this option to enable identity inserts on the destination table. This needs to be checked if the source contains data that will be inserted into an identity column."
        '
        'UpdateActionCheckbox
        '
        Me.UpdateActionCheckbox.EditValue = True
        Me.UpdateActionCheckbox.Enabled = False
        Me.UpdateActionCheckbox.Location = New System.Drawing.Point(242, 106)
        Me.UpdateActionCheckbox.Name = "UpdateActionCheckbox"
        Me.UpdateActionCheckbox.Properties.Caption = "Update"
        Me.UpdateActionCheckbox.Size = New System.Drawing.Size(55, 18)
        Me.UpdateActionCheckbox.TabIndex = 7
        Me.UpdateActionCheckbox.Tag = "Check this option if updates will be part of the upsert destination process"
        '
        'InsertActionCheckbox
        '
        Me.InsertActionCheckbox.EditValue = True
        Me.InsertActionCheckbox.Enabled = False
        Me.InsertActionCheckbox.Location = New System.Drawing.Point(181, 106)
        Me.InsertActionCheckbox.Name = "InsertActionCheckbox"
        Me.InsertActionCheckbox.Properties.Caption = "Insert"
        Me.InsertActionCheckbox.Size = New System.Drawing.Size(55, 18)
        Me.InsertActionCheckbox.TabIndex = 5
        Me.InsertActionCheckbox.Tag = "Check this option if inserts will be part of the upsert destination process"
        '
        'DmlActionsLabel
        '
        Me.DmlActionsLabel.Location = New System.Drawing.Point(15, 109)
        Me.DmlActionsLabel.Name = "DmlActionsLabel"
        Me.DmlActionsLabel.Size = New System.Drawing.Size(119, 13)
        Me.DmlActionsLabel.TabIndex = 4
        Me.DmlActionsLabel.Text = "Destination DML Actions:"
        '
        'UpdateRowCountVariableComboBox
        '
        Me.UpdateRowCountVariableComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpdateRowCountVariableComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UpdateRowCountVariableComboBox.Enabled = False
        Me.UpdateRowCountVariableComboBox.FormattingEnabled = True
        Me.UpdateRowCountVariableComboBox.Location = New System.Drawing.Point(163, 78)
        Me.UpdateRowCountVariableComboBox.Name = "UpdateRowCountVariableComboBox"
        Me.UpdateRowCountVariableComboBox.Size = New System.Drawing.Size(492, 21)
        Me.UpdateRowCountVariableComboBox.TabIndex = 7
        Me.UpdateRowCountVariableComboBox.Tag = "Select the name of the variable that will be updated with the number of rows updated in the destination table"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 81)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(143, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Tag = "Select the variable that will contain the number of rows affected by the update"
        Me.Label4.Text = "Update Row Count Variable:"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(206, 28)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(105, 13)
        Me.LabelControl2.TabIndex = 13
        Me.LabelControl2.Text = "Seconds (0 = Infinite)"
        '
        'InsertRowCountVariableComboBox
        '
        Me.InsertRowCountVariableComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InsertRowCountVariableComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.InsertRowCountVariableComboBox.FormattingEnabled = True
        Me.InsertRowCountVariableComboBox.Location = New System.Drawing.Point(163, 51)
        Me.InsertRowCountVariableComboBox.Name = "InsertRowCountVariableComboBox"
        Me.InsertRowCountVariableComboBox.Size = New System.Drawing.Size(492, 21)
        Me.InsertRowCountVariableComboBox.TabIndex = 5
        Me.InsertRowCountVariableComboBox.Tag = "Select the name of the variable that will be updated with the number of rows inserted into the destination table"
        '
        'CommandTimeoutTextbox
        '
        Me.CommandTimeoutTextbox.Location = New System.Drawing.Point(163, 25)
        Me.CommandTimeoutTextbox.Name = "CommandTimeoutTextbox"
        Me.CommandTimeoutTextbox.Properties.Mask.EditMask = "\d+"
        Me.CommandTimeoutTextbox.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.CommandTimeoutTextbox.Size = New System.Drawing.Size(37, 20)
        Me.CommandTimeoutTextbox.TabIndex = 7
        Me.CommandTimeoutTextbox.Tag = "Enter the command timeout"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 54)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(137, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Tag = "Select the variable that will contain the number of rows affected by the insert"
        Me.Label2.Text = "Insert Row Count Variable:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(11, 28)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(92, 13)
        Me.LabelControl1.TabIndex = 6
        Me.LabelControl1.Text = "Command Timeout:"
        '
        'MappingsGroup
        '
        Me.MappingsGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MappingsGroup.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.MappingsGroup.AppearanceCaption.Options.UseFont = True
        Me.MappingsGroup.Controls.Add(Me.GridControl1)
        Me.MappingsGroup.Location = New System.Drawing.Point(3, 141)
        Me.MappingsGroup.Name = "MappingsGroup"
        Me.MappingsGroup.Size = New System.Drawing.Size(655, 285)
        Me.MappingsGroup.TabIndex = 1
        Me.MappingsGroup.Tag = "Map the columns from the source to the columns in the destination."
        Me.MappingsGroup.Text = "Column Mappings"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit2, Me.RepositoryItemComboBox1, Me.InputColumnsLookupEdit})
        Me.GridControl1.Size = New System.Drawing.Size(651, 261)
        Me.GridControl1.TabIndex = 22
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.KeyColumn, Me.InputColumn, Me.DestinationColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsFilter.AllowFilterEditor = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'KeyColumn
        '
        Me.KeyColumn.Caption = "Key"
        Me.KeyColumn.ColumnEdit = Me.RepositoryItemCheckEdit2
        Me.KeyColumn.FieldName = "IsKey"
        Me.KeyColumn.Name = "KeyColumn"
        Me.KeyColumn.Visible = True
        Me.KeyColumn.VisibleIndex = 0
        Me.KeyColumn.Width = 25
        '
        'RepositoryItemCheckEdit2
        '
        Me.RepositoryItemCheckEdit2.AutoHeight = False
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        '
        'InputColumn
        '
        Me.InputColumn.Caption = "Input Column"
        Me.InputColumn.ColumnEdit = Me.InputColumnsLookupEdit
        Me.InputColumn.FieldName = "InputColumnID"
        Me.InputColumn.Name = "InputColumn"
        Me.InputColumn.Visible = True
        Me.InputColumn.VisibleIndex = 1
        '
        'InputColumnsLookupEdit
        '
        Me.InputColumnsLookupEdit.AutoHeight = False
        Me.InputColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit"
        Me.InputColumnsLookupEdit.NullText = ""
        '
        'DestinationColumn
        '
        Me.DestinationColumn.Caption = "Destination Column"
        Me.DestinationColumn.FieldName = "DestinationColumn"
        Me.DestinationColumn.Name = "DestinationColumn"
        Me.DestinationColumn.OptionsColumn.AllowEdit = False
        Me.DestinationColumn.OptionsColumn.ReadOnly = True
        Me.DestinationColumn.Visible = True
        Me.DestinationColumn.VisibleIndex = 2
        '
        'RepositoryItemComboBox1
        '
        Me.RepositoryItemComboBox1.AutoHeight = False
        Me.RepositoryItemComboBox1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemComboBox1.Name = "RepositoryItemComboBox1"
        Me.RepositoryItemComboBox1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(524, 560)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "&OK"
        '
        'btnCancelNew
        '
        Me.btnCancelNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelNew.Location = New System.Drawing.Point(606, 560)
        Me.btnCancelNew.Name = "btnCancelNew"
        Me.btnCancelNew.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelNew.TabIndex = 3
        Me.btnCancelNew.Text = "&Cancel"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 65)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.GeneralTabPage
        Me.XtraTabControl1.Size = New System.Drawing.Size(673, 489)
        Me.XtraTabControl1.TabIndex = 21
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.GeneralTabPage, Me.UpdateMethodTabPage, Me.DeleteMethodTabPage, Me.AdvancedTabPage, Me.RowFlagTabPage, Me.TempTableDefinitionTab, Me.ScriptsTab})
        '
        'GeneralTabPage
        '
        Me.GeneralTabPage.Controls.Add(Me.GroupControl1)
        Me.GeneralTabPage.Controls.Add(Me.MappingsGroup)
        Me.GeneralTabPage.Name = "GeneralTabPage"
        Me.GeneralTabPage.Size = New System.Drawing.Size(666, 461)
        Me.GeneralTabPage.Text = "General"
        '
        'UpdateMethodTabPage
        '
        Me.UpdateMethodTabPage.Controls.Add(Me.GroupControl3)
        Me.UpdateMethodTabPage.Controls.Add(Me.UpdateMethodGroupBox)
        Me.UpdateMethodTabPage.Name = "UpdateMethodTabPage"
        Me.UpdateMethodTabPage.PageVisible = False
        Me.UpdateMethodTabPage.Size = New System.Drawing.Size(666, 461)
        Me.UpdateMethodTabPage.Text = "Update Method"
        '
        'GroupControl3
        '
        Me.GroupControl3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.Controls.Add(Me.PostUpdateColumnComboBox)
        Me.GroupControl3.Controls.Add(Me.LabelControl10)
        Me.GroupControl3.Controls.Add(Me.LabelControl9)
        Me.GroupControl3.Location = New System.Drawing.Point(4, 307)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(657, 83)
        Me.GroupControl3.TabIndex = 19
        Me.GroupControl3.Text = "Update ""Last Modified"" Column"
        '
        'PostUpdateColumnComboBox
        '
        Me.PostUpdateColumnComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PostUpdateColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PostUpdateColumnComboBox.FormattingEnabled = True
        Me.PostUpdateColumnComboBox.Location = New System.Drawing.Point(108, 59)
        Me.PostUpdateColumnComboBox.Name = "PostUpdateColumnComboBox"
        Me.PostUpdateColumnComboBox.Size = New System.Drawing.Size(542, 21)
        Me.PostUpdateColumnComboBox.TabIndex = 19
        Me.PostUpdateColumnComboBox.Tag = "Select the column in the destination which will be updated if an update occurs"
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(6, 62)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(96, 13)
        Me.LabelControl10.TabIndex = 1
        Me.LabelControl10.Text = "Destination Column:"
        '
        'LabelControl9
        '
        Me.LabelControl9.Appearance.Options.UseTextOptions = True
        Me.LabelControl9.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl9.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl9.Location = New System.Drawing.Point(6, 26)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(632, 28)
        Me.LabelControl9.TabIndex = 0
        Me.LabelControl9.Text = resources.GetString("LabelControl9.Text")
        '
        'UpdateMethodGroupBox
        '
        Me.UpdateMethodGroupBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpdateMethodGroupBox.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.UpdateMethodGroupBox.AppearanceCaption.Options.UseFont = True
        Me.UpdateMethodGroupBox.Controls.Add(Me.UpdateGroupControl)
        Me.UpdateMethodGroupBox.Controls.Add(Me.UpdateMethodComboBox)
        Me.UpdateMethodGroupBox.Controls.Add(Me.Label3)
        Me.UpdateMethodGroupBox.Location = New System.Drawing.Point(2, 3)
        Me.UpdateMethodGroupBox.Name = "UpdateMethodGroupBox"
        Me.UpdateMethodGroupBox.Size = New System.Drawing.Size(659, 298)
        Me.UpdateMethodGroupBox.TabIndex = 18
        Me.UpdateMethodGroupBox.Text = "Update Method"
        '
        'UpdateGroupControl
        '
        Me.UpdateGroupControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpdateGroupControl.Appearance.BorderColor = System.Drawing.Color.Transparent
        Me.UpdateGroupControl.Appearance.Options.UseBorderColor = True
        Me.UpdateGroupControl.AppearanceCaption.Options.UseTextOptions = True
        Me.UpdateGroupControl.AppearanceCaption.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.UpdateGroupControl.Controls.Add(Me.SingleColumnPanel)
        Me.UpdateGroupControl.Controls.Add(Me.TreeList1)
        Me.UpdateGroupControl.Location = New System.Drawing.Point(0, 52)
        Me.UpdateGroupControl.Name = "UpdateGroupControl"
        Me.UpdateGroupControl.Size = New System.Drawing.Size(659, 246)
        Me.UpdateGroupControl.TabIndex = 16
        Me.UpdateGroupControl.Text = "Columns"
        Me.UpdateGroupControl.Visible = False
        '
        'SingleColumnPanel
        '
        Me.SingleColumnPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SingleColumnPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.SingleColumnPanel.Controls.Add(Me.DestinationUpdateMethodColumnComboBox)
        Me.SingleColumnPanel.Controls.Add(Me.LabelControl8)
        Me.SingleColumnPanel.Controls.Add(Me.SourceUpdateMethodColumnComboBox)
        Me.SingleColumnPanel.Controls.Add(Me.LabelControl7)
        Me.SingleColumnPanel.Location = New System.Drawing.Point(1, 25)
        Me.SingleColumnPanel.Name = "SingleColumnPanel"
        Me.SingleColumnPanel.Size = New System.Drawing.Size(658, 58)
        Me.SingleColumnPanel.TabIndex = 1
        Me.SingleColumnPanel.Visible = False
        '
        'DestinationUpdateMethodColumnComboBox
        '
        Me.DestinationUpdateMethodColumnComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DestinationUpdateMethodColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DestinationUpdateMethodColumnComboBox.FormattingEnabled = True
        Me.DestinationUpdateMethodColumnComboBox.Location = New System.Drawing.Point(108, 30)
        Me.DestinationUpdateMethodColumnComboBox.Name = "DestinationUpdateMethodColumnComboBox"
        Me.DestinationUpdateMethodColumnComboBox.Size = New System.Drawing.Size(543, 21)
        Me.DestinationUpdateMethodColumnComboBox.TabIndex = 18
        Me.DestinationUpdateMethodColumnComboBox.Tag = "Select the column from the destination that will be compared to the source"
        '
        'LabelControl8
        '
        Me.LabelControl8.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.LabelControl8.Location = New System.Drawing.Point(4, 32)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(98, 15)
        Me.LabelControl8.TabIndex = 17
        Me.LabelControl8.Text = "Destination Column:"
        '
        'SourceUpdateMethodColumnComboBox
        '
        Me.SourceUpdateMethodColumnComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SourceUpdateMethodColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SourceUpdateMethodColumnComboBox.FormattingEnabled = True
        Me.SourceUpdateMethodColumnComboBox.Location = New System.Drawing.Point(108, 3)
        Me.SourceUpdateMethodColumnComboBox.Name = "SourceUpdateMethodColumnComboBox"
        Me.SourceUpdateMethodColumnComboBox.Size = New System.Drawing.Size(542, 21)
        Me.SourceUpdateMethodColumnComboBox.TabIndex = 16
        Me.SourceUpdateMethodColumnComboBox.Tag = "Select the column from the source that will be compared to the destination"
        '
        'LabelControl7
        '
        Me.LabelControl7.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.UltraFlat
        Me.LabelControl7.Location = New System.Drawing.Point(4, 5)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(77, 15)
        Me.LabelControl7.TabIndex = 0
        Me.LabelControl7.Text = "Source Column:"
        '
        'TreeList1
        '
        Me.TreeList1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeList1.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.UpdateMethodSourceColumn, Me.UpdateMethodDestinationColumn})
        Me.TreeList1.Location = New System.Drawing.Point(4, 89)
        Me.TreeList1.Name = "TreeList1"
        Me.TreeList1.OptionsView.ShowCheckBoxes = True
        Me.TreeList1.OptionsView.ShowIndicator = False
        Me.TreeList1.OptionsView.ShowRoot = False
        Me.TreeList1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemCheckEdit1})
        Me.TreeList1.Size = New System.Drawing.Size(648, 152)
        Me.TreeList1.TabIndex = 0
        Me.TreeList1.Tag = "Select the rows that will be compared before an update occurs on the destination table."
        '
        'UpdateMethodSourceColumn
        '
        Me.UpdateMethodSourceColumn.Caption = "Source Column"
        Me.UpdateMethodSourceColumn.FieldName = "InputColumn"
        Me.UpdateMethodSourceColumn.Name = "UpdateMethodSourceColumn"
        Me.UpdateMethodSourceColumn.OptionsColumn.AllowEdit = False
        Me.UpdateMethodSourceColumn.Visible = True
        Me.UpdateMethodSourceColumn.VisibleIndex = 0
        '
        'UpdateMethodDestinationColumn
        '
        Me.UpdateMethodDestinationColumn.Caption = "Destination Column"
        Me.UpdateMethodDestinationColumn.FieldName = "DestinationColumn"
        Me.UpdateMethodDestinationColumn.Name = "UpdateMethodDestinationColumn"
        Me.UpdateMethodDestinationColumn.OptionsColumn.AllowEdit = False
        Me.UpdateMethodDestinationColumn.Visible = True
        Me.UpdateMethodDestinationColumn.VisibleIndex = 1
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'UpdateMethodComboBox
        '
        Me.UpdateMethodComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpdateMethodComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UpdateMethodComboBox.FormattingEnabled = True
        Me.UpdateMethodComboBox.Location = New System.Drawing.Point(109, 25)
        Me.UpdateMethodComboBox.Name = "UpdateMethodComboBox"
        Me.UpdateMethodComboBox.Size = New System.Drawing.Size(542, 21)
        Me.UpdateMethodComboBox.TabIndex = 15
        Me.UpdateMethodComboBox.Tag = "Choose a method that will be used to perform updates on the destination table"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Tag = "Select the type of update that you would like the Upsert to perform."
        Me.Label3.Text = "Choose Method:"
        '
        'DeleteMethodTabPage
        '
        Me.DeleteMethodTabPage.Controls.Add(Me.GroupControl4)
        Me.DeleteMethodTabPage.Name = "DeleteMethodTabPage"
        Me.DeleteMethodTabPage.PageVisible = False
        Me.DeleteMethodTabPage.Size = New System.Drawing.Size(666, 461)
        Me.DeleteMethodTabPage.Text = "Delete Method"
        '
        'GroupControl4
        '
        Me.GroupControl4.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl4.AppearanceCaption.Options.UseFont = True
        Me.GroupControl4.Controls.Add(Me.DeleteMethodUpdateRowPanel)
        Me.GroupControl4.Controls.Add(Me.DeleteMethodComboBox)
        Me.GroupControl4.Controls.Add(Me.Label5)
        Me.GroupControl4.Location = New System.Drawing.Point(-2, 0)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(659, 442)
        Me.GroupControl4.TabIndex = 4
        Me.GroupControl4.Text = "Delete Method"
        '
        'DeleteMethodUpdateRowPanel
        '
        Me.DeleteMethodUpdateRowPanel.Controls.Add(Me.DeleteRowUpdateColumnComboBox)
        Me.DeleteMethodUpdateRowPanel.Controls.Add(Me.DeleteMethodColumnValueTextBox)
        Me.DeleteMethodUpdateRowPanel.Controls.Add(Me.LabelControl5)
        Me.DeleteMethodUpdateRowPanel.Controls.Add(Me.LabelControl4)
        Me.DeleteMethodUpdateRowPanel.Location = New System.Drawing.Point(8, 53)
        Me.DeleteMethodUpdateRowPanel.Name = "DeleteMethodUpdateRowPanel"
        Me.DeleteMethodUpdateRowPanel.Size = New System.Drawing.Size(632, 32)
        Me.DeleteMethodUpdateRowPanel.TabIndex = 19
        Me.DeleteMethodUpdateRowPanel.Visible = False
        '
        'DeleteRowUpdateColumnComboBox
        '
        Me.DeleteRowUpdateColumnComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DeleteRowUpdateColumnComboBox.FormattingEnabled = True
        Me.DeleteRowUpdateColumnComboBox.Location = New System.Drawing.Point(101, 5)
        Me.DeleteRowUpdateColumnComboBox.Name = "DeleteRowUpdateColumnComboBox"
        Me.DeleteRowUpdateColumnComboBox.Size = New System.Drawing.Size(172, 21)
        Me.DeleteRowUpdateColumnComboBox.TabIndex = 18
        Me.DeleteRowUpdateColumnComboBox.Tag = "Select the name of the table that the transform will upsert data into."
        '
        'DeleteMethodColumnValueTextBox
        '
        Me.DeleteMethodColumnValueTextBox.Location = New System.Drawing.Point(389, 5)
        Me.DeleteMethodColumnValueTextBox.Name = "DeleteMethodColumnValueTextBox"
        Me.DeleteMethodColumnValueTextBox.Size = New System.Drawing.Size(105, 20)
        Me.DeleteMethodColumnValueTextBox.TabIndex = 1
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(279, 8)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(104, 13)
        Me.LabelControl5.TabIndex = 3
        Me.LabelControl5.Text = "Deleted Column Value"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(10, 8)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(85, 13)
        Me.LabelControl4.TabIndex = 0
        Me.LabelControl4.Text = "Column to update"
        '
        'DeleteMethodComboBox
        '
        Me.DeleteMethodComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DeleteMethodComboBox.FormattingEnabled = True
        Me.DeleteMethodComboBox.Location = New System.Drawing.Point(109, 25)
        Me.DeleteMethodComboBox.Name = "DeleteMethodComboBox"
        Me.DeleteMethodComboBox.Size = New System.Drawing.Size(531, 21)
        Me.DeleteMethodComboBox.TabIndex = 17
        Me.DeleteMethodComboBox.Tag = "Select the name of the table that the transform will upsert data into."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 28)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(86, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Tag = "Select the type of update that you would like the Upsert to perform."
        Me.Label5.Text = "Choose Method:"
        '
        'AdvancedTabPage
        '
        Me.AdvancedTabPage.Controls.Add(Me.GroupControl2)
        Me.AdvancedTabPage.Name = "AdvancedTabPage"
        Me.AdvancedTabPage.Size = New System.Drawing.Size(666, 461)
        Me.AdvancedTabPage.Text = "Advanced"
        '
        'GroupControl2
        '
        Me.GroupControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.RowFlagColumnSourceLabel)
        Me.GroupControl2.Controls.Add(Me.RowFlagColumnCombobox)
        Me.GroupControl2.Controls.Add(Me.UpsertMethodCombobox)
        Me.GroupControl2.Controls.Add(Me.LabelControl11)
        Me.GroupControl2.Controls.Add(Me.UseMergeStatementCheckbox)
        Me.GroupControl2.Controls.Add(Me.Label8)
        Me.GroupControl2.Controls.Add(Me.Label9)
        Me.GroupControl2.Controls.Add(Me.Label7)
        Me.GroupControl2.Controls.Add(Me.CommitTransactionCheckbox)
        Me.GroupControl2.Controls.Add(Me.Label6)
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Controls.Add(Me.LabelControl1)
        Me.GroupControl2.Controls.Add(Me.UpdateRowCountVariableComboBox)
        Me.GroupControl2.Controls.Add(Me.LabelControl2)
        Me.GroupControl2.Controls.Add(Me.Label4)
        Me.GroupControl2.Controls.Add(Me.CommandTimeoutTextbox)
        Me.GroupControl2.Controls.Add(Me.InsertRowCountVariableComboBox)
        Me.GroupControl2.Controls.Add(Me.Label2)
        Me.GroupControl2.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(660, 423)
        Me.GroupControl2.TabIndex = 16
        Me.GroupControl2.Text = "Advanced Information"
        '
        'RowFlagColumnSourceLabel
        '
        Me.RowFlagColumnSourceLabel.Location = New System.Drawing.Point(11, 302)
        Me.RowFlagColumnSourceLabel.Name = "RowFlagColumnSourceLabel"
        Me.RowFlagColumnSourceLabel.Size = New System.Drawing.Size(147, 13)
        Me.RowFlagColumnSourceLabel.TabIndex = 24
        Me.RowFlagColumnSourceLabel.Text = "Row Flag Column from Source:"
        '
        'RowFlagColumnCombobox
        '
        Me.RowFlagColumnCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RowFlagColumnCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.RowFlagColumnCombobox.FormattingEnabled = True
        Me.RowFlagColumnCombobox.Location = New System.Drawing.Point(163, 299)
        Me.RowFlagColumnCombobox.Name = "RowFlagColumnCombobox"
        Me.RowFlagColumnCombobox.Size = New System.Drawing.Size(492, 21)
        Me.RowFlagColumnCombobox.TabIndex = 23
        Me.RowFlagColumnCombobox.Tag = "Select the name of the table that the transform will upsert data into."
        Me.RowFlagColumnCombobox.Visible = False
        '
        'UpsertMethodCombobox
        '
        Me.UpsertMethodCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpsertMethodCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UpsertMethodCombobox.FormattingEnabled = True
        Me.UpsertMethodCombobox.Location = New System.Drawing.Point(163, 272)
        Me.UpsertMethodCombobox.Name = "UpsertMethodCombobox"
        Me.UpsertMethodCombobox.Size = New System.Drawing.Size(492, 21)
        Me.UpsertMethodCombobox.TabIndex = 22
        Me.UpsertMethodCombobox.Tag = "Select the name of the table that the transform will upsert data into."
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(11, 275)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(75, 13)
        Me.LabelControl11.TabIndex = 21
        Me.LabelControl11.Text = "Upsert Method:"
        '
        'UseMergeStatementCheckbox
        '
        Me.UseMergeStatementCheckbox.Location = New System.Drawing.Point(161, 212)
        Me.UseMergeStatementCheckbox.Name = "UseMergeStatementCheckbox"
        Me.UseMergeStatementCheckbox.Properties.Caption = ""
        Me.UseMergeStatementCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.UseMergeStatementCheckbox.TabIndex = 20
        '
        'Label8
        '
        Me.Label8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.Enabled = False
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(20, 234)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(638, 59)
        Me.Label8.TabIndex = 19
        Me.Label8.Tag = ""
        Me.Label8.Text = "Checking this option will use a single MERGE statement instead of generating INSERT, UPDATE and DELETE (Row Flag Mode Only) statements to Upsert the data into the destination table."
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 215)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(116, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Tag = ""
        Me.Label9.Text = "Use Merge Statement?"
        '
        'Label7
        '
        Me.Label7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.Enabled = False
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(20, 150)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(638, 59)
        Me.Label7.TabIndex = 17
        Me.Label7.Tag = ""
        Me.Label7.Text = resources.GetString("Label7.Text")
        '
        'CommitTransactionCheckbox
        '
        Me.CommitTransactionCheckbox.Location = New System.Drawing.Point(161, 129)
        Me.CommitTransactionCheckbox.Name = "CommitTransactionCheckbox"
        Me.CommitTransactionCheckbox.Properties.Caption = ""
        Me.CommitTransactionCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.CommitTransactionCheckbox.TabIndex = 16
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 131)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(147, 13)
        Me.Label6.TabIndex = 15
        Me.Label6.Tag = ""
        Me.Label6.Text = "Turn off internal transaction?"
        '
        'LabelControl6
        '
        Me.LabelControl6.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.LabelControl6.Appearance.ForeColor = System.Drawing.Color.Black
        Me.LabelControl6.Appearance.Options.UseFont = True
        Me.LabelControl6.Appearance.Options.UseForeColor = True
        Me.LabelControl6.Location = New System.Drawing.Point(23, 105)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(286, 13)
        Me.LabelControl6.TabIndex = 14
        Me.LabelControl6.Text = "Can only be used if ""Bulk Update"" is not the update method"
        '
        'RowFlagTabPage
        '
        Me.RowFlagTabPage.Controls.Add(Me.GroupControl5)
        Me.RowFlagTabPage.Name = "RowFlagTabPage"
        Me.RowFlagTabPage.PageVisible = False
        Me.RowFlagTabPage.Size = New System.Drawing.Size(666, 461)
        Me.RowFlagTabPage.Text = "Row Flag Column Settings"
        '
        'GroupControl5
        '
        Me.GroupControl5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl5.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl5.AppearanceCaption.Options.UseFont = True
        Me.GroupControl5.Controls.Add(Me.RejectValueForRowFlagTextbox)
        Me.GroupControl5.Controls.Add(Me.LabelControl15)
        Me.GroupControl5.Controls.Add(Me.UpdateValueForRowFlagTextbox)
        Me.GroupControl5.Controls.Add(Me.LabelControl14)
        Me.GroupControl5.Controls.Add(Me.DeleteValueForRowFlagTextbox)
        Me.GroupControl5.Controls.Add(Me.LabelControl13)
        Me.GroupControl5.Controls.Add(Me.InsertValueForRowFlagTextbox)
        Me.GroupControl5.Controls.Add(Me.LabelControl3)
        Me.GroupControl5.Controls.Add(Me.LabelControl12)
        Me.GroupControl5.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl5.Name = "GroupControl5"
        Me.GroupControl5.Size = New System.Drawing.Size(663, 126)
        Me.GroupControl5.TabIndex = 20
        Me.GroupControl5.Text = "Row Flag Column Settings"
        '
        'RejectValueForRowFlagTextbox
        '
        Me.RejectValueForRowFlagTextbox.Location = New System.Drawing.Point(257, 86)
        Me.RejectValueForRowFlagTextbox.Name = "RejectValueForRowFlagTextbox"
        Me.RejectValueForRowFlagTextbox.Size = New System.Drawing.Size(100, 21)
        Me.RejectValueForRowFlagTextbox.TabIndex = 8
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(187, 89)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl15.TabIndex = 7
        Me.LabelControl15.Text = "Reject Value:"
        '
        'UpdateValueForRowFlagTextbox
        '
        Me.UpdateValueForRowFlagTextbox.Location = New System.Drawing.Point(257, 59)
        Me.UpdateValueForRowFlagTextbox.Name = "UpdateValueForRowFlagTextbox"
        Me.UpdateValueForRowFlagTextbox.Size = New System.Drawing.Size(100, 21)
        Me.UpdateValueForRowFlagTextbox.TabIndex = 6
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(183, 62)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl14.TabIndex = 5
        Me.LabelControl14.Text = "Update Value:"
        '
        'DeleteValueForRowFlagTextbox
        '
        Me.DeleteValueForRowFlagTextbox.Location = New System.Drawing.Point(74, 86)
        Me.DeleteValueForRowFlagTextbox.Name = "DeleteValueForRowFlagTextbox"
        Me.DeleteValueForRowFlagTextbox.Size = New System.Drawing.Size(100, 21)
        Me.DeleteValueForRowFlagTextbox.TabIndex = 4
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(4, 89)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl13.TabIndex = 3
        Me.LabelControl13.Text = "Delete Value:"
        '
        'InsertValueForRowFlagTextbox
        '
        Me.InsertValueForRowFlagTextbox.Location = New System.Drawing.Point(74, 59)
        Me.InsertValueForRowFlagTextbox.Name = "InsertValueForRowFlagTextbox"
        Me.InsertValueForRowFlagTextbox.Size = New System.Drawing.Size(100, 21)
        Me.InsertValueForRowFlagTextbox.TabIndex = 2
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(6, 62)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl3.TabIndex = 1
        Me.LabelControl3.Text = "Insert Value:"
        '
        'LabelControl12
        '
        Me.LabelControl12.Appearance.Options.UseTextOptions = True
        Me.LabelControl12.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl12.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl12.Location = New System.Drawing.Point(6, 26)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(632, 28)
        Me.LabelControl12.TabIndex = 0
        Me.LabelControl12.Text = "Enter each value below that represents each flag setting."
        '
        'TempTableDefinitionTab
        '
        Me.TempTableDefinitionTab.Controls.Add(Me.GroupControl6)
        Me.TempTableDefinitionTab.Name = "TempTableDefinitionTab"
        Me.TempTableDefinitionTab.Size = New System.Drawing.Size(666, 461)
        Me.TempTableDefinitionTab.Text = "Temp Table Definition"
        '
        'GroupControl6
        '
        Me.GroupControl6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl6.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl6.AppearanceCaption.Options.UseFont = True
        Me.GroupControl6.Controls.Add(Me.RebuildTempTableDefinitionButton)
        Me.GroupControl6.Controls.Add(Me.LabelControl17)
        Me.GroupControl6.Controls.Add(Me.TempTableSyntaxBox)
        Me.GroupControl6.Controls.Add(Me.UseCustomTempTableCheckbox)
        Me.GroupControl6.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl6.Name = "GroupControl6"
        Me.GroupControl6.Size = New System.Drawing.Size(660, 418)
        Me.GroupControl6.TabIndex = 0
        Me.GroupControl6.Text = "Temp Table Custom Definition"
        '
        'RebuildTempTableDefinitionButton
        '
        Me.RebuildTempTableDefinitionButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RebuildTempTableDefinitionButton.Enabled = False
        Me.RebuildTempTableDefinitionButton.Location = New System.Drawing.Point(472, 359)
        Me.RebuildTempTableDefinitionButton.Name = "RebuildTempTableDefinitionButton"
        Me.RebuildTempTableDefinitionButton.Size = New System.Drawing.Size(183, 23)
        Me.RebuildTempTableDefinitionButton.TabIndex = 3
        Me.RebuildTempTableDefinitionButton.Text = "Rebuild Definition From Mappings"
        '
        'LabelControl17
        '
        Me.LabelControl17.AllowHtmlString = True
        Me.LabelControl17.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl17.Appearance.Options.UseTextOptions = True
        Me.LabelControl17.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl17.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl17.Location = New System.Drawing.Point(7, 359)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(446, 44)
        Me.LabelControl17.TabIndex = 2
        Me.LabelControl17.Text = resources.GetString("LabelControl17.Text")
        '
        'TempTableSyntaxBox
        '
        Me.TempTableSyntaxBox.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.TempTableSyntaxBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TempTableSyntaxBox.AutoListPosition = Nothing
        Me.TempTableSyntaxBox.AutoListSelectedText = "a123"
        Me.TempTableSyntaxBox.AutoListVisible = False
        Me.TempTableSyntaxBox.BackColor = System.Drawing.Color.White
        Me.TempTableSyntaxBox.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.TempTableSyntaxBox.CopyAsRTF = False
        Me.TempTableSyntaxBox.Document = Me.SyntaxDocument1
        Me.TempTableSyntaxBox.Enabled = False
        Me.TempTableSyntaxBox.FontName = "Courier new"
        Me.TempTableSyntaxBox.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.TempTableSyntaxBox.InfoTipCount = 1
        Me.TempTableSyntaxBox.InfoTipPosition = Nothing
        Me.TempTableSyntaxBox.InfoTipSelectedIndex = 1
        Me.TempTableSyntaxBox.InfoTipVisible = False
        Me.TempTableSyntaxBox.Location = New System.Drawing.Point(5, 49)
        Me.TempTableSyntaxBox.LockCursorUpdate = False
        Me.TempTableSyntaxBox.Name = "TempTableSyntaxBox"
        Me.TempTableSyntaxBox.ShowScopeIndicator = False
        Me.TempTableSyntaxBox.Size = New System.Drawing.Size(650, 304)
        Me.TempTableSyntaxBox.SmoothScroll = False
        Me.TempTableSyntaxBox.SplitviewH = -4
        Me.TempTableSyntaxBox.SplitviewV = -4
        Me.TempTableSyntaxBox.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.TempTableSyntaxBox.TabIndex = 1
        Me.TempTableSyntaxBox.Text = "SyntaxBoxControl1"
        Me.TempTableSyntaxBox.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'SyntaxDocument1
        '
        Me.SyntaxDocument1.Lines = New String() {""}
        Me.SyntaxDocument1.MaxUndoBufferSize = 1000
        Me.SyntaxDocument1.Modified = False
        Me.SyntaxDocument1.UndoStep = 0
        '
        'UseCustomTempTableCheckbox
        '
        Me.UseCustomTempTableCheckbox.Location = New System.Drawing.Point(5, 25)
        Me.UseCustomTempTableCheckbox.Name = "UseCustomTempTableCheckbox"
        Me.UseCustomTempTableCheckbox.Properties.Caption = "Enable Custom Temp Table Definition"
        Me.UseCustomTempTableCheckbox.Size = New System.Drawing.Size(203, 18)
        Me.UseCustomTempTableCheckbox.TabIndex = 0
        '
        'ScriptsTab
        '
        Me.ScriptsTab.Controls.Add(Me.SplitContainerControl1)
        Me.ScriptsTab.Margin = New System.Windows.Forms.Padding(2)
        Me.ScriptsTab.Name = "ScriptsTab"
        Me.ScriptsTab.Size = New System.Drawing.Size(666, 461)
        Me.ScriptsTab.Text = "Scripts"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.GroupControl7)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.GroupControl8)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(666, 461)
        Me.SplitContainerControl1.SplitterPosition = 235
        Me.SplitContainerControl1.TabIndex = 3
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'GroupControl7
        '
        Me.GroupControl7.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl7.AppearanceCaption.Options.UseFont = True
        Me.GroupControl7.Controls.Add(Me.BeforeScriptPanel)
        Me.GroupControl7.Controls.Add(Me.BeforeScriptBottomPanel)
        Me.GroupControl7.Controls.Add(Me.BeforeScriptTopPanel)
        Me.GroupControl7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl7.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl7.Name = "GroupControl7"
        Me.GroupControl7.Size = New System.Drawing.Size(666, 235)
        Me.GroupControl7.TabIndex = 1
        Me.GroupControl7.Text = "Before Script"
        '
        'LabelControl18
        '
        Me.LabelControl18.AllowHtmlString = True
        Me.LabelControl18.Appearance.Options.UseTextOptions = True
        Me.LabelControl18.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl18.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl18.Location = New System.Drawing.Point(3, 1)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(650, 32)
        Me.LabelControl18.TabIndex = 3
        Me.LabelControl18.Text = "Use to define a SQL script to execute before each buffer of data is sent to the destination"
        '
        'BeforeScriptTextbox
        '
        Me.BeforeScriptTextbox.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.BeforeScriptTextbox.AutoListPosition = Nothing
        Me.BeforeScriptTextbox.AutoListSelectedText = "a123"
        Me.BeforeScriptTextbox.AutoListVisible = False
        Me.BeforeScriptTextbox.BackColor = System.Drawing.Color.White
        Me.BeforeScriptTextbox.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.BeforeScriptTextbox.CopyAsRTF = False
        Me.BeforeScriptTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BeforeScriptTextbox.Document = Me.BeforeScriptDocument
        Me.BeforeScriptTextbox.FontName = "Courier new"
        Me.BeforeScriptTextbox.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BeforeScriptTextbox.InfoTipCount = 1
        Me.BeforeScriptTextbox.InfoTipPosition = Nothing
        Me.BeforeScriptTextbox.InfoTipSelectedIndex = 1
        Me.BeforeScriptTextbox.InfoTipVisible = False
        Me.BeforeScriptTextbox.Location = New System.Drawing.Point(0, 0)
        Me.BeforeScriptTextbox.LockCursorUpdate = False
        Me.BeforeScriptTextbox.Name = "BeforeScriptTextbox"
        Me.BeforeScriptTextbox.ShowScopeIndicator = False
        Me.BeforeScriptTextbox.Size = New System.Drawing.Size(662, 149)
        Me.BeforeScriptTextbox.SmoothScroll = False
        Me.BeforeScriptTextbox.SplitviewH = -4
        Me.BeforeScriptTextbox.SplitviewV = -4
        Me.BeforeScriptTextbox.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.BeforeScriptTextbox.TabIndex = 1
        Me.BeforeScriptTextbox.Text = "SyntaxBoxControl1"
        Me.BeforeScriptTextbox.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'BeforeScriptDocument
        '
        Me.BeforeScriptDocument.Lines = New String() {""}
        Me.BeforeScriptDocument.MaxUndoBufferSize = 1000
        Me.BeforeScriptDocument.Modified = False
        Me.BeforeScriptDocument.UndoStep = 0
        '
        'FailBeforeScriptCheckbox
        '
        Me.FailBeforeScriptCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FailBeforeScriptCheckbox.Location = New System.Drawing.Point(456, 5)
        Me.FailBeforeScriptCheckbox.Name = "FailBeforeScriptCheckbox"
        Me.FailBeforeScriptCheckbox.Properties.Caption = "Fail Component If Before Script Fails"
        Me.FailBeforeScriptCheckbox.Size = New System.Drawing.Size(203, 18)
        Me.FailBeforeScriptCheckbox.TabIndex = 0
        '
        'GroupControl8
        '
        Me.GroupControl8.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl8.AppearanceCaption.Options.UseFont = True
        Me.GroupControl8.Controls.Add(Me.AfterScriptPanel)
        Me.GroupControl8.Controls.Add(Me.AfterScriptBottomPanel)
        Me.GroupControl8.Controls.Add(Me.AfterScriptTopPanel)
        Me.GroupControl8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl8.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl8.Name = "GroupControl8"
        Me.GroupControl8.Size = New System.Drawing.Size(666, 220)
        Me.GroupControl8.TabIndex = 2
        Me.GroupControl8.Text = "After Script"
        '
        'LabelControl19
        '
        Me.LabelControl19.AllowHtmlString = True
        Me.LabelControl19.Appearance.Options.UseTextOptions = True
        Me.LabelControl19.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.LabelControl19.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl19.Location = New System.Drawing.Point(5, 5)
        Me.LabelControl19.Name = "LabelControl19"
        Me.LabelControl19.Size = New System.Drawing.Size(650, 32)
        Me.LabelControl19.TabIndex = 3
        Me.LabelControl19.Text = "Use to define a SQL script to execute after each buffer of data is sent to the destination"
        '
        'AfterScriptTextBox
        '
        Me.AfterScriptTextBox.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.AfterScriptTextBox.AutoListPosition = Nothing
        Me.AfterScriptTextBox.AutoListSelectedText = "a123"
        Me.AfterScriptTextBox.AutoListVisible = False
        Me.AfterScriptTextBox.BackColor = System.Drawing.Color.White
        Me.AfterScriptTextBox.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.AfterScriptTextBox.CopyAsRTF = False
        Me.AfterScriptTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AfterScriptTextBox.Document = Me.AfterScriptDocument
        Me.AfterScriptTextBox.FontName = "Courier new"
        Me.AfterScriptTextBox.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.AfterScriptTextBox.InfoTipCount = 1
        Me.AfterScriptTextBox.InfoTipPosition = Nothing
        Me.AfterScriptTextBox.InfoTipSelectedIndex = 1
        Me.AfterScriptTextBox.InfoTipVisible = False
        Me.AfterScriptTextBox.Location = New System.Drawing.Point(0, 0)
        Me.AfterScriptTextBox.LockCursorUpdate = False
        Me.AfterScriptTextBox.Name = "AfterScriptTextBox"
        Me.AfterScriptTextBox.ShowScopeIndicator = False
        Me.AfterScriptTextBox.Size = New System.Drawing.Size(662, 128)
        Me.AfterScriptTextBox.SmoothScroll = False
        Me.AfterScriptTextBox.SplitviewH = -4
        Me.AfterScriptTextBox.SplitviewV = -4
        Me.AfterScriptTextBox.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.AfterScriptTextBox.TabIndex = 1
        Me.AfterScriptTextBox.Text = "SyntaxBoxControl2"
        Me.AfterScriptTextBox.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'AfterScriptDocument
        '
        Me.AfterScriptDocument.Lines = New String() {""}
        Me.AfterScriptDocument.MaxUndoBufferSize = 1000
        Me.AfterScriptDocument.Modified = False
        Me.AfterScriptDocument.UndoStep = 0
        '
        'FailAfterScriptCheckbox
        '
        Me.FailAfterScriptCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FailAfterScriptCheckbox.Location = New System.Drawing.Point(465, 5)
        Me.FailAfterScriptCheckbox.Name = "FailAfterScriptCheckbox"
        Me.FailAfterScriptCheckbox.Properties.Caption = "Fail Component If After Script Fails"
        Me.FailAfterScriptCheckbox.Size = New System.Drawing.Size(203, 18)
        Me.FailAfterScriptCheckbox.TabIndex = 0
        '
        'RefreshMetadataButton
        '
        Me.RefreshMetadataButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RefreshMetadataButton.Enabled = False
        Me.RefreshMetadataButton.Location = New System.Drawing.Point(12, 560)
        Me.RefreshMetadataButton.Name = "RefreshMetadataButton"
        Me.RefreshMetadataButton.Size = New System.Drawing.Size(151, 23)
        Me.RefreshMetadataButton.TabIndex = 22
        Me.RefreshMetadataButton.Text = "&Refresh Metadata"
        '
        'cmbErrorHandling
        '
        Me.cmbErrorHandling.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbErrorHandling.Location = New System.Drawing.Point(290, 562)
        Me.cmbErrorHandling.Name = "cmbErrorHandling"
        Me.cmbErrorHandling.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbErrorHandling.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.cmbErrorHandling.Properties.Items.AddRange(New Object() {"Default", "Fail component", "Redirect row to error output", "Ignore failure"})
        Me.cmbErrorHandling.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.cmbErrorHandling.Size = New System.Drawing.Size(228, 20)
        Me.cmbErrorHandling.TabIndex = 41
        '
        'Label10
        '
        Me.Label10.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(176, 564)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(108, 13)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "How to handle errors"
        '
        'BeforeScriptTopPanel
        '
        Me.BeforeScriptTopPanel.Controls.Add(Me.LabelControl18)
        Me.BeforeScriptTopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.BeforeScriptTopPanel.Location = New System.Drawing.Point(2, 22)
        Me.BeforeScriptTopPanel.Name = "BeforeScriptTopPanel"
        Me.BeforeScriptTopPanel.Size = New System.Drawing.Size(662, 35)
        Me.BeforeScriptTopPanel.TabIndex = 4
        '
        'BeforeScriptBottomPanel
        '
        Me.BeforeScriptBottomPanel.Controls.Add(Me.FailBeforeScriptCheckbox)
        Me.BeforeScriptBottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BeforeScriptBottomPanel.Location = New System.Drawing.Point(2, 206)
        Me.BeforeScriptBottomPanel.Name = "BeforeScriptBottomPanel"
        Me.BeforeScriptBottomPanel.Size = New System.Drawing.Size(662, 27)
        Me.BeforeScriptBottomPanel.TabIndex = 5
        '
        'BeforeScriptPanel
        '
        Me.BeforeScriptPanel.Controls.Add(Me.BeforeScriptTextbox)
        Me.BeforeScriptPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BeforeScriptPanel.Location = New System.Drawing.Point(2, 57)
        Me.BeforeScriptPanel.Name = "BeforeScriptPanel"
        Me.BeforeScriptPanel.Size = New System.Drawing.Size(662, 149)
        Me.BeforeScriptPanel.TabIndex = 6
        '
        'AfterScriptTopPanel
        '
        Me.AfterScriptTopPanel.Controls.Add(Me.LabelControl19)
        Me.AfterScriptTopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.AfterScriptTopPanel.Location = New System.Drawing.Point(2, 22)
        Me.AfterScriptTopPanel.Name = "AfterScriptTopPanel"
        Me.AfterScriptTopPanel.Size = New System.Drawing.Size(662, 40)
        Me.AfterScriptTopPanel.TabIndex = 4
        '
        'AfterScriptBottomPanel
        '
        Me.AfterScriptBottomPanel.Controls.Add(Me.FailAfterScriptCheckbox)
        Me.AfterScriptBottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.AfterScriptBottomPanel.Location = New System.Drawing.Point(2, 190)
        Me.AfterScriptBottomPanel.Name = "AfterScriptBottomPanel"
        Me.AfterScriptBottomPanel.Size = New System.Drawing.Size(662, 28)
        Me.AfterScriptBottomPanel.TabIndex = 5
        '
        'AfterScriptPanel
        '
        Me.AfterScriptPanel.Controls.Add(Me.AfterScriptTextBox)
        Me.AfterScriptPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AfterScriptPanel.Location = New System.Drawing.Point(2, 62)
        Me.AfterScriptPanel.Name = "AfterScriptPanel"
        Me.AfterScriptPanel.Size = New System.Drawing.Size(662, 128)
        Me.AfterScriptPanel.TabIndex = 6
        '
        'UpsertDestinationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(697, 662)
        Me.Controls.Add(Me.cmbErrorHandling)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.RefreshMetadataButton)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.cboLvwColumnMappings)
        Me.Controls.Add(Me.btnCancelNew)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.LookAndFeel.SkinName = "Black"
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.MinimumSize = New System.Drawing.Size(615, 590)
        Me.Name = "UpsertDestinationForm"
        Me.Text = "TF - Upsert Destination"
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.Controls.SetChildIndex(Me.btnCancelNew, 0)
        Me.Controls.SetChildIndex(Me.cboLvwColumnMappings, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        Me.Controls.SetChildIndex(Me.RefreshMetadataButton, 0)
        Me.Controls.SetChildIndex(Me.Label10, 0)
        Me.Controls.SetChildIndex(Me.cmbErrorHandling, 0)
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.chkEnableIdentityInsert.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpdateActionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InsertActionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CommandTimeoutTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MappingsGroup.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemComboBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.GeneralTabPage.ResumeLayout(False)
        Me.UpdateMethodTabPage.ResumeLayout(False)
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.UpdateMethodGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UpdateMethodGroupBox.ResumeLayout(False)
        Me.UpdateMethodGroupBox.PerformLayout()
        CType(Me.UpdateGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UpdateGroupControl.ResumeLayout(False)
        CType(Me.SingleColumnPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SingleColumnPanel.ResumeLayout(False)
        Me.SingleColumnPanel.PerformLayout()
        CType(Me.TreeList1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DeleteMethodTabPage.ResumeLayout(False)
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        Me.GroupControl4.PerformLayout()
        CType(Me.DeleteMethodUpdateRowPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DeleteMethodUpdateRowPanel.ResumeLayout(False)
        Me.DeleteMethodUpdateRowPanel.PerformLayout()
        CType(Me.DeleteMethodColumnValueTextBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvancedTabPage.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.UseMergeStatementCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CommitTransactionCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RowFlagTabPage.ResumeLayout(False)
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl5.ResumeLayout(False)
        Me.GroupControl5.PerformLayout()
        Me.TempTableDefinitionTab.ResumeLayout(False)
        CType(Me.GroupControl6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl6.ResumeLayout(False)
        CType(Me.UseCustomTempTableCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ScriptsTab.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.GroupControl7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl7.ResumeLayout(False)
        CType(Me.FailBeforeScriptCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl8.ResumeLayout(False)
        CType(Me.FailAfterScriptCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbErrorHandling.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BeforeScriptTopPanel.ResumeLayout(False)
        Me.BeforeScriptBottomPanel.ResumeLayout(False)
        Me.BeforeScriptPanel.ResumeLayout(False)
        Me.AfterScriptTopPanel.ResumeLayout(False)
        Me.AfterScriptBottomPanel.ResumeLayout(False)
        Me.AfterScriptPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
