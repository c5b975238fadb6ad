<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColumnsEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.NameColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColumnNameTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.DataTypeColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.DataTypeGridLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Me.LengthColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColumnLengthTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.PrecisionColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.PrecisionTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.ScaleColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColumnScaleTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.CodePageColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ColumnCodePageTextbox = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.DeleteCacheColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemDeleteColumnButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
        Me.IncludeGridColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnNameTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataTypeGridLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnLengthTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrecisionTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnScaleTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColumnCodePageTextbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemDeleteColumnButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 0)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DataTypeGridLookupEdit, Me.RepositoryItemDeleteColumnButton, Me.ColumnLengthTextbox, Me.ColumnScaleTextbox, Me.ColumnCodePageTextbox, Me.ColumnNameTextbox, Me.RepositoryItemCheckEdit1, Me.PrecisionTextbox})
        Me.GridControl1.Size = New System.Drawing.Size(572, 398)
        Me.GridControl1.TabIndex = 29
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.NameColumn, Me.DataTypeColumn, Me.LengthColumn, Me.PrecisionColumn, Me.ScaleColumn, Me.CodePageColumn, Me.DeleteCacheColumn, Me.IncludeGridColumn})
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
        Me.NameColumn.VisibleIndex = 1
        Me.NameColumn.Width = 200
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
        Me.DataTypeColumn.FieldName = "ExpressionDataType"
        Me.DataTypeColumn.Name = "DataTypeColumn"
        Me.DataTypeColumn.Visible = True
        Me.DataTypeColumn.VisibleIndex = 2
        Me.DataTypeColumn.Width = 120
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
        Me.LengthColumn.FieldName = "Length"
        Me.LengthColumn.Name = "LengthColumn"
        Me.LengthColumn.Visible = True
        Me.LengthColumn.VisibleIndex = 3
        Me.LengthColumn.Width = 120
        '
        'ColumnLengthTextbox
        '
        Me.ColumnLengthTextbox.AutoHeight = False
        Me.ColumnLengthTextbox.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.ColumnLengthTextbox.Name = "ColumnLengthTextbox"
        '
        'PrecisionColumn
        '
        Me.PrecisionColumn.Caption = "Precision"
        Me.PrecisionColumn.ColumnEdit = Me.PrecisionTextbox
        Me.PrecisionColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.PrecisionColumn.FieldName = "Precision"
        Me.PrecisionColumn.Name = "PrecisionColumn"
        Me.PrecisionColumn.Visible = True
        Me.PrecisionColumn.VisibleIndex = 4
        '
        'PrecisionTextbox
        '
        Me.PrecisionTextbox.AutoHeight = False
        Me.PrecisionTextbox.Name = "PrecisionTextbox"
        '
        'ScaleColumn
        '
        Me.ScaleColumn.Caption = "Scale"
        Me.ScaleColumn.ColumnEdit = Me.ColumnScaleTextbox
        Me.ScaleColumn.FieldName = "Scale"
        Me.ScaleColumn.Name = "ScaleColumn"
        Me.ScaleColumn.Visible = True
        Me.ScaleColumn.VisibleIndex = 5
        Me.ScaleColumn.Width = 120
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
        Me.CodePageColumn.FieldName = "CodePage"
        Me.CodePageColumn.Name = "CodePageColumn"
        Me.CodePageColumn.Visible = True
        Me.CodePageColumn.VisibleIndex = 6
        Me.CodePageColumn.Width = 127
        '
        'ColumnCodePageTextbox
        '
        Me.ColumnCodePageTextbox.AutoHeight = False
        Me.ColumnCodePageTextbox.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.ColumnCodePageTextbox.Name = "ColumnCodePageTextbox"
        '
        'DeleteCacheColumn
        '
        Me.DeleteCacheColumn.ColumnEdit = Me.RepositoryItemDeleteColumnButton
        Me.DeleteCacheColumn.Name = "DeleteCacheColumn"
        Me.DeleteCacheColumn.OptionsColumn.ReadOnly = True
        Me.DeleteCacheColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.DeleteCacheColumn.Visible = True
        Me.DeleteCacheColumn.VisibleIndex = 7
        '
        'RepositoryItemDeleteColumnButton
        '
        Me.RepositoryItemDeleteColumnButton.AutoHeight = False
        Me.RepositoryItemDeleteColumnButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.RepositoryItemDeleteColumnButton.Name = "RepositoryItemDeleteColumnButton"
        '
        'IncludeGridColumn
        '
        Me.IncludeGridColumn.Caption = "Include"
        Me.IncludeGridColumn.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.IncludeGridColumn.FieldName = "Include"
        Me.IncludeGridColumn.Name = "IncludeGridColumn"
        Me.IncludeGridColumn.Visible = True
        Me.IncludeGridColumn.VisibleIndex = 0
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'ColumnsEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridControl1)
        Me.Name = "ColumnsEditor"
        Me.Size = New System.Drawing.Size(572, 398)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnNameTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataTypeGridLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnLengthTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrecisionTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnScaleTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColumnCodePageTextbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemDeleteColumnButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColumnNameTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents DataTypeColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataTypeGridLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents LengthColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColumnLengthTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents ScaleColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColumnScaleTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents CodePageColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColumnCodePageTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents DeleteCacheColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemDeleteColumnButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents UseAsOutputCheckbox1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents IncludeGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents PrecisionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrecisionTextbox As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit

End Class
