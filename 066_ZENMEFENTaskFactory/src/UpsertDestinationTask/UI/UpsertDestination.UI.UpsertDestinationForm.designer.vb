Namespace UpsertDestinationTask.UI
Partial Class UpsertDestinationForm
    Inherits MappedColumnsBaseForm

    Friend WithEvents cboDestinationTableName As System.Windows.Forms.ComboBox
    Friend WithEvents cboDestinationConnectionManager As System.Windows.Forms.ComboBox
    Friend WithEvents cboLvwColumnMappings As System.Windows.Forms.ComboBox
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MappingsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnCancelNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblDestinationTableName As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents UpdateRowCountVariableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents InsertRowCountVariableComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CommandTimeoutTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents GeneralTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AdvancedTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UpdateActionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents InsertActionCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DmlActionsLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeleteMethodTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeleteMethodColumnValueTextBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UpdateMethodTabPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UpdateMethodGroupBox As DevExpress.XtraEditors.GroupControl
    Friend WithEvents UpdateGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TreeList1 As DevExpress.XtraTreeList.TreeList
    Friend WithEvents UpdateMethodComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents UpdateMethodSourceColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents UpdateMethodDestinationColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SingleColumnPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DestinationUpdateMethodColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SourceUpdateMethodColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PostUpdateColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DeleteMethodComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DeleteRowUpdateColumnComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DeleteMethodUpdateRowPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents chkEnableIdentityInsert As DevExpress.XtraEditors.CheckEdit
End Class
End Namespace
