Partial Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataTypeColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LengthColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ExpressionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemButtonEditExpresion As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemLookUpEditDataTypeOrNames As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents PrecisionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ScaleColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CodePageColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEditNumeric1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents cmdQuickTest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents DeleteButton As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemDeleteButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents SplitContainerControl2 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents ColumnBrowser1 As ColumnBrowser
    Friend WithEvents FunctionBrowser1 As FunctionBrowser
    Friend WithEvents ActionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemLookUpEditAction As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents GroupByColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents cmdValidate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SortOrderColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DefaultOutputNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DefaultOutputNameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CommonToolbar1 As CommonToolbar
    Friend WithEvents RepositoryItemDateEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents RepositoryItemCalcEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCalcEdit
    Friend WithEvents xtraTabPageAdvanced As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents xtraTabPageGeneral As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents chkSortedInput As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepositoryItemButtonEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
End Class
