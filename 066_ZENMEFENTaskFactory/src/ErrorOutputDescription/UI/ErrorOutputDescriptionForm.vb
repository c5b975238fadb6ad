' Edits an SSIS data flow component's settings in a dialog. Seven check boxes map to boolean "Add
' ..." custom properties, and a grid lists the virtual input columns so the user can pick which to
' pass through and under what alias. The constructor loads the check boxes from those properties
' and fills the grid from a VirtualInputColumns wrapper built over the same metadata. On OK,
' aliases are validated before anything is written; then the properties are stored and the fixed
' error columns and per-row alias columns are added, renamed or removed on the first output. Grid
' cells are read by position, so the grid's column order must match the order FillDataGrid adds
' values in.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace ErrorOutputDescription.UI
Public Class ErrorOutputDescriptionForm
    Inherits BaseForm

    Private Const InputColumns As String = "Input Columns"
    Private Const OutputColumns As String = "Output Columns To Include"
    ''' <summary>
    ''' Positions in a grid row as filled by FillDataGrid: InputLineageIDColumn (4) holds the
    ''' input's ID and OutputLineageIDColumn (5) holds the input column's lineage ID; cell 0 is the
    ''' pass-through check box and cell 2 the alias.
    ''' </summary>
    Private Const InputIDColumn As Int32 = 2 : Private Const OutputUsedColumn As Int32 = 0 : Private InputLineageIDColumn As Int32 = 4 : Private OutputLineageIDColumn As Int32 = 5
    ''' <summary>
    ''' These seven names are the fixed output columns UpdatePrimaryColumns manages, and
    ''' ValidateAliasData rejects each of them as an alias.
    ''' </summary>
    Private Const EOD_ErrorCode As String = "EOD_ErrorCode"
    Private Const EOD_ErrorColumn As String = "EOD_ErrorColumn"
    Private Const EOD_ErrorDescription As String = "EOD_ErrorDescription"
    Private Const EOD_ComponentName As String = "EOD_ComponentName"
    Private Const EOD_ColumnName As String = "EOD_ColumnName"
    Private Const EOD_ColumnType As String = "EOD_ColumnType"
    Private Const EOD_ColumnLength As String = "EOD_ColumnLengh"
    ''' <summary>
    ''' The component metadata is changed in place; only the OK path writes to it, so Cancel leaves
    ''' it as it was.
    ''' </summary>
    Private ReadOnly Input_OutputMetadata As IDTSComponentMetaData100
    Private ReadOnly VirtualInputColumns As VirtualInputColumns

    Public Sub New(ByVal md As IDTSComponentMetaData100)
        Try
            ' A failure while applying the skin is ignored so the dialog still opens.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        ' HideLoading in the Finally block takes the indicator down on both success and failure.
        BaseForm.ShowLoading("DevExpress.XtraGrid", "")
        Try
            StartPosition = FormStartPosition.CenterScreen
            Me.Input_OutputMetadata = md
            VirtualInputColumns = New VirtualInputColumns(md)

            Me.InitializeComponent()

            PageListBox.Items.Add(InputColumns)
            PageListBox.Items.Add(OutputColumns)
            ' Setting the index after InitializeComponent raises SelectedIndexChanged, which makes
            ' the input columns group the visible page.
            PageListBox.SelectedIndex = 0

            ' The check boxes exist only after InitializeComponent, so this must come after it.
            Me.SetExistingControlValues()

            Me.FillDataGrid()
        Catch ex As Exception
            ' The error is shown but construction still completes, so the form can open partly
            ' filled.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            BaseForm.HideLoading()
        End Try
    End Sub

    ''' <summary>
    ''' The getter is constant and the setter discards whatever is assigned.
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
            Return "taskfactory-help-erroroutput"
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    ''' <summary>
    ''' Reads the seven booleans that UpdateExistingCustomPropertyValues writes back, one property
    ''' per check box.
    ''' </summary>
    Private Sub SetExistingControlValues()
        cbErrorCode.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Error Code").Value, Boolean)
        cbErrorColumn.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Error Column").Value, Boolean)
        cbDescription.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Error Description").Value, Boolean)
        cbComponent.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Component Name").Value, Boolean)
        cbName.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Column Name").Value, Boolean)
        cbType.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Column Type").Value, Boolean)
        cbLength.Checked = CType(Input_OutputMetadata.CustomPropertyCollection.Item("Add Column Length").Value, Boolean)
    End Sub

    Private Sub FillDataGrid()
        For Each col As VirtualInputColumn In VirtualInputColumns.Collection
            Dim index As Integer
            ' The value order fixes the cell positions: 0 used, 1 input name, 2 alias, 3 upstream
            ' component, 4 input ID, 5 input column lineage ID.
            index = Me.dataInputOutput.Rows.Add(col.OutputColumnIsUsed, col.InputColumnName, col.OutputColumnName, col.InputColumnUpstreamComponentName, col.InputId, col.InputColumnLineageId)
        Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ' Need to remove primary columns that may have already been added
    Private Function GetOutputLineageIDBy_OutputColumnName(ByVal columnName As String) As Integer
        ' Returns the column's ID, not its lineage ID, taken from the first output only; 0 means
        ' no column has that exact name, and callers treat 0 as absent.
        Dim col As IDTSOutputColumn100 = Me.Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100).FirstOrDefault(Function(c) c.Name = columnName)
        Return If(col IsNot Nothing, col.ID, 0)
    End Function

    Private Sub CheckRemoveOutputColumn(ByVal columnName As String)
        Dim id = Me.GetOutputLineageIDBy_OutputColumnName(columnName)
        ' A missing name is a no-op, so callers can request removal without checking first.
        If id > 0 Then
            Me.Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(id)
        End If
    End Sub

    ''' <summary>
    ''' Validation runs first so a bad alias throws before any metadata changes; the fixed columns
    ''' are added before the per-row columns so the name lookups in UpdateProperties see them.
    ''' </summary>
    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Try
            ValidateAliasData()
            UpdateExistingCustomPropertyValues()
            Me.VirtualInputColumns.SetAllUnused()
            UpdatePrimaryColumns()
            UpdateProperties()

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' On failure the dialog stays open, but any steps that finished before the exception
            ' have already changed the metadata.
            Dim diagres = MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Syncs one output column per grid row. Unchecked rows lose their linked output column and
    ''' the one named by their alias, and their input column loses all custom properties. Checked
    ''' rows rename their existing output column to the alias, or create a new one typed like the
    ''' source column when no column has that name yet.
    ''' </summary>
    Private Sub UpdateProperties()
        For Each row As DataGridViewRow In Me.dataInputOutput.Rows
            ' The placeholder row for new entries has no data and is skipped.
            If row.IsNewRow Then Continue For

            Dim aliasValue As String = CStr(row.Cells(2).Value)
            Dim inputColumnLineageId = CInt(row.Cells(Me.OutputLineageIDColumn).Value)
            Dim inputID As Integer = CInt(row.Cells(Me.InputLineageIDColumn).Value)

            If CBool(row.Cells(0).Value) = False Then
                For Each vc As VirtualInputColumn In Me.VirtualInputColumns.Collection
                    ' Only a virtual column that is already linked to an output column (lineage ID
                    ' above 0) has something to remove; the lineage ID is turned into the ID that
                    ' RemoveObjectByID needs.
                    If vc.InputId = inputID AndAlso vc.InputColumnLineageId = inputColumnLineageId AndAlso vc.OutputColumnLineageId > 0 Then
                        Me.Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(Me.Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.GetOutputColumnByLineageID(vc.OutputColumnLineageId).ID)
                    End If
                Next
                ' Also drops any output column carrying the alias name, which covers a column that
                ' was created under that name but not linked.
                Me.CheckRemoveOutputColumn(aliasValue)

                ' The input column exists only if it was selected into the input; when it isn't,
                ' the lookup fails and the exception is swallowed, since there are no properties
                ' to clear.
                Try
                    Me.Input_OutputMetadata.InputCollection.GetObjectByID(inputID).InputColumnCollection.GetInputColumnByLineageID(inputColumnLineageId).CustomPropertyCollection.RemoveAll()
                Catch
                End Try

            Else
                For Each vc As VirtualInputColumn In Me.VirtualInputColumns.Collection
                    ' Both the input ID and the lineage ID must match, because the same lineage ID
                    ' can appear under different inputs.
                    If vc.InputId <> inputID Then Continue For
                    If vc.InputColumnLineageId <> inputColumnLineageId Then Continue For
                    vc.OutputColumnIsUsed = True

                    If vc.OutputColumnLineageId > 0 Then
                        ' An already linked column keeps its identity and type; only its name
                        ' follows the alias.
                        Me.Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.GetOutputColumnByLineageID(vc.OutputColumnLineageId).Name = CStr(row.Cells(2).Value)
                    Else
                        ' A column already named like the alias is reused rather than duplicated.
                        If Me.GetOutputLineageIDBy_OutputColumnName(aliasValue) = 0 Then
                            Dim outputColumn As IDTSOutputColumn100 = Me.Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                            outputColumn.Name = CStr(row.Cells(2).Value)
                            ' Type, length, precision, scale and code page are copied from the
                            ' source column, so a DT_STR(50) column at code page 1252 yields a
                            ' DT_STR(50) output column at code page 1252.
                            outputColumn.SetDataTypeProperties(vc.DataType, vc.Length, vc.Precision, vc.Scale, vc.CodePage)
                            Try
                                ' The column is taken into the input first, so that it has an input column to
                                ' hold the property.
                                Me.Input_OutputMetadata.Instantiate().SetUsageType(inputID, Me.Input_OutputMetadata.InputCollection.GetObjectByID(inputID).GetVirtualInput(), inputColumnLineageId, DTSUsageType.UT_READONLY)
                                Dim inputcustomproperties = Me.Input_OutputMetadata.InputCollection.GetObjectByID(inputID).InputColumnCollection.GetInputColumnByLineageID(inputColumnLineageId).CustomPropertyCollection
                                Dim prop = SharedMethods.CreateCustomPropertyInCollection(inputcustomproperties, "Output Lineage ID", String.Empty, Nothing, String.Empty, True, False)
                                ' ContainsID marks the value as a lineage ID reference in SSIS's
                                ' '#' form; with LineageID 57 the stored value is "#57".
                                prop.ContainsID = True
                                prop.Value = String.Format("#{0}", outputColumn.LineageID)
                            Catch ex As Exception
                                ' The exception is rethrown unchanged, so BtnOK_Click shows it and
                                ' the dialog stays open.
                                Throw
                            End Try
                        Else
                            ' The name is already taken and no new column is made; the virtual
                            ' column stays marked as used.
                            vc.OutputColumnIsUsed = True
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each check box is handled the same way: when checked, the column is added only if no column
    ''' has that name; when unchecked, any column with that name is removed. Running it twice leaves
    ''' the same set of columns.
    ''' </summary>
    Private Sub UpdatePrimaryColumns()
        If cbErrorCode.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ErrorCode) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ErrorCode
                ' Error code, error column and column length are four-byte integers, so length,
                ' precision, scale and code page are all 0.
                mycolumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ErrorCode)
        End If

        If cbErrorColumn.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ErrorColumn) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ErrorColumn
                mycolumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ErrorColumn)
        End If

        If cbDescription.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ErrorDescription) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ErrorDescription
                ' The description holds up to 500 ANSI characters in code page 1252; the three
                ' name-type columns below use 100.
                mycolumn.SetDataTypeProperties(DataType.DT_STR, 500, 0, 0, 1252)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ErrorDescription)
        End If

        If cbComponent.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ComponentName) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ComponentName
                mycolumn.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ComponentName)
        End If

        If cbName.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ColumnName) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ColumnName
                mycolumn.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ColumnName)
        End If

        If cbType.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ColumnType) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ColumnType
                mycolumn.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ColumnType)
        End If

        If cbLength.Checked Then
            If Me.GetOutputLineageIDBy_OutputColumnName(EOD_ColumnLength) = 0 Then
                Dim mycolumn As IDTSOutputColumn100 = Input_OutputMetadata.OutputCollection(0).OutputColumnCollection.New
                mycolumn.Name = EOD_ColumnLength
                mycolumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
            End If
        Else
            Me.CheckRemoveOutputColumn(EOD_ColumnLength)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors SetExistingControlValues and writes each check box back to the same custom property
    ''' name.
    ''' </summary>
    Private Sub UpdateExistingCustomPropertyValues()
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Error Code").Value = cbErrorCode.Checked
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Error Column").Value = cbErrorColumn.Checked
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Error Description").Value = cbDescription.Checked
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Component Name").Value = cbComponent.Checked
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Column Name").Value = cbName.Checked
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Column Type").Value = cbType.Checked
        Input_OutputMetadata.CustomPropertyCollection.Item("Add Column Length").Value = cbLength.Checked
    End Sub

    ''' <summary>
    ''' Only checked rows are validated; the first failing row throws an ApplicationException, whose
    ''' message BtnOK_Click shows.
    ''' </summary>
    Private Sub ValidateAliasData()
        Dim lineageId As Integer
        Dim inputid As Integer
        Dim values As String
        For Each row As DataGridViewRow In Me.dataInputOutput.Rows
            If row.IsNewRow Then Continue For

            If CBool(row.Cells(0).Value) Then
                lineageId = CInt(row.Cells(Me.InputLineageIDColumn).Value)
                inputid = CInt(row.Cells(Me.OutputLineageIDColumn).Value)
                values = CStr(row.Cells(2).Value)

                ' String.Equals is case sensitive, so "eod_errorcode" passes while "EOD_ErrorCode"
                ' is rejected.
                If values.Equals(EOD_ErrorCode) OrElse values.Equals(EOD_ErrorColumn) OrElse values.Equals(EOD_ErrorDescription) OrElse values.Equals(EOD_ComponentName) OrElse values.Equals(EOD_ColumnName) OrElse values.Equals(EOD_ColumnType) OrElse values.Equals(EOD_ColumnLength) Then
                    Throw New ApplicationException(String.Format("{0} is a reserved name, choose a different Alias.", values))
                Else
                    ' Each checked row is compared with every other checked row. With rows (input
                    ' 1, lineage 10, "Name") and (input 1, lineage 11, "Name"), the pairs differ
                    ' and the aliases match, so "Duplicate name 'Name'" is thrown.
                    For Each row2 As DataGridViewRow In Me.dataInputOutput.Rows
                        If row2.IsNewRow Then Continue For
                        If CBool(row2.Cells(0).Value) Then
                            Dim lineageId2 As Integer = CInt(row2.Cells(Me.InputLineageIDColumn).Value)
                            Dim inputid2 As Integer = CInt(row2.Cells(Me.OutputLineageIDColumn).Value)
                            Dim values2 As String = CStr(row2.Cells(2).Value)

                            ' A row never conflicts with itself because its own pair of cells 4
                            ' and 5 is equal.
                            If lineageId <> lineageId2 OrElse inputid <> inputid2 Then
                                If values.Equals(values2) Then
                                    Throw New ApplicationException(String.Format("Duplicate name '{0}', choose a different Alias.", values))
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    Private Sub ErrorOutputDescriptionForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Header text and icon are cosmetic, so failures here are ignored.
        Try
            Me.TaskNameLabel.Text = "Error Output Description Transform"
            Me.TaskDescriptionLabel.Text = "This component is able to retrieve information about one or many error outputs. You can choose the columns to retrieve."
            Me.IconPictureBox.Image = My.Resources.ErrorOutput_small
        Catch ex As Exception
        End Try
    End Sub

    Private Sub PageListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PageListBox.SelectedIndexChanged
        ' Clearing the selection leaves the current page visible.
        If PageListBox.SelectedItem Is Nothing Then Return
        ' Exactly one group is shown, chosen by comparing the item text with the two page names
        ' added in the constructor.
        Me.InputColumnsGroupControl.Visible = (PageListBox.SelectedItem.ToString = InputColumns)
        Me.OutputColumnsGroupControl.Visible = (PageListBox.SelectedItem.ToString = OutputColumns)
    End Sub
End Class
End Namespace
