' Supplies the validation and row-editing commands for a grid of ExpressionColumn rows shown in
' GridView1. Validation runs in two ways: the Validate button checks for duplicate names and then
' validates and compiles every row, while ValidateExpressionRow checks one row against all current
' rows through ExpressionBaseUtil.ValidateExpressions. Cut, copy and paste share one cloned row
' held in _clipBoardColumn. Delete, paste and move change SortOrder values, and ReAdjustSortOrder
' then renumbers them. Most commands end with RefreshCommandButtons so the toolbar matches the
' focused row. The two lookup-edit handlers copy SSIS input column metadata or a chosen action
' into the focused row.
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.ExpressionEngine


Imports ZENMEFEN.TaskFactory.Enums
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.Utils


Partial Public Class AdvancedExpressionControl
    Inherits UserControl


#Region "Class Variables"

#Region "Private Variables"
    ''' <summary>
    ''' Read by the Cancel handler: when True, closing asks the user to confirm before pending
    ''' changes are discarded.
    ''' </summary>
    Private _dirty As Boolean
    ''' <summary>
    ''' Passed to ExpressionBaseUtil.ValidateExpressions when a single row is validated.
    ''' </summary>
    Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections
    ''' <summary>
    ''' Its first input supplies the input column whose metadata is copied into a row when a column
    ''' is picked.
    ''' </summary>
    Private _ComponentMetaData As IDTSComponentMetaData100
    ''' <summary>
    ''' Design-time wrapper used to mark a picked upstream column as read-write.
    ''' </summary>
    Private _dtsDesignTimeComponent As CManagedComponentWrapper
    ''' <summary>
    ''' Paste adds rows here, MoveRow reloads it from GridView1.DataSource, and GetUniqueColumnName
    ''' checks new names against it.
    ''' </summary>
    Private _exprCols As BindingList(Of ExpressionColumn)
    ''' <summary>
    ''' The three field-info lists are passed to the validator. The output list is also passed to
    ''' the duplicate-name check.
    ''' </summary>
    Private _outputFieldInfos As List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
    Private _inputFieldInfos As List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
    Private _variableFieldInfos As List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)

    ''' <summary>
    ''' Set by the column-name handler whether or not a column was actually chosen.
    ''' </summary>
    Private _columnsModified As Boolean
    ''' <summary>
    ''' Holds a clone of a copied or cut row. Paste clones it again, so one copy can be pasted many
    ''' times. While it is Nothing the Paste button stays disabled.
    ''' </summary>
    Private _clipBoardColumn As ExpressionColumn

#End Region
#End Region

    ''' <summary>
    ''' Checks that the row's expression text converts to the .NET type matching its data type. A
    ''' failed check throws from Convert (FormatException or OverflowException) rather than
    ''' returning False. For example, DT_I1 with "200" overflows SByte (range -128 to 127). DT_UI2
    ''' goes through Convert.ToChar, which needs text exactly one character long, so "65" throws.
    ''' The string types always convert. The types listed with empty cases are not checked, and for
    ''' those the function simply returns True.
    ''' </summary>
    Private Function TestConversion(ByVal expressionCol As ExpressionColumn) As Boolean
        Select Case expressionCol.DataType
            Case Enums.DataTypeEnum.DT_BOOL
                Convert.ToBoolean(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_DATE, Enums.DataTypeEnum.DT_DBDATE, Enums.DataTypeEnum.DT_DBTIMESTAMP
                Convert.ToDateTime(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_I1
                Dim dummyVar As SByte = Convert.ToSByte(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_I2
                Dim dummyVar As Int16 = Convert.ToInt16(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_I4
                Dim dummyVar As Int32 = Convert.ToInt32(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_I8
                Convert.ToInt64(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_UI2
                Dim dummyVar As Char = Convert.ToChar(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_UI4
                Convert.ToUInt32(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_UI8
                Convert.ToUInt64(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_WSTR, Enums.DataTypeEnum.DT_STR
                Dim dummy As String = Convert.ToString(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_NUMERIC, Enums.DataTypeEnum.DT_DECIMAL
                Convert.ToDecimal(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_R4
                Dim dummyVar As Single = Convert.ToSingle(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_R8
                Convert.ToDouble(SharedMethods.EmptyToNull(expressionCol.Expression))
            Case Enums.DataTypeEnum.DT_BYTES
            Case Enums.DataTypeEnum.DT_CY
            Case Enums.DataTypeEnum.DT_DBTIME
            Case Enums.DataTypeEnum.DT_DBTIME2
            Case Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
            Case Enums.DataTypeEnum.DT_FILETIME
            Case Enums.DataTypeEnum.DT_GUID
            Case Enums.DataTypeEnum.DT_IMAGE
            Case Enums.DataTypeEnum.DT_NTEXT
            Case Enums.DataTypeEnum.DT_TEXT
            Case Enums.DataTypeEnum.DT_VARIANT
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Validates one row by handing the validator a one-item list, marked dirty, together with the
    ''' full current row list. This way names and references are checked against the other rows. The
    ''' expression test runs only when the row's DisableExpressionTest is False. RefreshUsedColumns
    ''' runs afterwards whatever the outcome.
    ''' </summary>
    Public Sub ValidateExpressionRow(ByVal exprCol As ExpressionColumn)
        ValidateHasData()


        Dim exprColList As New List(Of ExpressionColumn)
        exprCol.IsDirty = True
        exprColList.Add(exprCol)


        Dim eachExpressionFieldInfo As ZENMEFEN.ExpressionEngine.ExpressionFieldInfo = GetExpressionInfo(exprCol)

        Dim errText As String = String.Empty
        Dim warnText As Object = String.Empty

        Dim testingBool As Boolean = Not exprCol.DisableExpressionTest
        Dim OutputColList As List(Of ExpressionColumn) = GetCurrentData()


        Dim doCleansingEvaluation As Boolean = True

        Dim validationSuccess As Boolean = ExpressionBaseUtil.ValidateExpressions(Me.ExpressionMode, OutputColList, exprColList, True, True, testingBool, True, warnText,
                                                                                  String.Empty, errText, _outputFieldInfos,
                                                                                  _inputFieldInfos, _variableFieldInfos, doCleansingEvaluation, String.Empty, Nothing, _connections, True, False, False)
        RefreshUsedColumns(True)

    End Sub

    ''' <summary>
    ''' Returns the focused row cast to ExpressionColumn. Callers check for Nothing, which is what
    ''' they get when no data row has focus.
    ''' </summary>
    Public Function GetCurrentRow() As ExpressionColumn

        Dim gvExpressions As GridView = Me.GridView1

        Return CType(gvExpressions.GetRow(gvExpressions.FocusedRowHandle), ExpressionColumn)

    End Function

    ''' <summary>
    ''' Asks for confirmation only when _dirty is set. Button2 (No) is the default, so pressing
    ''' Enter keeps the dialog open. DialogResult is set before OnCancelClicked is raised, so the
    ''' host sees Cancel when it handles the event.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            If _dirty Then
                If MessageBox.Show("Are you sure you want to close and discard any pending changes?", "Close Dialogbox", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                    Return
                End If
            End If

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

            RaiseEvent OnCancelClicked(Me, e)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The lookup's EditValue holds a lineage ID, and only values above zero mean a column was
    ''' chosen. SetUsageType must run first: it turns the virtual column into an input column, and
    ''' only then can GetInputColumnByLineageID find it. The column's name, code page, length,
    ''' scale, precision and data type are then copied onto the focused row, along with a reference
    ''' to the column itself.
    ''' </summary>
    Private Sub cboColumnName_SelectedIndexChanged(ByVal sender As Object)
        Dim colEdit As LookUpEdit = CType(sender, LookUpEdit)
        Dim tmp As Object = colEdit.EditValue
        Dim colId As Integer = Convert.ToInt32(tmp)
        If colId > 0 Then
            Dim _inputCol As IDTSInput100 = _ComponentMetaData.InputCollection(0)
            Dim _dtsInput As IDTSInput100 = _inputCol
            _dtsDesignTimeComponent.SetUsageType(_dtsInput.ID, _dtsInput.GetVirtualInput(), CInt(colEdit.EditValue), DTSUsageType.UT_READWRITE)

            Dim _dtsInputColumn As IDTSInputColumn100 = _dtsInput.InputColumnCollection.GetInputColumnByLineageID(CInt(colEdit.EditValue))
            With _dtsInputColumn
                With GetCurrentRow()
                    .Name = _dtsInputColumn.Name
                    .CodePage = _dtsInputColumn.CodePage
                    .Length = _dtsInputColumn.Length
                    .Scale = _dtsInputColumn.Scale
                    .Precision = _dtsInputColumn.Precision
                    .DataType = _dtsInputColumn.DataType
                    .SSISColumn = _dtsInputColumn
                End With
            End With

            ' The grid does not see property changes made directly on the row object, so each
            ' changed cell is redrawn by hand.
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, NameColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, DataTypeColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, LengthColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, PrecisionColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, CodePageColumn)

        End If
        _columnsModified = True
    End Sub

    ''' <summary>
    ''' Stores the chosen action on the focused row as an integer. Choosing ReplaceExistingData
    ''' clears the Expression and RenameColumn clears the Name, so neither keeps text meant for the
    ''' previous action. Add leaves both alone. Expression info is then rebuilt and the two affected
    ''' cells are redrawn.
    ''' </summary>
    Private Sub cboPortAction_SelectedIndexChanged(ByVal sender As Object)

        Dim colEdit As LookUpEdit = CType(sender, LookUpEdit)
        Dim actionEnum As enumExpressionTaskAction = DirectCast(CInt(colEdit.EditValue), enumExpressionTaskAction)

        Dim expressionCol As ExpressionColumn = GetCurrentRow()
        expressionCol.ColumnAction = CInt(actionEnum)

        Select Case actionEnum
            Case enumExpressionTaskAction.Add
            Case enumExpressionTaskAction.ReplaceExistingData
                expressionCol.Expression = String.Empty
            Case enumExpressionTaskAction.RenameColumn
                expressionCol.Name = String.Empty
        End Select

        GetExpressionInfo(expressionCol)

        GridView1.RefreshRowCell(GridView1.FocusedRowHandle, NameColumn)
        GridView1.RefreshRowCell(GridView1.FocusedRowHandle, ExpressionColumn)

    End Sub

