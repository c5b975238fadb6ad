' An editor dialog for a pipeline component that lets the user pick upstream columns to pass
' through under an alias and choose which fixed EOD_ error-information columns to add to the
' component's first output. The constructor loads seven boolean custom properties into check boxes
' and fills the grid from _virtualColumns. On OK, btnOK_Click runs a fixed sequence: validate
' aliases, save the check boxes, mark every virtual column unused, add or remove the EOD_ columns,
' then create, rename or remove one output column per grid row. The grid is read by column
' position, and all output columns live in OutputCollection(0).
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace ErrorOutputDescription.UI

Public Class ErrorOutputDescriptionForm

#Region " Declarations "

    ''' <summary>
    ''' These strings are both the PageListBox items and the values compared in
    ''' PageListBox_SelectedIndexChanged, so each must match in both places.
    ''' </summary>
    Private Const InputColumnsStep As String = "Input Columns"
    Private Const OutputColumnsStep As String = "Output Columns To Include"
    ''' <summary>
    ''' Grid cell positions follow the argument order of Rows.Add in InitializeVirtualInputColumns:
    ''' 0 used flag, 1 input name, 2 output alias, 3 upstream component, 4 input ID, 5 lineage ID.
    ''' </summary>
    Private Const ColumnNameIndex As Int32 = 2
    Private Const IsUsedIndex As Int32 = 0


    ''' <summary>
    ''' Edited in place by the OK path; every output change below goes straight into this
    ''' component's metadata.
    ''' </summary>
    Private ReadOnly _metaData As IDTSComponentMetaData100
    ''' <summary>
    ''' Built once from the metadata; the OK path clears and then sets each entry's
    ''' OutputColumnIsUsed flag.
    ''' </summary>
    Private ReadOnly _virtualColumns As VirtualInputColumns
    Private InputIdIndex As Int32 = 4
    Private LineageIdIndex As Int32 = 5
#End Region

#Region " Properties "

    ''' <summary>
    ''' The getter always returns True and the setter discards its value.
    ''' </summary>
    Protected Overrides Property IsFreeTask() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Fixed help key; assignments are ignored.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-erroroutput"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

#End Region

#Region " Initialization "

    ''' <summary>
    ''' Skin failures are swallowed so styling cannot stop the dialog, and HideLoading runs in
    ''' Finally so the loading display is cleared even when setup fails; setup errors are shown
    ''' rather than rethrown.
    ''' </summary>
    Public Sub New(ByVal md As IDTSComponentMetaData100)
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        ShowLoading("DevExpress.XtraGrid", "")

        Try
            StartPosition = FormStartPosition.CenterScreen
            _metaData = md
            ' Must be built before InitializeVirtualInputColumns, which reads its Collection.
            _virtualColumns = New VirtualInputColumns(md)
            InitializeComponent()

            PageListBox.Items.Add(InputColumnsStep)
            PageListBox.Items.Add(OutputColumnsStep)

            ' Selecting the first page raises SelectedIndexChanged, so only the input-columns
            ' group starts out visible.
            PageListBox.SelectedIndex = 0

            InitialializeOutputColumnProperties()
            InitializeVirtualInputColumns()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        Finally
            HideLoading()
        End Try
    End Sub


    ''' <summary>
    ''' CBool throws if a property is missing or its value cannot convert, and that exception is
    ''' caught and shown by the constructor.
    ''' </summary>
    Private Sub InitialializeOutputColumnProperties()

        cbErrorCode.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Error Code").Value)
        cbErrorColumn.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Error Column").Value)
        cbDescription.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Error Description").Value)
        cbComponent.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Component Name").Value)
        cbName.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Column Name").Value)
        cbType.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Column Type").Value)
        cbLength.Checked = CBool(_metaData.CustomPropertyCollection.Item("Add Column Length").Value)

    End Sub

    ''' <summary>
    ''' One grid row per virtual column; changing the argument order here requires changing the
    ''' index constants.
    ''' </summary>
    Private Sub InitializeVirtualInputColumns()
        For Each item As VirtualInputColumn In _virtualColumns.Collection
            dataInputOutput.Rows.Add(item.OutputColumnIsUsed, item.InputColumnName, item.OutputColumnName, _
                          item.InputColumnUpstreamComponentName, item.InputId, item.InputColumnLineageId)
        Next
    End Sub

