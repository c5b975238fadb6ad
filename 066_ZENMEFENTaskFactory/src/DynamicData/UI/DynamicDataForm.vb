' Declares the controls and fields of a form that configures an SSIS pipeline component, and
' builds that form. The constructor stores the connections, variables, component metadata and
' service provider it is given. It then gets the component's design-time wrapper from the metadata
' and prepares the package path box, the storage location list and the connection manager list.
' All of these steps run inside one handler, so a failure is shown in a message and the form still
' opens with whatever was set up before it. Dispose releases the designer's component container
' before the base form.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.Enums

Namespace DynamicData.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class DynamicDataForm
    Inherits ZENMEFEN.TaskFactory.BaseForm

    ''' <summary>
    ''' Container for the designer's non-visual components; Dispose releases it only when it is not
    ''' Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Controls are declared WithEvents so that handler methods in this partial class can bind to
    ''' their events with Handles clauses; each control is created in InitializeComponent and is
    ''' Nothing before that call.
    ''' </summary>
    Friend WithEvents StepsListBox As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents FlowletPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PackagePathTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PasswordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MapInputsPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents InputsGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents InputsGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents InputColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents DestinationColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DestinationColumnsLookupEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents MapOutletPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OutputGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents OutputGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents RepositoryItemLookUpEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents GridView3 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents VariablesPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents VariablesGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents VariablesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridView4 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents FlowletsVariableCombobox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents ConnectionManagersPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ConnectionManagersGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents ConnectionManagersGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ConnectionManagerRepositoryCombobox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GridView5 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PanelControl3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TextEdit1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ButtonEdit1 As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChooseDataFlowTaskLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PackageLocationComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ConnectionManagerCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ConnectionManagerLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InputDataTypeColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputLength As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputPrecision As DevExpress.XtraGrid.Columns.GridColumn

#Region "Class Attributes"
    Private _taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
    Private _package As Microsoft.SqlServer.Dts.Runtime.Package
    Private _mappingRecords As IList(Of ZENMEFEN.TaskFactory.MappingCollection.mappingRecord)

    Private _packagePath As String = String.Empty

    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing
    Private _variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
    Private _metaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Design-time interface returned by Instantiate on the metadata; in the SSIS pipeline API,
    ''' design-time changes to the component's properties, inputs and outputs go through this
    ''' wrapper rather than through the metadata object.
    ''' </summary>
    Private _designTimeComponent As CManagedComponentWrapper = Nothing
    Private _serviceProvider As IServiceProvider
    Private _output As IDTSOutput100 = Nothing
    Private _input As IDTSInput100 = Nothing

    Private _externalColumnMappings As List(Of ZENMEFEN.TaskFactory.ExternalColumnMapping)
    Private _isLoaded As Boolean = False


#End Region

    Public Sub New(
                ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, _
                ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, _
                ByVal metaData As IDTSComponentMetaData100, _
                ByVal serviceProvider As IServiceProvider)

        ' The loading indicator is shown before InitializeComponent, so it also covers control
        ' creation; HideLoading sits after the Try block, so it runs whether or not a setup step
        ' throws.
        ShowLoading("DevExpress.XtraGrid", "")
        InitializeComponent()

        Try

            ' _metaData must be stored before the later steps, because both Instantiate and
            ' GetConnectionManagerID read it.
            _connections = connections
            _variables = variables
            _metaData = metaData
            _serviceProvider = serviceProvider

            _designTimeComponent = _metaData.Instantiate()


            ' This runs after InitializeComponent because the controls it touches are created
            ' there; a call before that point would find them Nothing.
            SetAutoCompleteMode(PackagePathTextbox, System.Windows.Forms.AutoCompleteSource.FileSystem, System.Windows.Forms.AutoCompleteMode.Suggest)

            LoadComboBoxWithEnum(PackageLocationComboBox, GetType(SSISStorageLocation), "Select Storage Location")

            ' The File_System default is assigned only after the enum values are loaded into the
            ' lookup, so EditValue refers to an item the list already holds.
            PackageLocationComboBox.EditValue = SSISStorageLocation.File_System

            ' The list is filled from the stored connections; the third argument is the ID that
            ' GetConnectionManagerID reads from the component metadata under the name
            ' "PackageLocationConnectionManager".
            LoadDBConnectionManagersIntoCombobox(ConnectionManagerCombobox, _connections, GetConnectionManagerID("PackageLocationConnectionManager", _metaData))

        Catch ex As Exception
            ' The exception is shown rather than rethrown, so construction completes and the
            ' caller still receives a form, even if some lists were never filled.
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

        HideLoading()
    End Sub

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this designer-generated method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
