Namespace SharepointSource.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharepointSourceForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharepointSourceForm))
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.ListsComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PreviewDataButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.FilterControl1 = New DevExpress.XtraEditors.FilterControl()
        Me.ConnectionComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.AdvancedSplitterControl = New DevExpress.XtraEditors.SplitContainerControl()
        Me.CamlSyntaxEditor = New Alsing.Windows.Forms.SyntaxBoxControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.QueryOptionsCamlSyntaxEditor = New Alsing.Windows.Forms.SyntaxBoxControl()
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ViewsComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.IncludeSubfoldersCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.IncludeHiddenColumnsCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.groupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.StepsListbox = New DevExpress.XtraEditors.ListBoxControl()
        Me.ColumnsPanel = New DevExpress.XtraEditors.PanelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.IncludeInOutput = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.OutputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.RepositoryItemPopupContainerEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit()
        Me.RepositoryItemButtonEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.FilterPanel = New DevExpress.XtraEditors.PanelControl()
        Me.UseAdvancedCamlEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.RemoveIdsFromResultsCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.DownloadsDirectoryTextbox = New DevExpress.XtraEditors.ButtonEdit()
        Me.DownloadAttachmentsCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.DownloadFilesLabel = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.AdvancedCamlPanelControl = New DevExpress.XtraEditors.PanelControl()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListsComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdvancedSplitterControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvancedSplitterControl.SuspendLayout()
        CType(Me.ViewsComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncludeSubfoldersCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncludeHiddenColumnsCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.groupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupControl3.SuspendLayout()
        CType(Me.StepsListbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnsPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ColumnsPanel.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FilterPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FilterPanel.SuspendLayout()
        CType(Me.UseAdvancedCamlEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RemoveIdsFromResultsCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DownloadsDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DownloadAttachmentsCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AdvancedCamlPanelControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AdvancedCamlPanelControl.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(697, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 556)
        Me.HelpPanel.Size = New System.Drawing.Size(697, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(4670, 547)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 98)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(49, 13)
        Me.LabelControl1.TabIndex = 1
        Me.LabelControl1.Text = "Select list:"
        '
        'ListsComboBox
        '
        Me.ListsComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListsComboBox.Location = New System.Drawing.Point(138, 95)
        Me.ListsComboBox.Name = "ListsComboBox"
        Me.ListsComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ListsComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ListsComboBox.Size = New System.Drawing.Size(547, 20)
        Me.ListsComboBox.TabIndex = 2
        '
        'PreviewDataButton
        '
        Me.PreviewDataButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreviewDataButton.Location = New System.Drawing.Point(448, 527)
        Me.PreviewDataButton.Name = "PreviewDataButton"
        Me.PreviewDataButton.Size = New System.Drawing.Size(75, 23)
        Me.PreviewDataButton.TabIndex = 4
        Me.PreviewDataButton.Text = "Preview Data"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 124)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(107, 13)
        Me.LabelControl2.TabIndex = 5
        Me.LabelControl2.Text = "Select view (optional):"
        '
        'FilterControl1
        '
        Me.FilterControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilterControl1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.FilterControl1.Enabled = False
        Me.FilterControl1.Location = New System.Drawing.Point(0, 0)
        Me.FilterControl1.Name = "FilterControl1"
        Me.FilterControl1.Size = New System.Drawing.Size(515, 298)
        Me.FilterControl1.TabIndex = 7
        Me.FilterControl1.Text = "FilterControl1"
        '
        'ConnectionComboBox
        '
        Me.ConnectionComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConnectionComboBox.Location = New System.Drawing.Point(138, 69)
        Me.ConnectionComboBox.Name = "ConnectionComboBox"
        Me.ConnectionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ConnectionComboBox.Size = New System.Drawing.Size(547, 20)
        Me.ConnectionComboBox.TabIndex = 21
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(12, 72)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(90, 13)
        Me.LabelControl4.TabIndex = 22
        Me.LabelControl4.Text = "Select Connection:"
        '
        'AdvancedSplitterControl
        '
        Me.AdvancedSplitterControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdvancedSplitterControl.Horizontal = False
        Me.AdvancedSplitterControl.Location = New System.Drawing.Point(2, 2)
        Me.AdvancedSplitterControl.Name = "AdvancedSplitterControl"
        '
        'AdvancedSplitterControl.Panel1
        '
        Me.AdvancedSplitterControl.Panel1.Controls.Add(Me.Panel2)
        Me.AdvancedSplitterControl.Panel1.Controls.Add(Me.Panel1)
        Me.AdvancedSplitterControl.Panel1.Text = "Panel1"
        '
        'AdvancedSplitterControl.Panel2
        '
        Me.AdvancedSplitterControl.Panel2.Controls.Add(Me.Panel4)
        Me.AdvancedSplitterControl.Panel2.Controls.Add(Me.Panel3)
        Me.AdvancedSplitterControl.Panel2.Text = "Panel2"
        Me.AdvancedSplitterControl.Size = New System.Drawing.Size(449, 286)
        Me.AdvancedSplitterControl.SplitterPosition = 139
        Me.AdvancedSplitterControl.TabIndex = 56
        Me.AdvancedSplitterControl.Text = "SplitContainerControl1"
        '
        'CamlSyntaxEditor
        '
        Me.CamlSyntaxEditor.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.CamlSyntaxEditor.AutoListPosition = Nothing
        Me.CamlSyntaxEditor.AutoListSelectedText = "a123"
        Me.CamlSyntaxEditor.AutoListVisible = False
        Me.CamlSyntaxEditor.BackColor = System.Drawing.Color.White
        Me.CamlSyntaxEditor.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.CamlSyntaxEditor.CopyAsRTF = False
        Me.CamlSyntaxEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CamlSyntaxEditor.FontName = "Courier new"
        Me.CamlSyntaxEditor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.CamlSyntaxEditor.InfoTipCount = 1
        Me.CamlSyntaxEditor.InfoTipPosition = Nothing
        Me.CamlSyntaxEditor.InfoTipSelectedIndex = 1
        Me.CamlSyntaxEditor.InfoTipVisible = False
        Me.CamlSyntaxEditor.Location = New System.Drawing.Point(0, 0)
        Me.CamlSyntaxEditor.LockCursorUpdate = False
        Me.CamlSyntaxEditor.Name = "CamlSyntaxEditor"
        Me.CamlSyntaxEditor.ShowScopeIndicator = False
        Me.CamlSyntaxEditor.Size = New System.Drawing.Size(449, 118)
        Me.CamlSyntaxEditor.SmoothScroll = False
        Me.CamlSyntaxEditor.SplitviewH = -4
        Me.CamlSyntaxEditor.SplitviewV = -4
        Me.CamlSyntaxEditor.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.CamlSyntaxEditor.TabIndex = 9
        Me.CamlSyntaxEditor.Text = "syntaxBoxControl1"
        Me.CamlSyntaxEditor.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(3, 5)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(60, 13)
        Me.LabelControl5.TabIndex = 53
        Me.LabelControl5.Text = "Query CAML"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(6, 3)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(100, 13)
        Me.LabelControl6.TabIndex = 54
        Me.LabelControl6.Text = "Query Options CAML"
        '
        'QueryOptionsCamlSyntaxEditor
        '
        Me.QueryOptionsCamlSyntaxEditor.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.QueryOptionsCamlSyntaxEditor.AutoListPosition = Nothing
        Me.QueryOptionsCamlSyntaxEditor.AutoListSelectedText = "a123"
        Me.QueryOptionsCamlSyntaxEditor.AutoListVisible = False
        Me.QueryOptionsCamlSyntaxEditor.BackColor = System.Drawing.Color.White
        Me.QueryOptionsCamlSyntaxEditor.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.QueryOptionsCamlSyntaxEditor.CopyAsRTF = False
        Me.QueryOptionsCamlSyntaxEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QueryOptionsCamlSyntaxEditor.FontName = "Courier new"
        Me.QueryOptionsCamlSyntaxEditor.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.QueryOptionsCamlSyntaxEditor.InfoTipCount = 1
        Me.QueryOptionsCamlSyntaxEditor.InfoTipPosition = Nothing
        Me.QueryOptionsCamlSyntaxEditor.InfoTipSelectedIndex = 1
        Me.QueryOptionsCamlSyntaxEditor.InfoTipVisible = False
        Me.QueryOptionsCamlSyntaxEditor.Location = New System.Drawing.Point(0, 0)
        Me.QueryOptionsCamlSyntaxEditor.LockCursorUpdate = False
        Me.QueryOptionsCamlSyntaxEditor.Name = "QueryOptionsCamlSyntaxEditor"
        Me.QueryOptionsCamlSyntaxEditor.ShowScopeIndicator = False
        Me.QueryOptionsCamlSyntaxEditor.Size = New System.Drawing.Size(449, 120)
        Me.QueryOptionsCamlSyntaxEditor.SmoothScroll = False
        Me.QueryOptionsCamlSyntaxEditor.SplitviewH = -4
        Me.QueryOptionsCamlSyntaxEditor.SplitviewV = -4
        Me.QueryOptionsCamlSyntaxEditor.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.QueryOptionsCamlSyntaxEditor.TabIndex = 55
        Me.QueryOptionsCamlSyntaxEditor.Text = "SyntaxBoxControl2"
        Me.QueryOptionsCamlSyntaxEditor.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(610, 527)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 25
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(529, 527)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 24
        Me.SaveButton.Text = "OK"
        '
        'ViewsComboBox
        '
        Me.ViewsComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ViewsComboBox.Location = New System.Drawing.Point(138, 121)
        Me.ViewsComboBox.Name = "ViewsComboBox"
        Me.ViewsComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ViewsComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ViewsComboBox.Size = New System.Drawing.Size(547, 20)
        Me.ViewsComboBox.TabIndex = 26
        '
        'IncludeSubfoldersCheckbox
        '
        Me.IncludeSubfoldersCheckbox.Location = New System.Drawing.Point(139, 172)
        Me.IncludeSubfoldersCheckbox.Name = "IncludeSubfoldersCheckbox"
        Me.IncludeSubfoldersCheckbox.Properties.Caption = "Include Subfolders"
        Me.IncludeSubfoldersCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.IncludeSubfoldersCheckbox.Size = New System.Drawing.Size(113, 18)
        Me.IncludeSubfoldersCheckbox.TabIndex = 27
        Me.IncludeSubfoldersCheckbox.Tag = "Use this option to include any subfolders in for this list"
        Me.IncludeSubfoldersCheckbox.ToolTip = "Use this option to include any subfolders in for this list"
        Me.IncludeSubfoldersCheckbox.ToolTipController = Me.ToolTipController1
        '
        'IncludeHiddenColumnsCheckbox
        '
        Me.IncludeHiddenColumnsCheckbox.Location = New System.Drawing.Point(258, 172)
        Me.IncludeHiddenColumnsCheckbox.Name = "IncludeHiddenColumnsCheckbox"
        Me.IncludeHiddenColumnsCheckbox.Properties.Caption = "Include Hidden Columns"
        Me.IncludeHiddenColumnsCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.IncludeHiddenColumnsCheckbox.Size = New System.Drawing.Size(143, 18)
        Me.IncludeHiddenColumnsCheckbox.TabIndex = 28
        Me.IncludeHiddenColumnsCheckbox.Tag = "Use this option to include any hidden columns in for this list"
        Me.IncludeHiddenColumnsCheckbox.ToolTip = "Use this option to include any hidden columns in for this list"
        Me.IncludeHiddenColumnsCheckbox.ToolTipController = Me.ToolTipController1
        '
        'groupControl3
        '
        Me.groupControl3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.groupControl3.Controls.Add(Me.StepsListbox)
        Me.groupControl3.Location = New System.Drawing.Point(12, 196)
        Me.groupControl3.Name = "groupControl3"
        Me.groupControl3.Size = New System.Drawing.Size(152, 325)
        Me.groupControl3.TabIndex = 47
        Me.groupControl3.Text = "Steps"
        '
        'StepsListbox
        '
        Me.StepsListbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StepsListbox.Enabled = False
        Me.StepsListbox.Items.AddRange(New Object() {"Choose Columns", "Filter"})
        Me.StepsListbox.Location = New System.Drawing.Point(2, 22)
        Me.StepsListbox.Name = "StepsListbox"
        Me.StepsListbox.Size = New System.Drawing.Size(148, 301)
        Me.StepsListbox.TabIndex = 8
        '
        'ColumnsPanel
        '
        Me.ColumnsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColumnsPanel.Controls.Add(Me.GridControl1)
        Me.ColumnsPanel.Location = New System.Drawing.Point(384, 81)
        Me.ColumnsPanel.Name = "ColumnsPanel"
        Me.ColumnsPanel.Size = New System.Drawing.Size(296, 251)
        Me.ColumnsPanel.TabIndex = 49
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 2)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemLookUpEdit1, Me.RepositoryItemPopupContainerEdit1, Me.RepositoryItemButtonEdit1, Me.RepositoryItemCheckEdit1})
        Me.GridControl1.Size = New System.Drawing.Size(292, 247)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.IncludeInOutput, Me.OutputColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsCustomization.AllowSort = False
        Me.GridView1.OptionsFilter.AllowColumnMRUFilterList = False
        Me.GridView1.OptionsFilter.AllowFilterEditor = False
        Me.GridView1.OptionsFilter.AllowMRUFilterList = False
        Me.GridView1.OptionsView.ShowGroupExpandCollapseButtons = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'IncludeInOutput
        '
        Me.IncludeInOutput.Caption = "Include In Output"
        Me.IncludeInOutput.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.IncludeInOutput.FieldName = "IncludeInOutput"
        Me.IncludeInOutput.Name = "IncludeInOutput"
        Me.IncludeInOutput.Visible = True
        Me.IncludeInOutput.VisibleIndex = 0
        Me.IncludeInOutput.Width = 58
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'OutputColumn
        '
        Me.OutputColumn.Caption = "External Metadata Column"
        Me.OutputColumn.FieldName = "Name"
        Me.OutputColumn.Name = "OutputColumn"
        Me.OutputColumn.OptionsColumn.AllowEdit = False
        Me.OutputColumn.OptionsColumn.ReadOnly = True
        Me.OutputColumn.Visible = True
        Me.OutputColumn.VisibleIndex = 1
        Me.OutputColumn.Width = 150
        '
        'RepositoryItemLookUpEdit1
        '
        Me.RepositoryItemLookUpEdit1.AutoHeight = False
        Me.RepositoryItemLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.RepositoryItemLookUpEdit1.Name = "RepositoryItemLookUpEdit1"
        Me.RepositoryItemLookUpEdit1.NullText = ""
        '
        'RepositoryItemPopupContainerEdit1
        '
        Me.RepositoryItemPopupContainerEdit1.AutoHeight = False
        Me.RepositoryItemPopupContainerEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemPopupContainerEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.RepositoryItemPopupContainerEdit1.CloseOnLostFocus = False
        Me.RepositoryItemPopupContainerEdit1.CloseOnOuterMouseClick = False
        Me.RepositoryItemPopupContainerEdit1.Name = "RepositoryItemPopupContainerEdit1"
        '
        'RepositoryItemButtonEdit1
        '
        Me.RepositoryItemButtonEdit1.AutoHeight = False
        Me.RepositoryItemButtonEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(), New DevExpress.XtraEditors.Controls.EditorButton(), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, CType(resources.GetObject("RepositoryItemButtonEdit1.Buttons"), System.Drawing.Image), New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, "Move Up", "Up", Nothing, True), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, CType(resources.GetObject("RepositoryItemButtonEdit1.Buttons1"), System.Drawing.Image), New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject2, "Move Down", "Down", Nothing, True)})
        Me.RepositoryItemButtonEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.HotFlat
        Me.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1"
        Me.RepositoryItemButtonEdit1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'FilterPanel
        '
        Me.FilterPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilterPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.FilterPanel.Controls.Add(Me.FilterControl1)
        Me.FilterPanel.Controls.Add(Me.UseAdvancedCamlEditor)
        Me.FilterPanel.Location = New System.Drawing.Point(170, 196)
        Me.FilterPanel.Name = "FilterPanel"
        Me.FilterPanel.Size = New System.Drawing.Size(515, 325)
        Me.FilterPanel.TabIndex = 50
        '
        'UseAdvancedCamlEditor
        '
        Me.UseAdvancedCamlEditor.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UseAdvancedCamlEditor.Location = New System.Drawing.Point(3, 304)
        Me.UseAdvancedCamlEditor.Name = "UseAdvancedCamlEditor"
        Me.UseAdvancedCamlEditor.Properties.Caption = "Use Advanced Caml Editor"
        Me.UseAdvancedCamlEditor.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UseAdvancedCamlEditor.Size = New System.Drawing.Size(167, 18)
        Me.UseAdvancedCamlEditor.TabIndex = 28
        Me.UseAdvancedCamlEditor.Tag = ""
        Me.UseAdvancedCamlEditor.ToolTipController = Me.ToolTipController1
        '
        'RemoveIdsFromResultsCheckbox
        '
        Me.RemoveIdsFromResultsCheckbox.Location = New System.Drawing.Point(407, 172)
        Me.RemoveIdsFromResultsCheckbox.Name = "RemoveIdsFromResultsCheckbox"
        Me.RemoveIdsFromResultsCheckbox.Properties.Caption = "Remove ID's From Results"
        Me.RemoveIdsFromResultsCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RemoveIdsFromResultsCheckbox.Size = New System.Drawing.Size(143, 18)
        Me.RemoveIdsFromResultsCheckbox.TabIndex = 51
        Me.RemoveIdsFromResultsCheckbox.Tag = "Use this option to remove ID's (12;#) from the beginning of any lookup columns"
        Me.RemoveIdsFromResultsCheckbox.ToolTip = "Use this option to remove ID's (12;#) from the beginning of any lookup columns"
        Me.RemoveIdsFromResultsCheckbox.ToolTipController = Me.ToolTipController1
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(12, 150)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(120, 13)
        Me.LabelControl3.TabIndex = 52
        Me.LabelControl3.Text = "Download Attachments?:"
        '
        'DownloadsDirectoryTextbox
        '
        Me.DownloadsDirectoryTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DownloadsDirectoryTextbox.Enabled = False
        Me.DownloadsDirectoryTextbox.Location = New System.Drawing.Point(252, 148)
        Me.DownloadsDirectoryTextbox.Name = "DownloadsDirectoryTextbox"
        Me.DownloadsDirectoryTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DownloadsDirectoryTextbox.Size = New System.Drawing.Size(433, 20)
        Me.DownloadsDirectoryTextbox.TabIndex = 54
        Me.DownloadsDirectoryTextbox.Tag = "Choose the directory where the email attachments will be saved."
        '
        'DownloadAttachmentsCheckbox
        '
        Me.DownloadAttachmentsCheckbox.Location = New System.Drawing.Point(139, 149)
        Me.DownloadAttachmentsCheckbox.Name = "DownloadAttachmentsCheckbox"
        Me.DownloadAttachmentsCheckbox.Properties.Caption = ""
        Me.DownloadAttachmentsCheckbox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.DownloadAttachmentsCheckbox.Size = New System.Drawing.Size(16, 18)
        Me.DownloadAttachmentsCheckbox.TabIndex = 55
        Me.DownloadAttachmentsCheckbox.Tag = "Check this box to download attachments with the source data"
        Me.DownloadAttachmentsCheckbox.ToolTip = "Check this box to download attachments with the source data"
        Me.DownloadAttachmentsCheckbox.ToolTipController = Me.ToolTipController1
        '
        'DownloadFilesLabel
        '
        Me.DownloadFilesLabel.Enabled = False
        Me.DownloadFilesLabel.Location = New System.Drawing.Point(156, 151)
        Me.DownloadFilesLabel.Name = "DownloadFilesLabel"
        Me.DownloadFilesLabel.Size = New System.Drawing.Size(90, 13)
        Me.DownloadFilesLabel.TabIndex = 56
        Me.DownloadFilesLabel.Text = "Download Files To:"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(12, 174)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(72, 13)
        Me.LabelControl7.TabIndex = 58
        Me.LabelControl7.Text = "Other Options:"
        '
        'AdvancedCamlPanelControl
        '
        Me.AdvancedCamlPanelControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AdvancedCamlPanelControl.Controls.Add(Me.AdvancedSplitterControl)
        Me.AdvancedCamlPanelControl.Location = New System.Drawing.Point(54, 169)
        Me.AdvancedCamlPanelControl.Name = "AdvancedCamlPanelControl"
        Me.AdvancedCamlPanelControl.Size = New System.Drawing.Size(453, 290)
        Me.AdvancedCamlPanelControl.TabIndex = 61
        Me.AdvancedCamlPanelControl.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LabelControl5)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(449, 21)
        Me.Panel1.TabIndex = 54
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CamlSyntaxEditor)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 21)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(449, 118)
        Me.Panel2.TabIndex = 55
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.LabelControl6)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(449, 21)
        Me.Panel3.TabIndex = 56
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.QueryOptionsCamlSyntaxEditor)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 21)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(449, 120)
        Me.Panel4.TabIndex = 57
        '
        'SharepointSourceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(697, 630)
        Me.Controls.Add(Me.AdvancedCamlPanelControl)
        Me.Controls.Add(Me.PreviewDataButton)
        Me.Controls.Add(Me.LabelControl7)
        Me.Controls.Add(Me.DownloadFilesLabel)
        Me.Controls.Add(Me.DownloadAttachmentsCheckbox)
        Me.Controls.Add(Me.DownloadsDirectoryTextbox)
        Me.Controls.Add(Me.LabelControl3)
        Me.Controls.Add(Me.RemoveIdsFromResultsCheckbox)
        Me.Controls.Add(Me.ColumnsPanel)
        Me.Controls.Add(Me.groupControl3)
        Me.Controls.Add(Me.IncludeHiddenColumnsCheckbox)
        Me.Controls.Add(Me.IncludeSubfoldersCheckbox)
        Me.Controls.Add(Me.ViewsComboBox)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ConnectionComboBox)
        Me.Controls.Add(Me.LabelControl4)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.ListsComboBox)
        Me.Controls.Add(Me.FilterPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(550, 550)
        Me.Name = "SharepointSourceForm"
        Me.Text = "TF - Sharepoint Source"
        Me.Controls.SetChildIndex(Me.FilterPanel, 0)
        Me.Controls.SetChildIndex(Me.ListsComboBox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl2, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl4, 0)
        Me.Controls.SetChildIndex(Me.ConnectionComboBox, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.ViewsComboBox, 0)
        Me.Controls.SetChildIndex(Me.IncludeSubfoldersCheckbox, 0)
        Me.Controls.SetChildIndex(Me.IncludeHiddenColumnsCheckbox, 0)
        Me.Controls.SetChildIndex(Me.groupControl3, 0)
        Me.Controls.SetChildIndex(Me.ColumnsPanel, 0)
        Me.Controls.SetChildIndex(Me.RemoveIdsFromResultsCheckbox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl3, 0)
        Me.Controls.SetChildIndex(Me.DownloadsDirectoryTextbox, 0)
        Me.Controls.SetChildIndex(Me.DownloadAttachmentsCheckbox, 0)
        Me.Controls.SetChildIndex(Me.DownloadFilesLabel, 0)
        Me.Controls.SetChildIndex(Me.LabelControl7, 0)
        Me.Controls.SetChildIndex(Me.PreviewDataButton, 0)
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.AdvancedCamlPanelControl, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListsComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdvancedSplitterControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvancedSplitterControl.ResumeLayout(False)
        CType(Me.ViewsComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncludeSubfoldersCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncludeHiddenColumnsCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.groupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupControl3.ResumeLayout(False)
        CType(Me.StepsListbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnsPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ColumnsPanel.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FilterPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FilterPanel.ResumeLayout(False)
        CType(Me.UseAdvancedCamlEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RemoveIdsFromResultsCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DownloadsDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DownloadAttachmentsCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AdvancedCamlPanelControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AdvancedCamlPanelControl.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ListsComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PreviewDataButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FilterControl1 As DevExpress.XtraEditors.FilterControl
    Friend WithEvents ConnectionComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ViewsComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents IncludeSubfoldersCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    Friend WithEvents IncludeHiddenColumnsCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents groupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents StepsListbox As DevExpress.XtraEditors.ListBoxControl
    Private WithEvents ColumnsPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents IncludeInOutput As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents OutputColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents RepositoryItemPopupContainerEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
    Friend WithEvents RepositoryItemButtonEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Private WithEvents FilterPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents RemoveIdsFromResultsCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DownloadsDirectoryTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents DownloadAttachmentsCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DownloadFilesLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UseAdvancedCamlEditor As DevExpress.XtraEditors.CheckEdit
    Private WithEvents QueryOptionsCamlSyntaxEditor As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Private WithEvents CamlSyntaxEditor As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents AdvancedSplitterControl As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents AdvancedCamlPanelControl As DevExpress.XtraEditors.PanelControl
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel

End Class
End Namespace
