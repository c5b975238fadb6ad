' Declares the designer half of a DevExpress-based Windows Forms user control that works against
' an SSIS data flow component. Its fields hold the child editors, the SSIS context (runtime
' connections, variables, component metadata and its managed wrapper, a service provider and the
' parent task host), and working state such as the bound list of expression columns and the field
' lists for the function browser. The constructor builds the child controls through
' InitializeComponent before anything else can touch them. Dispose releases the designer's
' component container and then the base control.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraTreeList
Imports ZENMEFEN.ExpressionEngine
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Design
Imports PWDataConversion
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports PWDataConversion.PWDataTypes
Imports Microsoft.SqlServer.IntegrationServices.Designer
Imports DevExpress.XtraEditors.DXErrorProvider

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Child controls are Friend WithEvents so handlers in the class can bind to them with Handles
    ''' clauses. The Repository items are in-place editors that grid or tree list columns can share.
    ''' </summary>
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents chkSortedInput As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents RepositoryItemTextEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemTextEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepositoryItemButtonEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents RepositoryItemButtonEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepositoryItemLookUpEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' upDownMaxWarnings and upDownMaxErrorsToSkip are plain Windows Forms NumericUpDown controls,
    ''' so their Value is a Decimal and has to be converted before it is stored as a whole-number
    ''' count.
    ''' </summary>
    Friend WithEvents upDownMaxWarnings As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cmbErrorOptions As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents cmbDataTruncateOptions As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents RepositoryItemLookUpEdit3 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents SendRowsMatchingOutputCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtPortDesc As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents pnlPortDescription As System.Windows.Forms.Panel
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents upDownMaxErrorsToSkip As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel

#Region "Members"

    Private _isFirstTimeShowing As Boolean
    ''' <summary>
    ''' The SSIS context fields start as Nothing. Any member that reads the connections, variables,
    ''' metadata or wrapper needs them assigned first, or it throws a NullReferenceException.
    ''' </summary>
    Private _runtimeConnections As Connections = Nothing
    Private _variables As Variables = Nothing
    Private _dataFlowComponentMetadata As IDTSComponentMetaData100 = Nothing
    Private _dataFlowComponentWrapper As CManagedComponentWrapper = Nothing
    Private _table As DataTable = Nothing
    Private _serviceProvider As IServiceProvider
    Private _parentTaskHost As TaskHost
    ''' <summary>
    ''' Dim at class level declares Private fields, the same as the lines above. Both strings start
    ''' empty rather than Nothing.
    ''' </summary>
    Dim _sourceComponentName As String = String.Empty
    Dim _expressionEditorText As String = String.Empty
    Private _hasInputColumns As Boolean = False

    'Contains the Expression Columns that will be displayed in the grid
    Private _advancedExpressions As New BindingList(Of ExpressionColumn)

    'contains a list of all input and variable columns that are available, used by the functions browser
    Private _inputColumnBrowserList As List(Of ExpressionFieldInfo)
    Private _variableColumnBrowserList As List(Of ExpressionFieldInfo)
    Private _fullColumnBrowserList As List(Of ExpressionFieldInfo)

    Private _expressionEditorReturnValue As String = String.Empty
    ''' <summary>
    ''' With no initializer, this enum field starts at whichever ExpressionMode member has the value
    ''' zero.
    ''' </summary>
    Private _expressionMode As ExpressionMode

#End Region

#Region "Events"

    ''' <summary>
    ''' The hosting form subscribes to these events to react to OK and Cancel. Raising an event that
    ''' has no subscribers does nothing.
    ''' </summary>
    Public Event OnOKClicked As OnOKClickedEventHandler
    Public Event OnCancelClicked As OnCancelClickedEventHandler

    ''' <summary>
    ''' This is a public field rather than a property, so setting it raises no notification. Its
    ''' default is DialogResult.None.
    ''' </summary>
    Public DialogResult As DialogResult
    Public editor As ExpressionEditor

    Private _readOnlyBackColor As System.Drawing.Color = System.Drawing.Color.LightGray
    ''' <summary>
    ''' _isValid, _isReset and _isSetup all start False until code sets them.
    ''' </summary>
    Private _isValid As Boolean
    Private _isReset As Boolean
    Private _isSetup As Boolean

#End Region

    ''' <summary>
    ''' InitializeComponent has to run first, because the WithEvents control fields stay Nothing
    ''' until it creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer components are released only when disposing is True. On a finalizer pass
        ' they are left alone, because they may already have been finalized.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base call runs in both cases, so the child controls and the window handle are still
        ' released.
        MyBase.Dispose(disposing)
    End Sub

End Class
