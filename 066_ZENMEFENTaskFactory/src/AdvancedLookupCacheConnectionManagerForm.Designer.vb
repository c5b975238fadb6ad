<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedLookupCacheConnectionManagerForm
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedLookupCacheConnectionManagerForm))
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.NameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColumnNameTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.DataTypeColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DataTypeGridLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.LengthColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColumnLengthTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.ScaleColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColumnScaleTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.CodePageColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColumnCodePageTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UseAsOutputCheckbox1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.DeleteCacheColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemDeleteColumnButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.IndexPositionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UseAsInputParameterCheckbox = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemSpinEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.AvailableColumnsTab = New DevExpress.XtraTab.XtraTabPage()
        Me.UseInMemoryCacheCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.DatabaseFileLocationTextbox = New DevExpress.XtraEditors.ButtonEdit()
        Me.UseCustomCacheLocationCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.InputParametersTab = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.OptimizationLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TestQueryButton = New DevExpress.XtraEditors.SimpleButton()
        Me.FilterControl1 = New DevExpress.XtraEditors.FilterControl()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.InputParametersGridControl = New DevExpress.XtraGrid.GridControl()
        Me.InputParametersGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.InputParameterNameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ParameterNameTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.DeleteInputParameterColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemDeleteInputParameterButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.PropertiesTab = New DevExpress.XtraTab.XtraTabPage()
        Me.CaseSensitiveComparisonCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.MultipleMatchPolicyLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnNameTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataTypeGridLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnLengthTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnScaleTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnCodePageTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UseAsOutputCheckbox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDeleteColumnButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UseAsInputParameterCheckbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.AvailableColumnsTab.SuspendLayout()
        CType(Me.UseInMemoryCacheCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.DatabaseFileLocationTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UseCustomCacheLocationCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.InputParametersTab.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.InputParametersGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputParametersGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ParameterNameTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDeleteInputParameterButton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PropertiesTab.SuspendLayout()
        CType(Me.CaseSensitiveComparisonCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MultipleMatchPolicyLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(2, 22)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DataTypeGridLookupEdit, Me.UseAsInputParameterCheckbox, Me.UseAsOutputCheckbox1, Me.RepositoryItemDeleteColumnButton, Me.RepositoryItemSpinEdit1, Me.ColumnLengthTextbox, Me.ColumnScaleTextbox, Me.ColumnCodePageTextbox, Me.ColumnNameTextbox, Me.RepositoryItemCheckEdit1})
        Me.GridControl1.Size = New System.Drawing.Size(622, 337)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.NameColumn, Me.DataTypeColumn, Me.LengthColumn, Me.ScaleColumn, Me.CodePageColumn, Me.GridColumn1, Me.DeleteCacheColumn, Me.IndexPositionColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsCustomization.AllowSort = False
        Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'NameColumn
        '
        Me.NameColumn.Caption = "Column Name"
        Me.NameColumn.ColumnEdit = Me.ColumnNameTextbox
        Me.NameColumn.FieldName = "Name"
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.Visible = True
        Me.NameColumn.VisibleIndex = 0
        Me.NameColumn.Width = 131
        '
        'ColumnNameTextbox
        '
        Me.ColumnNameTextbox.AutoHeight = False
        Me.ColumnNameTextbox.Name = "ColumnNameTextbox"
        '
        'DataTypeColumn
        '
        Me.DataTypeColumn.Caption = "Data Type"
        Me.DataTypeColumn.ColumnEdit = Me.DataTypeGridLookupEdit
        Me.DataTypeColumn.FieldName = "DataType"
        Me.DataTypeColumn.Name = "DataTypeColumn"
        Me.DataTypeColumn.Visible = True
        Me.DataTypeColumn.VisibleIndex = 1
        Me.DataTypeColumn.Width = 79
        '
        'DataTypeGridLookupEdit
        '
        Me.DataTypeGridLookupEdit.AutoHeight = False
        Me.DataTypeGridLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DataTypeGridLookupEdit.Name = "DataTypeGridLookupEdit"
        Me.DataTypeGridLookupEdit.NullText = "[Select DataType]"
        '
        'LengthColumn
        '
        Me.LengthColumn.Caption = "Length"
        Me.LengthColumn.ColumnEdit = Me.ColumnLengthTextbox
        Me.LengthColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.LengthColumn.FieldName = "Length"
        Me.LengthColumn.Name = "LengthColumn"
        Me.LengthColumn.Visible = True
        Me.LengthColumn.VisibleIndex = 2
        Me.LengthColumn.Width = 79
        '
        'ColumnLengthTextbox
        '
        Me.ColumnLengthTextbox.AutoHeight = False
        Me.ColumnLengthTextbox.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.ColumnLengthTextbox.Name = "ColumnLengthTextbox"
        '
        'ScaleColumn
        '
        Me.ScaleColumn.Caption = "Scale"
        Me.ScaleColumn.ColumnEdit = Me.ColumnScaleTextbox
        Me.ScaleColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ScaleColumn.FieldName = "Scale"
        Me.ScaleColumn.Name = "ScaleColumn"
        Me.ScaleColumn.Visible = True
        Me.ScaleColumn.VisibleIndex = 3
        Me.ScaleColumn.Width = 79
        '
        'ColumnScaleTextbox
        '
        Me.ColumnScaleTextbox.AutoHeight = False
        Me.ColumnScaleTextbox.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.ColumnScaleTextbox.Name = "ColumnScaleTextbox"
        '
        'CodePageColumn
        '
        Me.CodePageColumn.Caption = "Code Page"
        Me.CodePageColumn.ColumnEdit = Me.ColumnCodePageTextbox
        Me.CodePageColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.CodePageColumn.FieldName = "CodePage"
        Me.CodePageColumn.Name = "CodePageColumn"
        Me.CodePageColumn.Visible = True
        Me.CodePageColumn.VisibleIndex = 4
        Me.CodePageColumn.Width = 83
        '
        'ColumnCodePageTextbox
        '
        Me.ColumnCodePageTextbox.AutoHeight = False
        Me.ColumnCodePageTextbox.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.ColumnCodePageTextbox.Name = "ColumnCodePageTextbox"
        '
        'GridColumn1
        '
        Me.GridColumn1.AppearanceHeader.Options.UseTextOptions = True
        Me.GridColumn1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.GridColumn1.Caption = "Output"
        Me.GridColumn1.ColumnEdit = Me.UseAsOutputCheckbox1
        Me.GridColumn1.FieldName = "UseAsOutput"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 6
        Me.GridColumn1.Width = 69
        '
        'UseAsOutputCheckbox1
        '
        Me.UseAsOutputCheckbox1.AutoHeight = False
        Me.UseAsOutputCheckbox1.Name = "UseAsOutputCheckbox1"
        Me.UseAsOutputCheckbox1.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'DeleteCacheColumn
        '
        Me.DeleteCacheColumn.ColumnEdit = Me.RepositoryItemDeleteColumnButton
        Me.DeleteCacheColumn.Name = "DeleteCacheColumn"
        Me.DeleteCacheColumn.OptionsColumn.ReadOnly = True
        Me.DeleteCacheColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.DeleteCacheColumn.Visible = True
        Me.DeleteCacheColumn.VisibleIndex = 7
        Me.DeleteCacheColumn.Width = 20
        '
        'RepositoryItemDeleteColumnButton
        '
        Me.RepositoryItemDeleteColumnButton.AutoHeight = False
        Me.RepositoryItemDeleteColumnButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.RepositoryItemDeleteColumnButton.Name = "RepositoryItemDeleteColumnButton"
        '
        'IndexPositionColumn
        '
        Me.IndexPositionColumn.Caption = "Index Position"
        Me.IndexPositionColumn.FieldName = "IndexPosition"
        Me.IndexPositionColumn.Name = "IndexPositionColumn"
        Me.IndexPositionColumn.Visible = True
        Me.IndexPositionColumn.VisibleIndex = 5
        Me.IndexPositionColumn.Width = 76
        '
        'UseAsInputParameterCheckbox
        '
        Me.UseAsInputParameterCheckbox.AutoHeight = False
        Me.UseAsInputParameterCheckbox.Name = "UseAsInputParameterCheckbox"
        Me.UseAsInputParameterCheckbox.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'RepositoryItemSpinEdit1
        '
        Me.RepositoryItemSpinEdit1.AutoHeight = False
        Me.RepositoryItemSpinEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemSpinEdit1.Name = "RepositoryItemSpinEdit1"
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(492, 462)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 3
        Me.OKButton.Text = "&OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.CausesValidation = False
        Me.CancelButton.Location = New System.Drawing.Point(573, 462)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "&Cancel"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 12)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.AvailableColumnsTab
        Me.XtraTabControl1.Size = New System.Drawing.Size(641, 444)
        Me.XtraTabControl1.TabIndex = 5
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.AvailableColumnsTab, Me.InputParametersTab, Me.PropertiesTab})
        '
        'AvailableColumnsTab
        '
        Me.AvailableColumnsTab.Controls.Add(Me.UseInMemoryCacheCheckbox)
        Me.AvailableColumnsTab.Controls.Add(Me.GroupControl3)
        Me.AvailableColumnsTab.Controls.Add(Me.DatabaseFileLocationTextbox)
        Me.AvailableColumnsTab.Controls.Add(Me.UseCustomCacheLocationCheckbox)
        Me.AvailableColumnsTab.Name = "AvailableColumnsTab"
        Me.AvailableColumnsTab.Size = New System.Drawing.Size(634, 416)
        Me.AvailableColumnsTab.Text = "Available Columns"
        '
        'UseInMemoryCacheCheckbox
        '
        Me.UseInMemoryCacheCheckbox.Location = New System.Drawing.Point(5, 5)
        Me.UseInMemoryCacheCheckbox.Name = "UseInMemoryCacheCheckbox"
        Me.UseInMemoryCacheCheckbox.Properties.Caption = "Use In-Memory Cache"
        Me.UseInMemoryCacheCheckbox.Size = New System.Drawing.Size(138, 18)
        Me.UseInMemoryCacheCheckbox.TabIndex = 6
        '
        'GroupControl3
        '
        Me.GroupControl3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl3.Controls.Add(Me.GridControl1)
        Me.GroupControl3.Location = New System.Drawing.Point(5, 55)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(626, 361)
        Me.GroupControl3.TabIndex = 5
        Me.GroupControl3.Text = "Define Columns"
        '
        'DatabaseFileLocationTextbox
        '
        Me.DatabaseFileLocationTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DatabaseFileLocationTextbox.Enabled = False
        Me.DatabaseFileLocationTextbox.Location = New System.Drawing.Point(202, 29)
        Me.DatabaseFileLocationTextbox.Name = "DatabaseFileLocationTextbox"
        Me.DatabaseFileLocationTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.DatabaseFileLocationTextbox.Size = New System.Drawing.Size(427, 20)
        Me.DatabaseFileLocationTextbox.TabIndex = 4
        '
        'UseCustomCacheLocationCheckbox
        '
        Me.UseCustomCacheLocationCheckbox.Location = New System.Drawing.Point(26, 29)
        Me.UseCustomCacheLocationCheckbox.Name = "UseCustomCacheLocationCheckbox"
        Me.UseCustomCacheLocationCheckbox.Properties.Caption = "Define Custom Cache Location"
        Me.UseCustomCacheLocationCheckbox.Size = New System.Drawing.Size(170, 18)
        Me.UseCustomCacheLocationCheckbox.TabIndex = 3
        '
        'InputParametersTab
        '
        Me.InputParametersTab.Controls.Add(Me.GroupControl2)
        Me.InputParametersTab.Controls.Add(Me.GroupControl1)
        Me.InputParametersTab.Name = "InputParametersTab"
        Me.InputParametersTab.Size = New System.Drawing.Size(634, 415)
        Me.InputParametersTab.Text = "Input Parameters"
        '
        'GroupControl2
        '
        Me.GroupControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl2.Controls.Add(Me.OptimizationLabel)
        Me.GroupControl2.Controls.Add(Me.TestQueryButton)
        Me.GroupControl2.Controls.Add(Me.FilterControl1)
        Me.GroupControl2.Location = New System.Drawing.Point(3, 193)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(628, 219)
        Me.GroupControl2.TabIndex = 4
        Me.GroupControl2.Text = "Input Parameter Conditions"
        '
        'OptimizationLabel
        '
        Me.OptimizationLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OptimizationLabel.Location = New System.Drawing.Point(110, 197)
        Me.OptimizationLabel.Name = "OptimizationLabel"
        Me.OptimizationLabel.Size = New System.Drawing.Size(512, 13)
        Me.OptimizationLabel.TabIndex = 10
        Me.OptimizationLabel.Text = "Optimization tip: Add any equality statements (Equals) before any other statement" & _
    "s (>, <, Not Equal, etc)"
        '
        'TestQueryButton
        '
        Me.TestQueryButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TestQueryButton.Location = New System.Drawing.Point(5, 191)
        Me.TestQueryButton.Name = "TestQueryButton"
        Me.TestQueryButton.Size = New System.Drawing.Size(91, 23)
        Me.TestQueryButton.TabIndex = 9
        Me.TestQueryButton.Text = "Preview Query"
        '
        'FilterControl1
        '
        Me.FilterControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FilterControl1.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.FilterControl1.Location = New System.Drawing.Point(2, 22)
        Me.FilterControl1.Name = "FilterControl1"
        Me.FilterControl1.Size = New System.Drawing.Size(624, 163)
        Me.FilterControl1.TabIndex = 8
        Me.FilterControl1.Text = "FilterControl1"
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.Controls.Add(Me.InputParametersGridControl)
        Me.GroupControl1.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(628, 184)
        Me.GroupControl1.TabIndex = 3
        Me.GroupControl1.Text = "Define Input Parameters"
        '
        'InputParametersGridControl
        '
        Me.InputParametersGridControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InputParametersGridControl.Location = New System.Drawing.Point(2, 22)
        Me.InputParametersGridControl.MainView = Me.InputParametersGridView
        Me.InputParametersGridControl.Name = "InputParametersGridControl"
        Me.InputParametersGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemDeleteInputParameterButton, Me.ParameterNameTextbox})
        Me.InputParametersGridControl.Size = New System.Drawing.Size(624, 160)
        Me.InputParametersGridControl.TabIndex = 2
        Me.InputParametersGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.InputParametersGridView})
        '
        'InputParametersGridView
        '
        Me.InputParametersGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.InputParameterNameColumn, Me.DeleteInputParameterColumn})
        Me.InputParametersGridView.GridControl = Me.InputParametersGridControl
        Me.InputParametersGridView.Name = "InputParametersGridView"
        Me.InputParametersGridView.OptionsCustomization.AllowColumnMoving = False
        Me.InputParametersGridView.OptionsCustomization.AllowFilter = False
        Me.InputParametersGridView.OptionsCustomization.AllowGroup = False
        Me.InputParametersGridView.OptionsCustomization.AllowQuickHideColumns = False
        Me.InputParametersGridView.OptionsCustomization.AllowSort = False
        Me.InputParametersGridView.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.InputParametersGridView.OptionsView.ShowGroupPanel = False
        '
        'InputParameterNameColumn
        '
        Me.InputParameterNameColumn.Caption = "Input Parameter"
        Me.InputParameterNameColumn.ColumnEdit = Me.ParameterNameTextbox
        Me.InputParameterNameColumn.FieldName = "ParameterName"
        Me.InputParameterNameColumn.Name = "InputParameterNameColumn"
        Me.InputParameterNameColumn.Visible = True
        Me.InputParameterNameColumn.VisibleIndex = 0
        Me.InputParameterNameColumn.Width = 476
        '
        'ParameterNameTextbox
        '
        Me.ParameterNameTextbox.AutoHeight = False
        Me.ParameterNameTextbox.Name = "ParameterNameTextbox"
        '
        'DeleteInputParameterColumn
        '
        Me.DeleteInputParameterColumn.ColumnEdit = Me.RepositoryItemDeleteInputParameterButton
        Me.DeleteInputParameterColumn.Name = "DeleteInputParameterColumn"
        Me.DeleteInputParameterColumn.OptionsColumn.ReadOnly = True
        Me.DeleteInputParameterColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.DeleteInputParameterColumn.Visible = True
        Me.DeleteInputParameterColumn.VisibleIndex = 1
        Me.DeleteInputParameterColumn.Width = 50
        '
        'RepositoryItemDeleteInputParameterButton
        '
        Me.RepositoryItemDeleteInputParameterButton.AutoHeight = False
        Me.RepositoryItemDeleteInputParameterButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.RepositoryItemDeleteInputParameterButton.Name = "RepositoryItemDeleteInputParameterButton"
        '
        'PropertiesTab
        '
        Me.PropertiesTab.Controls.Add(Me.CaseSensitiveComparisonCheckbox)
        Me.PropertiesTab.Controls.Add(Me.LabelControl2)
        Me.PropertiesTab.Controls.Add(Me.MultipleMatchPolicyLookupEdit)
        Me.PropertiesTab.Controls.Add(Me.LabelControl1)
        Me.PropertiesTab.Name = "PropertiesTab"
        Me.PropertiesTab.Size = New System.Drawing.Size(634, 415)
        Me.PropertiesTab.Text = "Properties"
        '
        'CaseSensitiveComparisonCheckbox
        '
        Me.CaseSensitiveComparisonCheckbox.Location = New System.Drawing.Point(205, 40)
        Me.CaseSensitiveComparisonCheckbox.Name = "CaseSensitiveComparisonCheckbox"
        Me.CaseSensitiveComparisonCheckbox.Properties.Caption = ""
        Me.CaseSensitiveComparisonCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.CaseSensitiveComparisonCheckbox.TabIndex = 3
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(19, 43)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(180, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Text = "Make All Comparisons Case Sensitive:"
        '
        'MultipleMatchPolicyLookupEdit
        '
        Me.MultipleMatchPolicyLookupEdit.Location = New System.Drawing.Point(207, 14)
        Me.MultipleMatchPolicyLookupEdit.Name = "MultipleMatchPolicyLookupEdit"
        Me.MultipleMatchPolicyLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MultipleMatchPolicyLookupEdit.Properties.NullText = "[Select Policy]"
        Me.MultipleMatchPolicyLookupEdit.Size = New System.Drawing.Size(254, 20)
        Me.MultipleMatchPolicyLookupEdit.TabIndex = 1
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(19, 17)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(126, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "Multiple Row Match Policy:"
        '
        'AdvancedLookupCacheConnectionManagerForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(658, 496)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OKButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(550, 430)
        Me.Name = "AdvancedLookupCacheConnectionManagerForm"
        Me.Text = "Advanced Lookup Cache Connection Manager"
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnNameTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataTypeGridLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnLengthTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnScaleTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnCodePageTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UseAsOutputCheckbox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDeleteColumnButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UseAsInputParameterCheckbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemSpinEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.AvailableColumnsTab.ResumeLayout(False)
        CType(Me.UseInMemoryCacheCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        CType(Me.DatabaseFileLocationTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UseCustomCacheLocationCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.InputParametersTab.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        CType(Me.InputParametersGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputParametersGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ParameterNameTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDeleteInputParameterButton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PropertiesTab.ResumeLayout(False)
        Me.PropertiesTab.PerformLayout()
        CType(Me.CaseSensitiveComparisonCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MultipleMatchPolicyLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataTypeColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LengthColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataTypeGridLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents ScaleColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CodePageColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents AvailableColumnsTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DatabaseFileLocationTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents UseCustomCacheLocationCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents InputParametersTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PropertiesTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UseAsInputParameterCheckbox As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UseAsOutputCheckbox1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents InputParametersGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents InputParametersGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents InputParameterNameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DeleteCacheColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemDeleteColumnButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents DeleteInputParameterColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemDeleteInputParameterButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemSpinEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ColumnNameTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ColumnLengthTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ColumnScaleTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ColumnCodePageTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ParameterNameTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents MultipleMatchPolicyLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CaseSensitiveComparisonCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents UseInMemoryCacheCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents FilterControl1 As DevExpress.XtraEditors.FilterControl
    Friend WithEvents TestQueryButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents IndexPositionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OptimizationLabel As DevExpress.XtraEditors.LabelControl
End Class