#Region "Sack o Methods"

    ''' <summary>
    ''' Runs the duplicate-name check on the current rows, passing them as both lists along with the
    ''' output field infos; the result comes back through validationSuccess. On failure an alert is
    ''' shown and False is returned, which stops the caller.
    ''' </summary>
    Private Function ValidateDupeName() As Boolean
        Dim _currentData As List(Of ExpressionColumn) = GetCurrentData()
        Dim validationSuccess As Boolean
        ExpressionBaseUtil.ValidateForDuplicateName(_currentData, _currentData, _outputFieldInfos, validationSuccess)


        If validationSuccess = False Then
            Dim msgResult As System.Windows.Forms.DialogResult = MessageHandler.ShowMessage("Validation failed. Duplicate Name not allowed.", "Validation Alert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The duplicate-name check runs first, so nothing is compiled while names clash. A True result
    ''' with no messages reports success. If there are any messages, the alert shows only errMsgs:
    ''' with warnings but no errors, the alert shows just its heading. A False result shows errMsgs
    ''' as an error.
    ''' </summary>
    Private Sub ValidateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Try
            Dim warnMsgs As String = String.Empty
            Dim errMsgs As String = String.Empty
            If ValidateDupeName() = False Then Exit Sub
            Dim result As Boolean = ValidateAndCompileAll(errMsgs, True, String.Empty, warnMsgs)

            If result Then
                If String.IsNullOrEmpty(errMsgs) AndAlso String.IsNullOrEmpty(warnMsgs) Then
                    Dim msgResult As System.Windows.Forms.DialogResult = MessageHandler.ShowMessage("All expressions validated successfully!!!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Else
                    Dim msgResult As System.Windows.Forms.DialogResult = MessageHandler.ShowMessage("One or more expressions failed to validate" & vbCrLf & vbCrLf & errMsgs, "Validation Alert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing)
                End If
            Else
                MessageHandler.ShowErrorMessageSimple(errMsgs, False, "Error", Nothing)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Cut passes True so the row is cloned before it leaves the grid. After a deletion
    ''' ReAdjustSortOrder closes the gap: orders 0, 1, 2 with row 1 deleted become 0, 1. The
    ''' renumbering and button refresh also run when no row was focused.
    ''' </summary>
    Private Sub DeleteRow(Optional ByVal setClipBoard As Boolean = False)
        Dim expressionCol As ExpressionColumn = GetCurrentRow()

        If Not expressionCol Is Nothing Then
            If setClipBoard Then
                _clipBoardColumn = CType(expressionCol.Clone, ExpressionColumn)
            End If
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
        End If

        ReAdjustSortOrder()
        RefreshUsedColumns(True)
        RefreshCommandButtons()
    End Sub

    ''' <summary>
    ''' Copying with no focused row clears the clipboard, which disables Paste.
    ''' </summary>
    Private Sub SetCopyColumn()
        Dim cParam As ExpressionColumn = GetCurrentRow()
        If Not cParam Is Nothing Then
            _clipBoardColumn = CType(cParam.Clone, ExpressionColumn)
        Else
            _clipBoardColumn = Nothing
        End If
        RefreshCommandButtons()
    End Sub

    ''' <summary>
    ''' Expects _clipBoardColumn to be set, which Paste's enabled state ensures. Adding 0.1 places
    ''' the clone's order just after the focused row's order: after a focused row at 2 it becomes
    ''' 2.1, before 3. ReAdjustSortOrder then turns the orders back into whole numbers by grid
    ''' position. Focus then moves to the row after the one that was focused. If setting focus
    ''' fails, the error is ignored.
    ''' </summary>
    Private Sub PasteColumn()
        Dim selectedRowIndex As Integer = GridView1.FocusedRowHandle
        Dim expressionCol As ExpressionColumn = GetCurrentRow()
        Dim exprCol As ExpressionColumn = CType(_clipBoardColumn.Clone, ExpressionColumn)
        If Not expressionCol Is Nothing Then
            exprCol.SortOrder = expressionCol.SortOrder + 0.1
        Else
            exprCol.SortOrder = exprCol.SortOrder + 0.1
        End If

        ' Pasting "Amount" next to an existing "Amount" gives "Amount 1", or a higher number if
        ' that name is also taken.
        exprCol.Name = GetUniqueColumnName(exprCol.Name)

        exprCol.IsDirty = True
        _exprCols.Add(exprCol)
        GridView1.RefreshData()

        ReAdjustSortOrder()
        Try
            GridView1.FocusedRowHandle = selectedRowIndex + 1
        Catch ex As Exception

        End Try

        RefreshCommandButtons()

    End Sub

    ''' <summary>
    ''' Always calls GetNewName at least once, so the input name itself is never returned, even when
    ''' it is unique. Names are compared without regard to case. For example, "Col" with "col 1"
    ''' present tries "Col 1" (taken), then "Col 2" (free), and returns "Col 2".
    ''' </summary>
    Public Function GetUniqueColumnName(ByVal s As String) As String
        Dim found As Boolean = True
        Dim sTemp As String = s

        While found
            sTemp = GetNewName(sTemp)
            found = False
            For Each exprColLoop As ExpressionColumn In _exprCols
                If exprColLoop.Name.ToLower = sTemp.ToLower Then
                    found = True
                End If
            Next
        End While

        Return sTemp
    End Function

    ''' <summary>
    ''' A name with no trailing digits gets " 1" added. Otherwise the digits are stripped and
    ''' replaced by their value plus one: "Col9" becomes "Col10", and "Col 09" becomes "Col 10"
    ''' because leading zeros are lost. A digit run too large for Int64 makes Convert.ToInt64 throw.
    ''' </summary>
    Public Function GetNewName(ByVal s As String) As String
        Dim lastNumber As String = GetLastNumber(s)
        If String.IsNullOrEmpty(lastNumber) Then
            s = s + " 1"
        Else
            s = s.TrimEnd("0123456789".ToCharArray)
            s = s + CStr(Convert.ToInt64(lastNumber) + 1)
        End If
        Return s
    End Function

    ''' <summary>
    ''' Scans back from the end and collects the trailing run of digits. It returns an empty string
    ''' when the name is empty or does not end in a digit, for example "A12b".
    ''' </summary>
    Public Function GetLastNumber(ByVal s As String) As String
        Dim c As Char
        Dim sLastNumber As String = ""
        For i As Integer = s.Length - 1 To 0 Step -1
            c = s(i)

            If Char.IsDigit(c) = False Then Exit For
            sLastNumber = CStr(c) + sLastNumber
        Next

        Return sLastNumber
    End Function

    ''' <summary>
    ''' Leaves creation of the new row to the grid, then refreshes the toolbar.
    ''' </summary>
    Public Sub AddNewRow()
        GridView1.AddNewRow()
        RefreshCommandButtons()
    End Sub

    ''' <summary>
    ''' Builds a new font from the family name and the adjusted size only, so only the family and
    ''' size carry over. A size that reaches zero or below makes the Font constructor throw, and the
    ''' toolbar handlers catch and report this.
    ''' </summary>
    Public Sub FontPlusMinus(ByVal incr As Double)
        Dim fnt As Font = GridView1.Appearance.Row.Font
        GridView1.Appearance.Row.Font = New Font(fnt.FontFamily.Name, _
                                                 Convert.ToSingle(fnt.Size + incr))
    End Sub

    ''' <summary>
    ''' True moves the row up and False moves it down. Nothing happens at the top or bottom edge.
    ''' The row trades SortOrder values with its neighbour: rows at orders 1 and 2 end up at 2 and
    ''' 1. Focus follows the moved row. The handle is read again and restored after RefreshData so
    ''' focus stays on the moved row after the grid refreshes.
    ''' </summary>
    Private Sub MoveRow(ByVal direction As Boolean)


        Dim gvExpressions As GridView = Me.GridView1
        gvExpressions.GridControl.Focus()

        Dim currIdx As Integer = gvExpressions.FocusedRowHandle
        If direction Then
            If currIdx <= 0 Then Return
        Else
            If currIdx >= gvExpressions.DataRowCount - 1 Then Return
        End If

        ' Reloads the bound list so the rows read below are the objects the grid shows.
        _exprCols = CType(GridView1.DataSource, BindingList(Of ExpressionColumn))


        Dim row As ExpressionColumn = DirectCast(GetCurrentRow(), ExpressionColumn)
        Dim otherRow As ExpressionColumn
        If direction Then
            otherRow = GetRowData(currIdx - 1)
        Else
            otherRow = GetRowData(currIdx + 1)
        End If


        Dim tmp As Object = row.SortOrder
        Dim tmp2 As Object = otherRow.SortOrder
        row.SortOrder = Convert.ToDouble(tmp2)
        otherRow.SortOrder = Convert.ToDouble(tmp)

        Try
            If direction Then
                gvExpressions.FocusedRowHandle = currIdx - 1
            Else
                gvExpressions.FocusedRowHandle = currIdx + 1
            End If

        Catch ex As Exception

        End Try

        Dim x As Integer = gvExpressions.FocusedRowHandle

        Me.GridView1.RefreshData()
        GridView1.FocusedRowHandle = x
        RefreshCommandButtons()

    End Sub

    ''' <summary>
    ''' A negative focused handle means no data row, which disables the row commands. Move Down also
    ''' needs a row below. Move Up stays enabled on the first row, where MoveRow then does nothing.
    ''' Quick Test is enabled only when a row is focused and its tests are not disabled. The
    ''' description panel shows the focused row's text, or is cleared and disabled when no row is
    ''' focused.
    ''' </summary>
    Public Sub RefreshCommandButtons()
        Dim rowIdx As Integer = GridView1.FocusedRowHandle
        Dim ExprCol As ExpressionColumn = GetCurrentRow()

        CommonToolbar1.ButtonMoveUp.Enabled = rowIdx >= 0
        CommonToolbar1.ButtonCut.Enabled = rowIdx >= 0
        CommonToolbar1.ButtonCopy.Enabled = rowIdx >= 0
        CommonToolbar1.ButtonPaste.Enabled = Not _clipBoardColumn Is Nothing
        CommonToolbar1.ButtonMoveDown.Enabled = rowIdx < GridView1.DataRowCount - 1 And rowIdx >= 0
        CommonToolbar1.ButtonDelete.Enabled = rowIdx >= 0

        cmdQuickTest.Enabled = If(rowIdx >= 0, Not ExprCol.DisableExpressionTest, False)

        If Not ExprCol Is Nothing Then
            pnlPortDescription.Enabled = True


            txtPortDesc.Text = ExprCol.Description

        Else
            txtPortDesc.Text = ""
            pnlPortDescription.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Every toolbar handler below wraps its command so that any exception is shown in an error
    ''' message. Cut is a delete that first fills the clipboard.
    ''' </summary>
    Private Sub CommonToolbar1_OnNewClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnNewClick
        Try
            AddNewRow()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnDeleteClick
        Try
            DeleteRow(False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnFontMinusClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnFontMinusClick
        Try
            FontPlusMinus(-0.5)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnFontPlusClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnFontPlusClick
        Try
            FontPlusMinus(0.5)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnMoveUpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnMoveUpClick
        Try
            MoveRow(True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnMoveDownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnMoveDownClick
        Try
            MoveRow(False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnCopyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCopyClick
        Try
            SetCopyColumn()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnCutClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCutClick
        Try
            DeleteRow(True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnPasteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnPasteClick
        Try
            PasteColumn()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites SortOrder as 0 to n-1 by grid row position, which removes fractional orders left by
    ''' paste and gaps left by delete.
    ''' </summary>
    Public Sub ReAdjustSortOrder()
        For rowCount As Integer = 0 To GridView1.DataRowCount - 1
            GetRowData(rowCount).SortOrder = rowCount
        Next
    End Sub

    ''' <summary>
    ''' DT_STR rows get the default code page, and DT_DBTIMESTAMP resets Scale to 0. Other types
    ''' keep their existing code page and scale.
    ''' </summary>
    Private Sub OnDataTypeChanged(ByVal exprColumn As ExpressionColumn, ByVal dataTypesCombo As LookUpEdit)
        exprColumn.DataType = DirectCast(CInt(dataTypesCombo.EditValue), DataTypeEnum)
        If CInt(dataTypesCombo.EditValue) = DataTypeEnum.DT_STR Then
            exprColumn.CodePage = SharedMethods.GetDefaultCodePage()
        ElseIf CInt(dataTypesCombo.EditValue) = DataTypeEnum.DT_DBTIMESTAMP Then
            exprColumn.Scale = 0
        End If

    End Sub

End Class
