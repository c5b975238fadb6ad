' Sets up the designer form for an SSIS upsert destination component. The constructor applies a
' DevExpress skin, stores the package connections, variables, component metadata and service
' provider, and creates a design-time instance. It then fills combo boxes with ADO connection
' managers, variables and enum values, and reads the error handling setting from the first input.
' While this runs, mIsLoading stays true. Three helpers fill combo boxes from virtual input
' columns.
Imports ZENMEFEN.TaskFactory100
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors.Mask
Imports System.Linq
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils

Namespace UpsertDestinationTask.UI
Partial Public Class UpsertDestinationForm
    Inherits MappedColumnsBaseForm

    ''' <summary>
    ''' The setter discards what it is given, so the help key is always this fixed string.
    ''' </summary>
    Protected Overrides Property HelpLinkURL As String
        Get
            Return "taskfactory-help-upsert"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Private mSelectedPostUpdateColumn As String = String.Empty
    Private mIsLoading As Boolean = False
    Private mTablesNeedRefreshed As Boolean = False

    Private mListOfAvailableColumns As New System.Collections.Generic.List(Of ListItem)


    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As System.IServiceProvider)

        ' A failure while applying the skin is swallowed, so the form is still built with the
        ' default look.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"

            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()


        Catch ex As Exception
            'Overriding skin lets ignore   
        End Try


        ' The combo boxes filled below exist only after InitializeComponent has run.
        Me.InitializeComponent()
        Try

            Me.IsFreeTask = False
            ' The Finally block resets mIsLoading to False, even when loading throws part way.
            mIsLoading = True

            mConnections = connections
            mVariables = variables
            mMetaData = metaData
            mServiceProvider = serviceProvider
            mDesignTimeComponent = mMetaData.Instantiate()

            LoadADOConnectionsList(cboDestinationConnectionManager, mConnections, GetConnectionManagerID("DestinationConnection", mMetaData))

            ' The insert and update row count lists offer only integer-typed variables, and the
            ' table variable list offers only string-typed ones.
            LoadVariablesIntoComboBox(mVariables, Me.InsertRowCountVariableComboBox, GetIntTypeCodes, "")
            LoadVariablesIntoComboBox(mVariables, Me.UpdateRowCountVariableComboBox, GetIntTypeCodes, "")
            LoadVariablesIntoComboBox(mVariables, TableVariableCombobox, GetStringTypeCodes, "")

            LoadEnumIntoComboBox(Me.UpdateMethodComboBox, GetType(Enums.UpsertUpdateMethod))
            LoadEnumIntoComboBox(Me.DeleteMethodComboBox, GetType(Enums.UpsertDeleteMethod))
            LoadEnumIntoComboBox(Me.UpsertMethodCombobox, GetType(Enums.UpsertMethod))
            LoadEnumIntoComboBox(Me.TableAccessModeCombobox, GetType(Enums.UpsertAccessModeEnum))

            ' Only the first input's error row disposition is read, even if the component has more
            ' inputs.
            Me.ErrorHandlingOption = mMetaData.InputCollection(0).ErrorRowDisposition

        Catch ex As Exception
            ' Any failure during loading is shown as an information message, and the form is still
            ' created.
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        Finally
            mIsLoading = False

        End Try
    End Sub


    Private Sub LoadColumnsSourceIntoCombobox(ByVal comboBox As ComboBox)
        comboBox.Items.Clear()
        ' SELECT_ROW_FLAG_COLUMN always sits at index 0, ahead of every column name.
        comboBox.Items.Add(SELECT_ROW_FLAG_COLUMN)

        For Each column As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection

            ' Date and time columns are skipped. For example, a DT_DBTIMESTAMP column is never
            ' listed, while a DT_I4 column falls through to Add.
            Select Case column.DataType
                Case DataType.DT_DATE, DataType.DT_DBDATE, DataType.DT_DBTIME, DataType.DT_DBTIMESTAMP
                    Continue For
                Case Else

            End Select

            comboBox.Items.Add(column.Name)

        Next
    End Sub

    Private Sub LoadVirtualColumnsIntoCombobox(ByVal comboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
        comboBox.Items.Clear()
        ' "<ignore>" takes index 0. After it, every virtual column is listed whatever its data
        ' type.
        comboBox.Items.Add("<ignore>")

        For Each column As IDTSVirtualInputColumn100 In mMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection


            comboBox.Items.Add(column.Name)

        Next
    End Sub

    Private Sub LoadVirtualColumnSourcesIntoCombobox(ByVal comboBox As DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
        comboBox.Items.Clear()

        ' Only inputs whose ErrorOrTruncationOperation is exactly "Copy" contribute columns, and
        ' no placeholder is added. If two such inputs share a column name, that name appears
        ' twice.
        For Each inp As IDTSVirtualInput100 In mMetaData.InputCollection.Cast(Of IDTSInput100).Where(Function(input) input.ErrorOrTruncationOperation = "Copy").Select(Function(input) input.GetVirtualInput)

            For Each column As IDTSVirtualInputColumn100 In inp.VirtualInputColumnCollection

                comboBox.Items.Add(column.Name)

            Next

        Next
    End Sub
End Class
End Namespace
