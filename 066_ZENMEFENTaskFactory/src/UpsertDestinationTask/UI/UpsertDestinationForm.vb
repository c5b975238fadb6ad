' Declares the state and controls of a Windows Forms editor for an Integration Services pipeline
' component, built on the shared mapped-columns base form. The read-only fields hold what the
' editor works against: the package's connections and variables, the component's metadata, its
' design-time wrapper and a service provider. The writable fields hold the user's working choices,
' such as the column mappings, the selected connection and table, cached variable items and copied
' external metadata columns, plus loading and initialized flags. The controls cover a
' key/input/destination mapping grid, row flag values, table access options, a temp table
' definition editor, and before and after script editors that each have a fail checkbox.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.Common
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities

Namespace UpsertDestinationTask.UI
    Partial Public Class UpsertDestinationForm
        Inherits ZENMEFEN.TaskFactory.MappedColumnsBaseForm

#Region " Fields "
        ''' <summary>
        ''' ReadOnly means these references can be set only in a declaration or a constructor of
        ''' this class, so they stay fixed for the life of the form.
        ''' </summary>
        Private ReadOnly _connections As Connections
        Private ReadOnly _variables As Variables
        ''' <summary>
        ''' Pipeline metadata of the component being edited: its inputs, outputs and external
        ''' metadata columns.
        ''' </summary>
        Private ReadOnly _componentMetaData As IDTSComponentMetaData100
        ''' <summary>
        ''' Design-time wrapper of the component, the interface a pipeline editor uses to change
        ''' component properties and metadata.
        ''' </summary>
        Private ReadOnly _designTimeComponent As CManagedComponentWrapper
        ''' <summary>
        ''' Not ReadOnly, so any method of the class may replace the whole table, not only change
        ''' its rows.
        ''' </summary>
        Private _columnsTable As DataTable
        ''' <summary>
        ''' General mappings and update mappings are kept in two separate lists, so changing the
        ''' contents of one list does not change the other.
        ''' </summary>
        Private _columnMappings As List(Of ColumnMapping)
        Private _updateColumnMappings As List(Of ColumnMapping)
        Private ReadOnly _serviceProvider As IServiceProvider
        Private _selectedConnectionName As String
        Private _selectedTableName As String
        ''' <summary>
        ''' Placeholder text for the row flag column choice, defined once as a constant; any code
        ''' that looks for it must use exactly this text.
        ''' </summary>
        Private Const SelectRowFlagColumnText As String = "<Select Row Flag Column>"
        ''' <summary>
        ''' Both flags start as False, as every Boolean field does, until some code of the class
        ''' sets them.
        ''' </summary>
        Private _isLoading As Boolean
        Private _isInitialized As Boolean
        ''' <summary>
        ''' Cached items for the variable-based choices on the form, such as the table variable
        ''' combo box.
        ''' </summary>
        Private _variableItems As List(Of ListItem)
        ''' <summary>
        ''' Copies of the destination's external metadata columns, kept apart from the live metadata
        ''' held in the component metadata field.
        ''' </summary>
        Private _externalMetadataColumns As List(Of ExternalMetadataColumnCopy)
