' Provides the editor dialog for a pipeline component's settings: an optional data dump file and
' the choice of which upstream columns the component reads. The constructor keeps the component
' metadata and a design-time wrapper, then LoadUi copies six custom properties into the controls
' and fills the column grid from the first input's virtual columns. On OK, input is validated, the
' properties are written back through the wrapper, and column usage types are set. Metadata is
' then reinitialized and the dialog closes with an OK result. Cancel closes it with no writes.
Imports Microsoft.SqlServer.Dts.Design
Imports System.IO
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Namespace TerminatorDestination.UI
Public Class TerminatorDestinationForm
    ''' <summary>
    ''' Metadata is read when loading the form, and its first input's virtual columns are read and
    ''' changed when saving.
    ''' </summary>
    Private ReadOnly _mMetaData As IDTSComponentMetaData100 = Nothing
    ''' <summary>
    ''' Every property write and the final metadata reinitialization go through this wrapper.
    ''' </summary>
    Private ReadOnly _mDesignTimeComponent As CManagedComponentWrapper = Nothing
    ''' <summary>
    ''' The getter always returns True, and the empty setter discards any assigned value.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-terminator"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal connections As Connections, ByVal variables As Variables, ByVal metaData As IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        MyBase.New()
        ShowLoading("DevExpress.XtraGrid", "")
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' If loading fails, the error is shown but the form still opens, and HideLoading runs
        ' either way because it sits outside the Try.
        Try

            _mMetaData = metaData
            _mDesignTimeComponent = _mMetaData.Instantiate()

            ' Rows cannot be added, so the grid holds only the columns that LoadColumnsGrid
            ' supplies.
            ColumnsEditor1.ShowIncludeColumn = True
            ColumnsEditor1.CanAddNewRows = False
            LoadUi()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex)
        End Try
        HideLoading()
    End Sub


#End Region

    Public Sub LoadUi()
        chkGenerateFile.Checked = Convert.ToBoolean(ZENMEFEN.TaskFactory.SharedMethods.GetComponentProperty(_mMetaData, "EnableDataDump").Value)
        txtDumpFilePath.Text = ZENMEFEN.TaskFactory.SharedMethods.GetComponentProperty(_mMetaData, "DumpFilePath").Value.ToString()
        txtColSap.Text = ZENMEFEN.TaskFactory.SharedMethods.GetComponentProperty(_mMetaData, "ColumnSeparator").Value.ToString()
        ' Convert.ToString gives an empty string for a Nothing value, where calling .ToString() on
        ' it would throw.
        txtRowSap.Text = Convert.ToString(ZENMEFEN.TaskFactory.SharedMethods.GetComponentProperty(_mMetaData, "RowSeparator").Value)
        chkFirstRowColNames.Checked = Convert.ToBoolean(ZENMEFEN.TaskFactory.SharedMethods.GetComponentProperty(_mMetaData, "ColumnNamesInFirstRow").Value)
        chkUnicode.Checked = Convert.ToBoolean(ZENMEFEN.TaskFactory.SharedMethods.GetComponentProperty(_mMetaData, "SupportUnicode").Value)
        ' RefreshStatus runs after the checkbox is set, so the group box's enabled state matches
        ' the loaded value.
        RefreshStatus()
        LoadColumnsGrid()
    End Sub

    Private Sub LoadColumnsGrid()
        Dim _lstColumns As New List(Of OutputColumnForPlaceholder)
        ' The loop covers every upstream column offered to the first input, whether or not it is
        ' currently used.
        For Each item As IDTSVirtualInputColumn100 In _mMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection
            Dim _column As OutputColumnForPlaceholder = New OutputColumnForPlaceholder()
            _column.DataType = item.DataType
            _column.ExpressionDataType = item.DataType
            _column.CodePage = item.CodePage
            _column.Length = item.Length
            _column.Precision = item.Precision
            _column.Scale = item.Scale
            ' The lineage ID is stored as the row ID so that SaveInputColumns can find the same
            ' virtual column again.
            _column.ID = item.LineageID
            _column.Name = item.Name
            ' Any usage type other than ignored counts as included, for example read-only.
            _column.Include = (item.UsageType <> DTSUsageType.UT_IGNORED)
            _lstColumns.Add(_column)
        Next
        ColumnsEditor1.SetColumns(_lstColumns)
    End Sub

    Private Sub TerminatorDestinationForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Terminator Destination"
            TaskDescriptionLabel.Text = ""
            IconPictureBox.Image = My.Resources.TerminatorDestination_small
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, , Me)
            Me.Close()
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimpleButton1.Click
        Try
            ' Trimming means a path of only spaces counts as empty. Each failed check exits and
            ' leaves the dialog open with nothing saved.
            If chkGenerateFile.Checked AndAlso txtDumpFilePath.Text.Trim.Length = 0 Then
                MessageHandler.ShowMessage("Please enter a value for the Output File Path")
                Exit Sub
            End If
            Dim _status As String = ColumnsEditor1.ValidateColumns()
            If Not String.IsNullOrEmpty(_status) Then
                MessageHandler.ShowMessage(_status)
                Exit Sub
            End If
            ' All properties are written before the columns are saved and before
            ' ReinitializeMetaData runs.
            _mDesignTimeComponent.SetComponentProperty("EnableDataDump", chkGenerateFile.Checked)
            _mDesignTimeComponent.SetComponentProperty("DumpFilePath", txtDumpFilePath.Text)
            _mDesignTimeComponent.SetComponentProperty("ColumnSeparator", txtColSap.Text)
            _mDesignTimeComponent.SetComponentProperty("RowSeparator", txtRowSap.Text)
            _mDesignTimeComponent.SetComponentProperty("ColumnNamesInFirstRow", chkFirstRowColNames.Checked)
            _mDesignTimeComponent.SetComponentProperty("SupportUnicode", chkUnicode.Checked)
            SaveInputColumns()
            _mDesignTimeComponent.ReinitializeMetaData()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex)
        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Any exception while closing is swallowed.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub chkGenerateFile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkGenerateFile.CheckedChanged
        Try
            RefreshStatus()
        Catch ex As Exception

        End Try
    End Sub
    Public Sub RefreshStatus()
        ' The dump settings can be edited only while file generation is checked. This runs on load
        ' and on every checkbox change.
        GroupBox1.Enabled = chkGenerateFile.Checked
    End Sub
    Private Sub SaveInputColumns()
        Dim lst As List(Of OutputColumnForPlaceholder) = ColumnsEditor1.GetColumns()
        Dim _virtualInput As IDTSVirtualInput100 = _mMetaData.InputCollection(0).GetVirtualInput()
        For Each item As OutputColumnForPlaceholder In lst
            ' The lookup uses the lineage ID stored in LoadColumnsGrid.
            Dim curCol As IDTSVirtualInputColumn100 = _virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(item.ID)
            ' Every grid row is written on each save: included columns become read-only and the
            ' rest become ignored.
            If item.Include Then
                _virtualInput.SetUsageType(curCol.LineageID, DTSUsageType.UT_READONLY)
            Else
                _virtualInput.SetUsageType(curCol.LineageID, DTSUsageType.UT_IGNORED)
            End If
        Next
    End Sub
End Class
End Namespace