#End Region

#Region " Methods "

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Exact-name search over the first output; 0 means no match, and callers rely on real column
    ''' IDs being above 0.
    ''' </summary>
    Private Function GetColumnOutputID(ByVal columnName As String) As Int32
        Dim dtsOutputColumn As IDTSOutputColumn100 = _
                            (From cast In _metaData.OutputCollection(0).OutputColumnCollection.Cast(Of IDTSOutputColumn100)() _
                                Where cast.Name = columnName).FirstOrDefault

        If dtsOutputColumn Is Nothing Then
            Return 0
        Else
            Return dtsOutputColumn.ID
        End If
    End Function

    ''' <summary>
    ''' Does nothing when no output column has that name.
    ''' </summary>
    Private Sub RemoveColumnIfExists(ByVal columnName As String)
        Dim id As Int32 = GetColumnOutputID(columnName)
        If id > 0 Then
            _metaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(id)
        End If
    End Sub


    ''' <summary>
    ''' CheckUniqueName runs first so a bad alias throws before any metadata is written.
    ''' SetAllUnused must precede SaveInputColumns so only rows processed as checked end up flagged.
    ''' Any exception is shown as information and the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Try
            CheckUniqueName()
            SaveOutputColumnProperties()
            _virtualColumns.SetAllUnused()
            ResetOutputColumns()
            SaveInputColumns()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' An unchecked row removes its mapped output column and any output column carrying its alias,
    ''' then strips the input column's custom properties; a checked row renames its existing output
    ''' column or creates a new one.
    ''' </summary>
    Private Sub SaveInputColumns()
        For Each row As DataGridViewRow In dataInputOutput.Rows
            If row.IsNewRow Then Continue For

            ' This is the alias currently in the grid, not the name the output column had before
            ' editing.
            Dim oldName As String = DirectCast(row.Cells(ColumnNameIndex).Value, String)
            Dim lineageId As Int32 = CInt(row.Cells(LineageIdIndex).Value)
            Dim inputId As Int32 = CInt(row.Cells(InputIdIndex).Value)

            If CBool(row.Cells(IsUsedIndex).Value) = False Then
                For Each mapped As VirtualInputColumn In _virtualColumns.Collection
                    ' An OutputColumnLineageId above 0 marks a virtual column that already has an
                    ' output column, which is removed by its lineage ID.
                    If mapped.InputId = inputId AndAlso mapped.InputColumnLineageId = lineageId AndAlso mapped.OutputColumnLineageId > 0 Then
                        _metaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID( _
                            _metaData.OutputCollection(0).OutputColumnCollection.GetOutputColumnByLineageID(mapped.OutputColumnLineageId).ID)
                    End If
                Next
                RemoveColumnIfExists(oldName)

                ' The input column exists only if it was selected earlier, so a lookup failure
                ' here is ignored.
                Try
                    _metaData.InputCollection.GetObjectByID(inputId). _
                    InputColumnCollection.GetInputColumnByLineageID(lineageId). _
                    CustomPropertyCollection.RemoveAll()

                Catch : End Try

                Continue For
            End If

            For Each vcol As VirtualInputColumn In _virtualColumns.Collection
                ' The input ID and lineage ID pair identifies the virtual column behind this row.
                If vcol.InputId <> inputId OrElse vcol.InputColumnLineageId <> lineageId Then Continue For
                vcol.OutputColumnIsUsed = True

                ' Renaming in place keeps the output column's lineage ID, so anything already
                ' mapped to it keeps working.
                If vcol.OutputColumnLineageId > 0 Then
                    _metaData.OutputCollection(0).OutputColumnCollection. _
                            GetOutputColumnByLineageID(vcol.OutputColumnLineageId).Name = DirectCast(row.Cells(ColumnNameIndex).Value, String)
                Else
                    ' A new column is created only when no output column has this alias yet;
                    ' otherwise the existing one is just marked used.
                    If GetColumnOutputID(oldName) = 0 Then
                        Dim dtsOutputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                        dtsOutputColumn.Name = (DirectCast(row.Cells(ColumnNameIndex).Value, String))
                        ' The new column copies the upstream column's type, length, precision,
                        ' scale and code page, with the type cast to the runtime DataType enum.
                        dtsOutputColumn.SetDataTypeProperties(CType(vcol.DataType, Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType), vcol.Length, vcol.Precision, vcol.Scale, vcol.CodePage)
                        'map the new output column ID to the input column
                        Try
                            ' The column is taken into the input first, so that it has an input column to
                            ' hold the property.
                            _metaData.Instantiate().SetUsageType(inputId, _metaData.InputCollection.GetObjectByID(inputId).GetVirtualInput(), lineageId, DTSUsageType.UT_READONLY)
                            ' The link to the new output column is stored on the input column,
                            ' which the SetUsageType call has just created.
                            Dim propCollection As IDTSCustomPropertyCollection100 = _metaData.InputCollection.GetObjectByID(inputId). _
                                 InputColumnCollection.GetInputColumnByLineageID(lineageId).CustomPropertyCollection
                            ' The property holds the output column's lineage ID; ContainsID marks
                            ' the value as an ID reference to the pipeline.
                            Dim prop = SharedMethods.CreateCustomPropertyInCollection(propCollection, "Output Lineage ID", "", "", "", True, False)
                            prop.ContainsID = True
                            prop.Value = dtsOutputColumn.LineageID

                        Catch ex As Exception
                            Throw
                        End Try

                        ' After creating and linking one output column, no further virtual columns
                        ' are checked for this row.
                        Exit For
                    Else
                        vcol.OutputColumnIsUsed = True
                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Each of the seven EOD_ columns is added only when its box is checked and it is absent, and
    ''' removed when unchecked, so repeated OK clicks leave one copy of each. Codes, column numbers
    ''' and lengths are DT_I4; the description is DT_STR 500 and the name columns DT_STR 100, both
    ''' on code page 1252.
    ''' </summary>
    Private Sub ResetOutputColumns()
        If cbErrorCode.Checked Then
            If GetColumnOutputID("EOD_ErrorCode") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ErrorCode"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
            End If
        Else
            RemoveColumnIfExists("EOD_ErrorCode")
        End If

        If cbErrorColumn.Checked Then
            If GetColumnOutputID("EOD_ErrorColumn") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ErrorColumn"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
            End If
        Else
            RemoveColumnIfExists("EOD_ErrorColumn")
        End If

        If cbDescription.Checked Then
            If GetColumnOutputID("EOD_ErrorDescription") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ErrorDescription"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, 500, 0, 0, 1252)
            End If
        Else
            RemoveColumnIfExists("EOD_ErrorDescription")
        End If

        If cbComponent.Checked Then
            If GetColumnOutputID("EOD_ComponentName") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ComponentName"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, 100, 0, 0, 1252)
            End If
        Else
            RemoveColumnIfExists("EOD_ComponentName")
        End If

        If cbName.Checked Then
            If GetColumnOutputID("EOD_ColumnName") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ColumnName"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, 100, 0, 0, 1252)
            End If
        Else
            RemoveColumnIfExists("EOD_ColumnName")
        End If

        If cbType.Checked Then
            If GetColumnOutputID("EOD_ColumnType") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ColumnType"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, 100, 0, 0, 1252)
            End If
        Else
            RemoveColumnIfExists("EOD_ColumnType")
        End If

        If cbLength.Checked Then
            If GetColumnOutputID("EOD_ColumnLengh") = 0 Then
                Dim outputColumn As IDTSOutputColumn100 = _metaData.OutputCollection(0).OutputColumnCollection.New()
                outputColumn.Name = "EOD_ColumnLengh"
                outputColumn.SetDataTypeProperties(Global.Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4, 0, 0, 0, 0)
            End If
        Else
            RemoveColumnIfExists("EOD_ColumnLengh")
        End If

    End Sub

    ''' <summary>
    ''' Mirror of InitialializeOutputColumnProperties, writing the seven check box states back to
    ''' the same custom properties.
    ''' </summary>
    Private Sub SaveOutputColumnProperties()
        _metaData.CustomPropertyCollection.Item("Add Error Code").Value = cbErrorCode.Checked
        _metaData.CustomPropertyCollection.Item("Add Error Column").Value = cbErrorColumn.Checked
        _metaData.CustomPropertyCollection.Item("Add Error Description").Value = cbDescription.Checked
        _metaData.CustomPropertyCollection.Item("Add Component Name").Value = cbComponent.Checked
        _metaData.CustomPropertyCollection.Item("Add Column Name").Value = cbName.Checked
        _metaData.CustomPropertyCollection.Item("Add Column Type").Value = cbType.Checked
        _metaData.CustomPropertyCollection.Item("Add Column Length").Value = cbLength.Checked
    End Sub

    ''' <summary>
    ''' Only checked rows are validated, and each is compared with every other checked row. Equals
    ''' is case-sensitive, so "Id" and "ID" both pass. For example, two checked rows aliased
    ''' "Amount" throw on the first of them, and unchecked rows may reuse any name.
    ''' </summary>
    Private Sub CheckUniqueName()
        For Each row As DataGridViewRow In dataInputOutput.Rows
            If row.IsNewRow Then Continue For
            If Not CBool(row.Cells(IsUsedIndex).Value) Then Continue For


            Dim inputId As Int32 = CInt(row.Cells(InputIdIndex).Value)
            Dim lineageId As Int32 = CInt(row.Cells(LineageIdIndex).Value)
            Dim name As String = DirectCast(row.Cells(ColumnNameIndex).Value, String)

            ' These are the names ResetOutputColumns gives its fixed columns, so an alias matching
            ' one would collide with it in the same output.
            If name.Equals("EOD_ErrorCode") _
            OrElse name.Equals("EOD_ErrorColumn") _
            OrElse name.Equals("EOD_ErrorDescription") _
            OrElse name.Equals("EOD_ComponentName") _
            OrElse name.Equals("EOD_ColumnName") _
            OrElse name.Equals("EOD_ColumnType") _
            OrElse name.Equals("EOD_ColumnLengh") Then
                Throw New ApplicationException(name & " is a reserved name, choose a different Alias.")
            End If

            For Each otherRow As DataGridViewRow In dataInputOutput.Rows
                If otherRow.IsNewRow Then Continue For
                If Not CBool(otherRow.Cells(IsUsedIndex).Value) Then Continue For

                Dim otherInputId As Int32 = CInt(otherRow.Cells(InputIdIndex).Value)
                Dim otherLineageId As Int32 = CInt(otherRow.Cells(LineageIdIndex).Value)
                Dim otherName As String = DirectCast(otherRow.Cells(ColumnNameIndex).Value, String)

                ' Skips the row being checked by comparing the input ID and lineage ID pair, not
                ' the alias.
                If inputId = otherInputId AndAlso lineageId = otherLineageId Then Continue For

                If name.Equals(otherName) Then
                    Throw New ApplicationException("Duplicate name '" & name & "', choose a different Alias.")
                End If
            Next

        Next
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Header text and icon are cosmetic, so a missing resource is ignored.
    ''' </summary>
    Private Sub ErrorOutputDescriptionForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "Error Output Description Transform"
            TaskDescriptionLabel.Text = "This component is able to retrieve information about one or many error outputs. You can choose the columns to retrieve."
            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("ErrorOutput_small"), System.Drawing.Image)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' SelectedItem can be Nothing while the list changes; otherwise exactly one group is shown,
    ''' matching the selected page string.
    ''' </summary>
    Private Sub PageListBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageListBox.SelectedIndexChanged
        If PageListBox.SelectedItem Is Nothing Then Exit Sub

        InputColumnsGroupControl.Visible = (PageListBox.SelectedItem.ToString = InputColumnsStep)
        OutputColumnsGroupControl.Visible = (PageListBox.SelectedItem.ToString = OutputColumnsStep)
    End Sub
#End Region

End Class
End Namespace
