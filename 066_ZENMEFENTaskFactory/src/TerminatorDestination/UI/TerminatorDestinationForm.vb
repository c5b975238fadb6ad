' Design-time dialog for an SSIS pipeline component. The constructor creates a design-time wrapper
' from the component metadata. LoadUi then copies the component properties into the controls, and
' LoadColumns lists the first input's upstream columns in the column editor. The OK handler
' validates the entries and writes the properties back through the wrapper. It then sets each
' column's usage type and reinitializes the metadata before closing. _metadata and _designTime are
' shared by every step, so both must be set before LoadUi runs.
Imports ZENMEFEN.Data.Component
Imports ZENMEFEN.Data.Component.SharedClassLibrary
Imports DevExpress.XtraTab
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace TerminatorDestination.UI
Public Class TerminatorDestinationForm
    Inherits BaseForm

#Region "Instance Variables"
    ''' <summary>
    ''' Component metadata supplied by the caller; all reads of properties and of the first input's
    ''' virtual columns go through it.
    ''' </summary>
    Private ReadOnly _metadata As IDTSComponentMetaData100 = Nothing

    ''' <summary>
    ''' Design-time wrapper created in the constructor; every property write and the final
    ''' ReinitializeMetaData go through it.
    ''' </summary>
    Private ReadOnly _designTime As CManagedComponentWrapper = Nothing
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Public Constructor
    ''' </summary>
    ''' <param name="connections">Connections Used by the Component</param>
    ''' <param name="variables">Variables Loaded for this task</param>
    ''' <param name="metaData">Runtime Metadata</param>
    ''' <param name="serviceProvider">Serviceprovider passed from the upper layers</param>
    Public Sub New(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variables As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider)
        ' The indicator is hidden after the Try, so it closes even when loading fails, because the
        ' Catch only reports the error.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        ' This call is required by the designer.
        InitializeComponent()

        Try

            _metadata = metaData
            ' If Instantiate or LoadUi throws, the error is shown and the form still opens with
            ' its designer defaults.
            _designTime = _metadata.Instantiate()

            ' An include checkbox is shown for each column and no rows can be added, so the list
            ' stays limited to upstream columns.
            ColumnsEditor1.ShowIncludeColumn = True
            ColumnsEditor1.CanAddNewRows = False

            LoadUi()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

        BaseForm.HideLoading()
    End Sub

#End Region

#Region "Overrides"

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

#End Region

#Region "Class Methods"

    Public Sub LoadUi()

        ' Convert.ToBoolean turns a Nothing property value into False.
        chkGenerateFile.Checked = Convert.ToBoolean(SharedMethods.GetComponentProperty(_metadata, "EnableDataDump").Value)
        txtDumpFilePath.Text = SharedMethods.GetComponentProperty(_metadata, "DumpFilePath").Value.ToString
        txtColSap.Text = SharedMethods.GetComponentProperty(_metadata, "ColumnSeparator").Value.ToString

        ' RowSeparator is checked for Nothing, so an unset value leaves the textbox as designed.
        Dim rowSeparator As Object = SharedMethods.GetComponentProperty(_metadata, "RowSeparator").Value
        If rowSeparator IsNot Nothing Then
            txtRowSap.Text = rowSeparator.ToString
        End If
        chkFirstRowColNames.Checked = Convert.ToBoolean(SharedMethods.GetComponentProperty(_metadata, "ColumnNamesInFirstRow").Value)
        chkUnicode.Checked = Convert.ToBoolean(SharedMethods.GetComponentProperty(_metadata, "SupportUnicode").Value)

        ' Syncs the enabled state with the loaded checkbox value.
        RefreshStatus()

        LoadColumns()
    End Sub

    Private Sub LoadColumns()
        'Load the upstream columns
        Dim outputColumns As New List(Of OutputColumnForPlaceholder)

        Dim input = _metadata.InputCollection

        ' Only the first input is read; each virtual column becomes one editor row.
        For Each column As IDTSVirtualInputColumn100 In input.Item(0).GetVirtualInput.VirtualInputColumnCollection

            Dim ocfp = New OutputColumnForPlaceholder()

            ocfp.DataType = column.DataType
            ocfp.ExpressionDataType = column.DataType
            ocfp.CodePage = column.CodePage
            ocfp.Length = column.Length
            ocfp.Precision = column.Precision
            ocfp.Scale = column.Scale
            ' The lineage ID is stored as the row ID so SetInputColumnUsg can find the same column
            ' again.
            ocfp.ID = column.LineageID
            ocfp.Name = column.Name
            ' Any usage other than UT_IGNORED counts as included, for example a UT_READWRITE
            ' column shows as checked.
            ocfp.Include = column.UsageType <> DTSUsageType.UT_IGNORED

            outputColumns.Add(ocfp)
        Next
        ColumnsEditor1.SetColumns(outputColumns)
    End Sub

#End Region

#Region "Events"

    Private Sub TerminatorDestinationForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try
            TaskNameLabel.Text = "Terminator Destination"
            TaskDescriptionLabel.Text = ""
            IconPictureBox.Image = My.Resources.TerminatorDestination_small

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            Me.Close()
        End Try
    End Sub

  
    Private Sub SimpleButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SimpleButton1.Click

        Try

            ' The path is required only when the dump is enabled; Select Case True runs the first
            ' case that evaluates to True.
            If chkGenerateFile.Checked Then
                Select Case True
                    ' Trimming rejects a path made only of spaces, such as "   ".
                    Case txtDumpFilePath.Text.Trim.Length = 0
                        MessageHandler.ShowMessage("Please enter a value for the Output File Path",
                                    "Information",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information,
                                    Nothing)
                        Return
                End Select
            End If

            ' A non-empty message means the column selection is invalid, and the dialog stays open
            ' with nothing written.
            Dim columnValidationMessage = ColumnsEditor1.ValidateColumns()
            If Not String.IsNullOrEmpty(columnValidationMessage) Then
                MessageHandler.ShowMessage(columnValidationMessage,
                            "Information",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information,
                            Nothing)
                Return
            End If

            ' Properties are written only after both checks pass.
            _designTime.SetComponentProperty("EnableDataDump", chkGenerateFile.Checked)
            _designTime.SetComponentProperty("DumpFilePath", txtDumpFilePath.Text)
            _designTime.SetComponentProperty("ColumnSeparator", txtColSap.Text)
            _designTime.SetComponentProperty("RowSeparator", txtRowSap.Text)
            _designTime.SetComponentProperty("ColumnNamesInFirstRow", chkFirstRowColNames.Checked)
            _designTime.SetComponentProperty("SupportUnicode", chkUnicode.Checked)
            ' Usage types are set before ReinitializeMetaData so reinitialization sees the final
            ' column selection.
            SetInputColumnUsg()
            _designTime.ReinitializeMetaData()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            
        Catch ex As Exception

            ' On an error the dialog stays open; any property already written keeps its new value.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Try
            ' Cancel writes nothing, because component changes are made only in the OK handler.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub chkGenerateFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkGenerateFile.CheckedChanged
        Try
            RefreshStatus()
        Catch ex As Exception

        End Try
    End Sub


    Public Sub RefreshStatus()        
        ' GroupBox1's enabled state follows the checkbox.
        GroupBox1.Enabled = chkGenerateFile.Checked
    End Sub

    Private Sub SetInputColumnUsg()

        Dim outputColumns As List(Of OutputColumnForPlaceholder) = ColumnsEditor1.GetColumns()

        Dim input As IDTSVirtualInput100 = _metadata.InputCollection().Item(0).GetVirtualInput()

        For Each col As OutputColumnForPlaceholder In outputColumns
            ' The column is looked up by the lineage ID stored in the row's ID.
            Dim inputColumn As IDTSVirtualInputColumn100 = input.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(col.ID)

            ' Included columns become UT_READONLY, so a column that was UT_READWRITE is reduced to
            ' read-only; excluded columns become UT_IGNORED. The returned value is not used.
            If col.Include Then
                Dim vic As Integer = input.SetUsageType(inputColumn.LineageID, DTSUsageType.UT_READONLY)
            Else

                Dim vic As Integer = input.SetUsageType(inputColumn.LineageID, DTSUsageType.UT_IGNORED)
            End If
        Next

    End Sub

#End Region


End Class
End Namespace