#End Region

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' WithEvents lets methods of this class handle the control's events through Handles
        ''' clauses.
        ''' </summary>
        Friend WithEvents CommitTransactionCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
        Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
        ''' <summary>
        ''' The key, input and destination grid columns together describe one mapping row: whether
        ''' the column is a key, which input column feeds it, and which destination column it fills.
        ''' </summary>
        Friend WithEvents KeyColumn As DevExpress.XtraGrid.Columns.GridColumn
        Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
        Friend WithEvents InputColumn As DevExpress.XtraGrid.Columns.GridColumn
        Friend WithEvents DestinationColumn As DevExpress.XtraGrid.Columns.GridColumn
        Friend WithEvents RepositoryItemComboBox1 As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
        Friend WithEvents RowFlagTabPage As DevExpress.XtraTab.XtraTabPage
        Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
        ''' <summary>
        ''' Insert, update, delete and reject each have their own text box for the row flag value
        ''' that stands for that action.
        ''' </summary>
        Friend WithEvents InsertValueForRowFlagTextbox As System.Windows.Forms.TextBox
        Friend WithEvents RejectValueForRowFlagTextbox As System.Windows.Forms.TextBox
        Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents UpdateValueForRowFlagTextbox As System.Windows.Forms.TextBox
        Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DeleteValueForRowFlagTextbox As System.Windows.Forms.TextBox
        Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents TableAccessModeCombobox As System.Windows.Forms.ComboBox
        Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents TableVariableCombobox As System.Windows.Forms.ComboBox
        Friend WithEvents InputColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
        Friend WithEvents TempTableDefinitionTab As DevExpress.XtraTab.XtraTabPage
        Friend WithEvents GroupControl6 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
        ''' <summary>
        ''' Syntax-highlighting editor from the Alsing library that shows the temp table definition
        ''' text.
        ''' </summary>
        Friend WithEvents TempTableSyntaxBox As Alsing.Windows.Forms.SyntaxBoxControl
        Friend WithEvents SyntaxDocument1 As Alsing.SourceCode.SyntaxDocument
        Friend WithEvents UseCustomTempTableCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents RebuildTempTableDefinitionButton As DevExpress.XtraEditors.SimpleButton
        Friend WithEvents UseMergeStatementCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents Label8 As System.Windows.Forms.Label
        Friend WithEvents Label9 As System.Windows.Forms.Label
        Friend WithEvents RefreshMetadataButton As DevExpress.XtraEditors.SimpleButton
        Friend WithEvents RowFlagColumnCombobox As System.Windows.Forms.ComboBox
        Friend WithEvents UpsertMethodCombobox As System.Windows.Forms.ComboBox
        Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents RowFlagColumnSourceLabel As DevExpress.XtraEditors.LabelControl
        Friend WithEvents cmbErrorHandling As DevExpress.XtraEditors.ComboBoxEdit
        Friend WithEvents Label10 As System.Windows.Forms.Label
        Friend WithEvents ScriptsTab As DevExpress.XtraTab.XtraTabPage
        Friend WithEvents GroupControl8 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents AfterScriptTextBox As Alsing.Windows.Forms.SyntaxBoxControl
        ''' <summary>
        ''' Each script editor has its own fail checkbox, so the before script and the after script
        ''' are set apart from each other.
        ''' </summary>
        Friend WithEvents FailAfterScriptCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents GroupControl7 As DevExpress.XtraEditors.GroupControl
        Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
        Friend WithEvents BeforeScriptTextbox As Alsing.Windows.Forms.SyntaxBoxControl
        Friend WithEvents FailBeforeScriptCheckbox As DevExpress.XtraEditors.CheckEdit
        Friend WithEvents BeforeScriptDocument As Alsing.SourceCode.SyntaxDocument
        Friend WithEvents AfterScriptDocument As Alsing.SourceCode.SyntaxDocument
        Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
        Friend WithEvents BeforeScriptPanel As System.Windows.Forms.Panel
        Friend WithEvents BeforeScriptBottomPanel As System.Windows.Forms.Panel
        Friend WithEvents BeforeScriptTopPanel As System.Windows.Forms.Panel
        Friend WithEvents AfterScriptPanel As System.Windows.Forms.Panel
        Friend WithEvents AfterScriptBottomPanel As System.Windows.Forms.Panel
        Friend WithEvents AfterScriptTopPanel As System.Windows.Forms.Panel
        Friend WithEvents Label13 As System.Windows.Forms.Label
        Friend WithEvents Label12 As System.Windows.Forms.Label
        ''' <summary>
        ''' DevExpress text editor for the table hint; it is declared through the imported namespace
        ''' rather than with its full name.
        ''' </summary>
        Friend WithEvents TableHintTextbox As TextEdit
        Friend WithEvents Label11 As System.Windows.Forms.Label
    End Class
End Namespace
