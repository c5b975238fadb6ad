#Region "Imports"

Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.DataTransformationServices.Controls.ModalMessageBox

#End Region

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code"

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.NameColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.ActionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemLookUpEditAction = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.ExpressionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemButtonEditExpresion = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.DataTypeColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemLookUpEditDataTypeOrNames = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.LengthColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTextEditNumeric1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.PrecisionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ScaleColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CodePageColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GroupByColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.DeleteButton = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemDeleteButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.SortOrderColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemDateEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.RepositoryItemCalcEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCalcEdit()
        Me.RepositoryItemLookUpEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.RepositoryItemTextEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RepositoryItemTextEdit3 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.RepositoryItemButtonEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.OKButton = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.cmdQuickTest = New DevExpress.XtraEditors.SimpleButton()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.SplitContainerControl2 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.ColumnBrowser1 = New ZENMEFEN.TaskFactory.ColumnBrowser()
        Me.FunctionBrowser1 = New ZENMEFEN.TaskFactory.FunctionBrowser()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.xtraTabPageGeneral = New DevExpress.XtraTab.XtraTabPage()
        Me.pnlPortDescription = New System.Windows.Forms.Panel()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.txtPortDesc = New DevExpress.XtraEditors.MemoEdit()
        Me.CommonToolbar1 = New ZENMEFEN.TaskFactory.CommonToolbar()
        Me.xtraTabPageAdvanced = New DevExpress.XtraTab.XtraTabPage()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.upDownMaxErrorsToSkip = New System.Windows.Forms.NumericUpDown()
        Me.cmbErrorOptions = New DevExpress.XtraEditors.LookUpEdit()
        Me.cmbDataTruncateOptions = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.upDownMaxWarnings = New System.Windows.Forms.NumericUpDown()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.chkSortedInput = New DevExpress.XtraEditors.CheckEdit()
        Me.cmdValidate = New DevExpress.XtraEditors.SimpleButton()
        Me.DefaultOutputNameLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DefaultOutputNameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.RepositoryItemLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.RepositoryItemButtonEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.RepositoryItemLookUpEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.SendRowsMatchingOutputCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEditAction, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEditExpresion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEditDataTypeOrNames, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEditNumeric1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDeleteButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDateEdit1.VistaTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCalcEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEdit3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl2.SuspendLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.xtraTabPageGeneral.SuspendLayout()
        Me.pnlPortDescription.SuspendLayout()
        CType(Me.txtPortDesc.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.xtraTabPageAdvanced.SuspendLayout()
        CType(Me.upDownMaxErrorsToSkip, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbErrorOptions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbDataTruncateOptions.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.upDownMaxWarnings, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSortedInput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefaultOutputNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SendRowsMatchingOutputCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.AllowDrop = True
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.EmbeddedNavigator.AllowDrop = True
        Me.GridControl1.Location = New System.Drawing.Point(0, 23)
        Me.GridControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.GridControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemButtonEditExpresion, Me.RepositoryItemLookUpEditDataTypeOrNames, Me.RepositoryItemTextEditNumeric1, Me.RepositoryItemDeleteButton, Me.RepositoryItemLookUpEditAction, Me.RepositoryItemCheckEdit1, Me.RepositoryItemTextEdit1, Me.RepositoryItemDateEdit1, Me.RepositoryItemCalcEdit1, Me.RepositoryItemLookUpEdit3})
        Me.GridControl1.Size = New System.Drawing.Size(800, 151)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.NameColumn, Me.ActionColumn, Me.ExpressionColumn, Me.DataTypeColumn, Me.LengthColumn, Me.PrecisionColumn, Me.ScaleColumn, Me.CodePageColumn, Me.GroupByColumn, Me.DeleteButton, Me.SortOrderColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsNavigation.AutoFocusNewRow = True
        Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.GridView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.SortOrderColumn, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'NameColumn
        '
        Me.NameColumn.Caption = "Name"
        Me.NameColumn.ColumnEdit = Me.RepositoryItemTextEdit1
        Me.NameColumn.FieldName = "Name"
        Me.NameColumn.MinWidth = 10
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.NameColumn.OptionsColumn.FixedWidth = True
        Me.NameColumn.OptionsFilter.AllowAutoFilter = False
        Me.NameColumn.OptionsFilter.AllowFilter = False
        Me.NameColumn.Visible = True
        Me.NameColumn.VisibleIndex = 0
        Me.NameColumn.Width = 99
        '
        'RepositoryItemTextEdit1
        '
        Me.RepositoryItemTextEdit1.AutoHeight = False
        Me.RepositoryItemTextEdit1.Name = "RepositoryItemTextEdit1"
        '
        'ActionColumn
        '
        Me.ActionColumn.Caption = "Action"
        Me.ActionColumn.ColumnEdit = Me.RepositoryItemLookUpEditAction
        Me.ActionColumn.FieldName = "ColumnAction"
        Me.ActionColumn.MinWidth = 10
        Me.ActionColumn.Name = "ActionColumn"
        Me.ActionColumn.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.ActionColumn.OptionsColumn.AllowMove = False
        Me.ActionColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.ActionColumn.OptionsColumn.FixedWidth = True
        Me.ActionColumn.OptionsFilter.AllowAutoFilter = False
        Me.ActionColumn.OptionsFilter.AllowFilter = False
        Me.ActionColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedCell
        Me.ActionColumn.Visible = True
        Me.ActionColumn.VisibleIndex = 1
        Me.ActionColumn.Width = 116
        '
        'RepositoryItemLookUpEditAction
        '
        Me.RepositoryItemLookUpEditAction.AutoHeight = False
        Me.RepositoryItemLookUpEditAction.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEditAction.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemLookUpEditAction.Name = "RepositoryItemLookUpEditAction"
        Me.RepositoryItemLookUpEditAction.NullText = "<add as new column>"
        '
        'ExpressionColumn
        '
        Me.ExpressionColumn.Caption = "Expression"
        Me.ExpressionColumn.ColumnEdit = Me.RepositoryItemButtonEditExpresion
        Me.ExpressionColumn.FieldName = "Expression"
        Me.ExpressionColumn.MinWidth = 10
        Me.ExpressionColumn.Name = "ExpressionColumn"
        Me.ExpressionColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.ExpressionColumn.OptionsFilter.AllowAutoFilter = False
        Me.ExpressionColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedCell
        Me.ExpressionColumn.Visible = True
        Me.ExpressionColumn.VisibleIndex = 2
        Me.ExpressionColumn.Width = 166
        '
        'RepositoryItemButtonEditExpresion
        '
        Me.RepositoryItemButtonEditExpresion.AutoHeight = False
        Me.RepositoryItemButtonEditExpresion.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemButtonEditExpresion.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemButtonEditExpresion.Mask.EditMask = "0"
        Me.RepositoryItemButtonEditExpresion.Name = "RepositoryItemButtonEditExpresion"
        '
        'DataTypeColumn
        '
        Me.DataTypeColumn.Caption = "Data Type"
        Me.DataTypeColumn.ColumnEdit = Me.RepositoryItemLookUpEditDataTypeOrNames
        Me.DataTypeColumn.FieldName = "DataType"
        Me.DataTypeColumn.MinWidth = 10
        Me.DataTypeColumn.Name = "DataTypeColumn"
        Me.DataTypeColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DataTypeColumn.OptionsColumn.FixedWidth = True
        Me.DataTypeColumn.OptionsFilter.AllowAutoFilter = False
        Me.DataTypeColumn.OptionsFilter.AllowFilter = False
        Me.DataTypeColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedCell
        Me.DataTypeColumn.Visible = True
        Me.DataTypeColumn.VisibleIndex = 3
        Me.DataTypeColumn.Width = 101
        '
        'RepositoryItemLookUpEditDataTypeOrNames
        '
        Me.RepositoryItemLookUpEditDataTypeOrNames.AutoHeight = False
        Me.RepositoryItemLookUpEditDataTypeOrNames.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEditDataTypeOrNames.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemLookUpEditDataTypeOrNames.Name = "RepositoryItemLookUpEditDataTypeOrNames"
        Me.RepositoryItemLookUpEditDataTypeOrNames.NullText = "<Select Datatype>"
        '
        'LengthColumn
        '
        Me.LengthColumn.Caption = "Length"
        Me.LengthColumn.ColumnEdit = Me.RepositoryItemTextEditNumeric1
        Me.LengthColumn.FieldName = "Length"
        Me.LengthColumn.MaxWidth = 55
        Me.LengthColumn.MinWidth = 10
        Me.LengthColumn.Name = "LengthColumn"
        Me.LengthColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.LengthColumn.OptionsColumn.FixedWidth = True
        Me.LengthColumn.OptionsFilter.AllowAutoFilter = False
        Me.LengthColumn.OptionsFilter.AllowFilter = False
        Me.LengthColumn.Visible = True
        Me.LengthColumn.VisibleIndex = 4
        Me.LengthColumn.Width = 55
        '
        'RepositoryItemTextEditNumeric1
        '
        Me.RepositoryItemTextEditNumeric1.AutoHeight = False
        Me.RepositoryItemTextEditNumeric1.Name = "RepositoryItemTextEditNumeric1"
        '
        'PrecisionColumn
        '
        Me.PrecisionColumn.Caption = "Precision"
        Me.PrecisionColumn.ColumnEdit = Me.RepositoryItemTextEditNumeric1
        Me.PrecisionColumn.FieldName = "Precision"
        Me.PrecisionColumn.MaxWidth = 65
        Me.PrecisionColumn.MinWidth = 10
        Me.PrecisionColumn.Name = "PrecisionColumn"
        Me.PrecisionColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.PrecisionColumn.OptionsColumn.FixedWidth = True
        Me.PrecisionColumn.OptionsFilter.AllowAutoFilter = False
        Me.PrecisionColumn.OptionsFilter.AllowFilter = False
        Me.PrecisionColumn.Visible = True
        Me.PrecisionColumn.VisibleIndex = 5
        Me.PrecisionColumn.Width = 64
        '
        'ScaleColumn
        '
        Me.ScaleColumn.Caption = "Scale"
        Me.ScaleColumn.ColumnEdit = Me.RepositoryItemTextEditNumeric1
        Me.ScaleColumn.FieldName = "Scale"
        Me.ScaleColumn.MaxWidth = 60
        Me.ScaleColumn.MinWidth = 10
        Me.ScaleColumn.Name = "ScaleColumn"
        Me.ScaleColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.ScaleColumn.OptionsColumn.FixedWidth = True
        Me.ScaleColumn.OptionsFilter.AllowAutoFilter = False
        Me.ScaleColumn.OptionsFilter.AllowFilter = False
        Me.ScaleColumn.Visible = True
        Me.ScaleColumn.VisibleIndex = 6
        Me.ScaleColumn.Width = 45
        '
        'CodePageColumn
        '
        Me.CodePageColumn.Caption = "CodePage"
        Me.CodePageColumn.ColumnEdit = Me.RepositoryItemTextEditNumeric1
        Me.CodePageColumn.FieldName = "CodePage"
        Me.CodePageColumn.MaxWidth = 70
        Me.CodePageColumn.MinWidth = 10
        Me.CodePageColumn.Name = "CodePageColumn"
        Me.CodePageColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.CodePageColumn.OptionsColumn.FixedWidth = True
        Me.CodePageColumn.OptionsFilter.AllowAutoFilter = False
        Me.CodePageColumn.OptionsFilter.AllowFilter = False
        Me.CodePageColumn.Visible = True
        Me.CodePageColumn.VisibleIndex = 7
        Me.CodePageColumn.Width = 70
        '
        'GroupByColumn
        '
        Me.GroupByColumn.Caption = "Group By"
        Me.GroupByColumn.ColumnEdit = Me.RepositoryItemCheckEdit2
        Me.GroupByColumn.FieldName = "GroupBy"
        Me.GroupByColumn.MinWidth = 10
        Me.GroupByColumn.Name = "GroupByColumn"
        Me.GroupByColumn.OptionsColumn.AllowMove = False
        Me.GroupByColumn.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.GroupByColumn.OptionsColumn.FixedWidth = True
        Me.GroupByColumn.OptionsFilter.AllowAutoFilter = False
        Me.GroupByColumn.OptionsFilter.AllowFilter = False
        Me.GroupByColumn.Visible = True
        Me.GroupByColumn.VisibleIndex = 8
        Me.GroupByColumn.Width = 62
        '
        'RepositoryItemCheckEdit2
        '
        Me.RepositoryItemCheckEdit2.AutoHeight = False
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        '
        'DeleteButton
        '
        Me.DeleteButton.ColumnEdit = Me.RepositoryItemDeleteButton
        Me.DeleteButton.Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        Me.DeleteButton.MaxWidth = 20
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.OptionsColumn.AllowMove = False
        Me.DeleteButton.OptionsColumn.AllowSize = False
        Me.DeleteButton.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.DeleteButton.OptionsColumn.FixedWidth = True
        Me.DeleteButton.OptionsColumn.ReadOnly = True
        Me.DeleteButton.OptionsColumn.ShowInCustomizationForm = False
        Me.DeleteButton.OptionsFilter.AllowAutoFilter = False
        Me.DeleteButton.OptionsFilter.AllowFilter = False
        Me.DeleteButton.Visible = True
        Me.DeleteButton.VisibleIndex = 9
        Me.DeleteButton.Width = 20
        '
        'RepositoryItemDeleteButton
        '
        Me.RepositoryItemDeleteButton.AutoHeight = False
        Me.RepositoryItemDeleteButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete, "", -1, True, True, True, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, "", Nothing, Nothing, True)})
        Me.RepositoryItemDeleteButton.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemDeleteButton.Name = "RepositoryItemDeleteButton"
        '
        'SortOrderColumn
        '
        Me.SortOrderColumn.Caption = "SortOrder"
        Me.SortOrderColumn.FieldName = "SortOrder"
        Me.SortOrderColumn.Name = "SortOrderColumn"
        Me.SortOrderColumn.OptionsFilter.AllowAutoFilter = False
        Me.SortOrderColumn.OptionsFilter.AllowFilter = False
        Me.SortOrderColumn.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'RepositoryItemDateEdit1
        '
        Me.RepositoryItemDateEdit1.AutoHeight = False
        Me.RepositoryItemDateEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemDateEdit1.Name = "RepositoryItemDateEdit1"
        Me.RepositoryItemDateEdit1.VistaTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        '
        'RepositoryItemCalcEdit1
        '
        Me.RepositoryItemCalcEdit1.AutoHeight = False
        Me.RepositoryItemCalcEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemCalcEdit1.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.RepositoryItemCalcEdit1.Name = "RepositoryItemCalcEdit1"
        '
        'RepositoryItemLookUpEdit3
        '
        Me.RepositoryItemLookUpEdit3.AutoHeight = False
        Me.RepositoryItemLookUpEdit3.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEdit3.Name = "RepositoryItemLookUpEdit3"
        '
        'RepositoryItemTextEdit2
        '
        Me.RepositoryItemTextEdit2.AutoHeight = False
        Me.RepositoryItemTextEdit2.Name = "RepositoryItemTextEdit2"
        '
        'RepositoryItemTextEdit3
        '
        Me.RepositoryItemTextEdit3.AutoHeight = False
        Me.RepositoryItemTextEdit3.Mask.EditMask = "##########"
        Me.RepositoryItemTextEdit3.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RepositoryItemTextEdit3.Mask.ShowPlaceHolders = False
        Me.RepositoryItemTextEdit3.Name = "RepositoryItemTextEdit3"
        '
        'RepositoryItemButtonEdit2
        '
        Me.RepositoryItemButtonEdit2.AutoHeight = False
        Me.RepositoryItemButtonEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete, "", -1, True, True, True, DevExpress.XtraEditors.ImageLocation.MiddleCenter, Nothing, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject2, "", Nothing, Nothing, True)})
        Me.RepositoryItemButtonEdit2.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemButtonEdit2.Name = "RepositoryItemButtonEdit2"
        '
        'OKButton
        '
        Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OKButton.Location = New System.Drawing.Point(650, 26)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(74, 23)
        Me.OKButton.TabIndex = 1
        Me.OKButton.Text = "&OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(730, 26)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(74, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdQuickTest
        '
        Me.cmdQuickTest.Location = New System.Drawing.Point(128, 3)
        Me.cmdQuickTest.Name = "cmdQuickTest"
        Me.cmdQuickTest.Size = New System.Drawing.Size(233, 20)
        Me.cmdQuickTest.TabIndex = 3
        Me.cmdQuickTest.Text = "Test Expression (Using Placeholder Values)"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.SplitContainerControl2)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.XtraTabControl1)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(807, 429)
        Me.SplitContainerControl1.SplitterPosition = 185
        Me.SplitContainerControl1.TabIndex = 4
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'SplitContainerControl2
        '
        Me.SplitContainerControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl2.Name = "SplitContainerControl2"
        '
        'SplitContainerControl2.Panel1
        '
        Me.SplitContainerControl2.Panel1.Controls.Add(Me.ColumnBrowser1)
        Me.SplitContainerControl2.Panel1.Text = "Panel1"
        '
        'SplitContainerControl2.Panel2
        '
        Me.SplitContainerControl2.Panel2.Controls.Add(Me.FunctionBrowser1)
        Me.SplitContainerControl2.Panel2.Text = "Panel2"
        Me.SplitContainerControl2.Size = New System.Drawing.Size(807, 185)
        Me.SplitContainerControl2.SplitterPosition = 255
        Me.SplitContainerControl2.TabIndex = 2
        Me.SplitContainerControl2.Text = "SplitContainerControl2"
        '
        'ColumnBrowser1
        '
        Me.ColumnBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColumnBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.ColumnBrowser1.Name = "ColumnBrowser1"
        Me.ColumnBrowser1.Size = New System.Drawing.Size(255, 185)
        Me.ColumnBrowser1.TabIndex = 0
        '
        'FunctionBrowser1
        '
        Me.FunctionBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.FunctionBrowser1.Name = "FunctionBrowser1"
        Me.FunctionBrowser1.Size = New System.Drawing.Size(546, 185)
        Me.FunctionBrowser1.TabIndex = 0
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.xtraTabPageGeneral
        Me.XtraTabControl1.Size = New System.Drawing.Size(807, 238)
        Me.XtraTabControl1.TabIndex = 8
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.xtraTabPageGeneral, Me.xtraTabPageAdvanced})
        '
        'xtraTabPageGeneral
        '
        Me.xtraTabPageGeneral.Controls.Add(Me.GridControl1)
        Me.xtraTabPageGeneral.Controls.Add(Me.pnlPortDescription)
        Me.xtraTabPageGeneral.Controls.Add(Me.CommonToolbar1)
        Me.xtraTabPageGeneral.Name = "xtraTabPageGeneral"
        Me.xtraTabPageGeneral.Size = New System.Drawing.Size(800, 210)
        Me.xtraTabPageGeneral.Text = "General"
        '
        'pnlPortDescription
        '
        Me.pnlPortDescription.Controls.Add(Me.LabelControl6)
        Me.pnlPortDescription.Controls.Add(Me.txtPortDesc)
        Me.pnlPortDescription.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPortDescription.Enabled = False
        Me.pnlPortDescription.Location = New System.Drawing.Point(0, 174)
        Me.pnlPortDescription.Name = "pnlPortDescription"
        Me.pnlPortDescription.Size = New System.Drawing.Size(800, 36)
        Me.pnlPortDescription.TabIndex = 11
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(4, 6)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl6.TabIndex = 9
        Me.LabelControl6.Text = "Description"
        '
        'txtPortDesc
        '
        Me.txtPortDesc.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPortDesc.Location = New System.Drawing.Point(62, 4)
        Me.txtPortDesc.Name = "txtPortDesc"
        Me.txtPortDesc.Size = New System.Drawing.Size(800, 30)
        Me.txtPortDesc.TabIndex = 10
        '
        'CommonToolbar1
        '
        Me.CommonToolbar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.CommonToolbar1.Location = New System.Drawing.Point(0, 0)
        Me.CommonToolbar1.Name = "CommonToolbar1"
        Me.CommonToolbar1.ShowCopy = False
        Me.CommonToolbar1.ShowCut = False
        Me.CommonToolbar1.ShowDelete = False
        Me.CommonToolbar1.ShowEdit = False
        Me.CommonToolbar1.ShowFontMinus = False
        Me.CommonToolbar1.ShowFontPlus = False
        Me.CommonToolbar1.ShowMoveDown = False
        Me.CommonToolbar1.ShowMoveUp = False
        Me.CommonToolbar1.ShowNew = False
        Me.CommonToolbar1.ShowPaste = False
        Me.CommonToolbar1.ShowRedo = False
        Me.CommonToolbar1.ShowUndo = False
        Me.CommonToolbar1.Size = New System.Drawing.Size(800, 23)
        Me.CommonToolbar1.TabIndex = 1
        '
        'xtraTabPageAdvanced
        '
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl8)
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl7)
        Me.xtraTabPageAdvanced.Controls.Add(Me.upDownMaxErrorsToSkip)
        Me.xtraTabPageAdvanced.Controls.Add(Me.cmbErrorOptions)
        Me.xtraTabPageAdvanced.Controls.Add(Me.cmbDataTruncateOptions)
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl5)
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl4)
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl3)
        Me.xtraTabPageAdvanced.Controls.Add(Me.upDownMaxWarnings)
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl2)
        Me.xtraTabPageAdvanced.Controls.Add(Me.LabelControl1)
        Me.xtraTabPageAdvanced.Controls.Add(Me.chkSortedInput)
        Me.xtraTabPageAdvanced.Name = "xtraTabPageAdvanced"
        Me.xtraTabPageAdvanced.Size = New System.Drawing.Size(800, 210)
        Me.xtraTabPageAdvanced.Text = "Advanced"
        '
        'LabelControl8
        '
        Me.LabelControl8.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl8.Appearance.Options.UseFont = True
        Me.LabelControl8.Location = New System.Drawing.Point(210, 114)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(588, 13)
        Me.LabelControl8.TabIndex = 35
        Me.LabelControl8.Text = "Maximum how many warnings you want to show in the execution log when you have erro" & _
            "rs or data truncation. 0=Show All"
        '
        'LabelControl7
        '
        Me.LabelControl7.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl7.Appearance.Options.UseFont = True
        Me.LabelControl7.Location = New System.Drawing.Point(15, 93)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(100, 13)
        Me.LabelControl7.TabIndex = 34
        Me.LabelControl7.Text = "Max Errors to Ignore"
        '
        'upDownMaxErrorsToSkip
        '
        Me.upDownMaxErrorsToSkip.Location = New System.Drawing.Point(127, 86)
        Me.upDownMaxErrorsToSkip.Maximum = New Decimal(New Integer() {1215752192, 23, 0, 0})
        Me.upDownMaxErrorsToSkip.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.upDownMaxErrorsToSkip.Name = "upDownMaxErrorsToSkip"
        Me.upDownMaxErrorsToSkip.Size = New System.Drawing.Size(76, 20)
        Me.upDownMaxErrorsToSkip.TabIndex = 33
        '
        'cmbErrorOptions
        '
        Me.cmbErrorOptions.Location = New System.Drawing.Point(127, 56)
        Me.cmbErrorOptions.Name = "cmbErrorOptions"
        Me.cmbErrorOptions.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbErrorOptions.Properties.NullText = ""
        Me.cmbErrorOptions.Size = New System.Drawing.Size(240, 20)
        Me.cmbErrorOptions.TabIndex = 32
        '
        'cmbDataTruncateOptions
        '
        Me.cmbDataTruncateOptions.Location = New System.Drawing.Point(127, 30)
        Me.cmbDataTruncateOptions.Name = "cmbDataTruncateOptions"
        Me.cmbDataTruncateOptions.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbDataTruncateOptions.Properties.NullText = ""
        Me.cmbDataTruncateOptions.Size = New System.Drawing.Size(240, 20)
        Me.cmbDataTruncateOptions.TabIndex = 31
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl5.Appearance.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Appearance.Options.UseForeColor = True
        Me.LabelControl5.Location = New System.Drawing.Point(14, 11)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(459, 13)
        Me.LabelControl5.TabIndex = 16
        Me.LabelControl5.Text = "Note: Below options will override any column level row disposition options for err" & _
            "or or truncation"
        '
        'LabelControl4
        '
        Me.LabelControl4.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl4.Appearance.Options.UseFont = True
        Me.LabelControl4.Location = New System.Drawing.Point(210, 88)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(390, 13)
        Me.LabelControl4.TabIndex = 15
        Me.LabelControl4.Text = "How many errors to ignore before failing component. Enter -1 to Ignore All Errors" & _
            ""
        '
        'LabelControl3
        '
        Me.LabelControl3.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl3.Appearance.Options.UseFont = True
        Me.LabelControl3.Location = New System.Drawing.Point(15, 115)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl3.TabIndex = 14
        Me.LabelControl3.Text = "Max Warnings"
        '
        'upDownMaxWarnings
        '
        Me.upDownMaxWarnings.Location = New System.Drawing.Point(127, 112)
        Me.upDownMaxWarnings.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.upDownMaxWarnings.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.upDownMaxWarnings.Name = "upDownMaxWarnings"
        Me.upDownMaxWarnings.Size = New System.Drawing.Size(76, 20)
        Me.upDownMaxWarnings.TabIndex = 12
        Me.upDownMaxWarnings.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(15, 62)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(41, 13)
        Me.LabelControl2.TabIndex = 8
        Me.LabelControl2.Text = "On Error"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(15, 37)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(68, 13)
        Me.LabelControl1.TabIndex = 7
        Me.LabelControl1.Text = "On Truncation"
        '
        'chkSortedInput
        '
        Me.chkSortedInput.Location = New System.Drawing.Point(13, 134)
        Me.chkSortedInput.Name = "chkSortedInput"
        Me.chkSortedInput.Properties.Caption = "Sorted Input (""Group By"" columns are sorted from upstream in the same order they " & _
            "appear in the list)"
        Me.chkSortedInput.Size = New System.Drawing.Size(540, 18)
        Me.chkSortedInput.TabIndex = 0
        '
        'cmdValidate
        '
        Me.cmdValidate.Location = New System.Drawing.Point(3, 3)
        Me.cmdValidate.Name = "cmdValidate"
        Me.cmdValidate.Size = New System.Drawing.Size(119, 20)
        Me.cmdValidate.TabIndex = 5
        Me.cmdValidate.Text = "Validate All"
        '
        'DefaultOutputNameLabel
        '
        Me.DefaultOutputNameLabel.Location = New System.Drawing.Point(9, 32)
        Me.DefaultOutputNameLabel.Name = "DefaultOutputNameLabel"
        Me.DefaultOutputNameLabel.Size = New System.Drawing.Size(102, 13)
        Me.DefaultOutputNameLabel.TabIndex = 6
        Me.DefaultOutputNameLabel.Text = "Default Output Name"
        Me.DefaultOutputNameLabel.Visible = False
        '
        'DefaultOutputNameTextbox
        '
        Me.DefaultOutputNameTextbox.EditValue = "Default Output"
        Me.DefaultOutputNameTextbox.Location = New System.Drawing.Point(128, 29)
        Me.DefaultOutputNameTextbox.Name = "DefaultOutputNameTextbox"
        Me.DefaultOutputNameTextbox.Size = New System.Drawing.Size(233, 20)
        Me.DefaultOutputNameTextbox.TabIndex = 7
        Me.DefaultOutputNameTextbox.Visible = False
        '
        'RepositoryItemLookUpEdit1
        '
        Me.RepositoryItemLookUpEdit1.AutoHeight = False
        Me.RepositoryItemLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemLookUpEdit1.Name = "RepositoryItemLookUpEdit1"
        Me.RepositoryItemLookUpEdit1.NullText = "<add as new column>"
        '
        'RepositoryItemButtonEdit1
        '
        Me.RepositoryItemButtonEdit1.AutoHeight = False
        Me.RepositoryItemButtonEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.RepositoryItemButtonEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemButtonEdit1.Mask.EditMask = "0"
        Me.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1"
        '
        'RepositoryItemLookUpEdit2
        '
        Me.RepositoryItemLookUpEdit2.AutoHeight = False
        Me.RepositoryItemLookUpEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEdit2.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.RepositoryItemLookUpEdit2.Name = "RepositoryItemLookUpEdit2"
        Me.RepositoryItemLookUpEdit2.NullText = "<Select Datatype>"
        '
        'SendRowsMatchingOutputCheckbox
        '
        Me.SendRowsMatchingOutputCheckbox.Location = New System.Drawing.Point(367, 29)
        Me.SendRowsMatchingOutputCheckbox.Name = "SendRowsMatchingOutputCheckbox"
        Me.SendRowsMatchingOutputCheckbox.Properties.Caption = "Send Rows To All Matching Outputs"
        Me.SendRowsMatchingOutputCheckbox.Size = New System.Drawing.Size(277, 18)
        Me.SendRowsMatchingOutputCheckbox.TabIndex = 8
        Me.SendRowsMatchingOutputCheckbox.Tag = "Setting this to true will send a row to each output where the condition is met, in" & _
            "stead of the sending the row to only the first output where the condition is met."
        Me.SendRowsMatchingOutputCheckbox.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmdValidate)
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.OKButton)
        Me.Panel1.Controls.Add(Me.cmdQuickTest)
        Me.Panel1.Controls.Add(Me.DefaultOutputNameLabel)
        Me.Panel1.Controls.Add(Me.SendRowsMatchingOutputCheckbox)
        Me.Panel1.Controls.Add(Me.DefaultOutputNameTextbox)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 429)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(807, 54)
        Me.Panel1.TabIndex = 10
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.SplitContainerControl1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(807, 429)
        Me.Panel2.TabIndex = 11
        '
        'AdvancedExpressionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "AdvancedExpressionControl"
        Me.Size = New System.Drawing.Size(807, 483)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEditAction, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEditExpresion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEditDataTypeOrNames, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEditNumeric1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDeleteButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit1.VistaTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDateEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCalcEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEdit3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl2.ResumeLayout(False)
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.xtraTabPageGeneral.ResumeLayout(False)
        Me.pnlPortDescription.ResumeLayout(False)
        Me.pnlPortDescription.PerformLayout()
        CType(Me.txtPortDesc.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.xtraTabPageAdvanced.ResumeLayout(False)
        Me.xtraTabPageAdvanced.PerformLayout()
        CType(Me.upDownMaxErrorsToSkip, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbErrorOptions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbDataTruncateOptions.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.upDownMaxWarnings, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSortedInput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefaultOutputNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SendRowsMatchingOutputCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
