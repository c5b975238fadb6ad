' Handles row validation, tracking of which inputs the expressions use, and the toolbar commands
' for the expression grid. Grid edits are pushed through UpdateInnerObject and then
' ExpressionBaseUtil.ValidateExpressions. RefreshUsedColumns then re-marks the IsUsed flags in the
' shared _inColList, _inVarList and _inConnList and can redraw the column browser tree. Row order
' lives in each row's SortOrder: paste and move change it, and ReAdjustSortOrder renumbers rows
' from their grid positions. _CopiedExpression is the clipboard row shared by cut, copy, paste and
' the Paste button state, and ExpressionMode decides whether the action and type/name editors work
' on task actions and variables or on pipeline columns and data types.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.ExpressionEngine
Partial Public Class AdvancedExpressionControl
    Inherits UserControl
#Region "   Local Methods   "

    ''' <summary>
    ''' Looks up the matching entry in listToScan through FindFieldInfo and sets its IsUsed flag.
    ''' Returns True when a match was found and False when none was, leaving the list untouched;
    ''' callers in this class ignore the result.
    ''' </summary>
    Private Function SetFieldInfoUsage(ByVal fldToFind As ExpressionFieldInfo, ByVal listToScan As List(Of ExpressionFieldInfo), ByVal usedFlag As Boolean) As Boolean
        Dim fld As ExpressionFieldInfo = FindFieldInfo(fldToFind, listToScan)
        If Not fld Is Nothing Then
            fld.IsUsed = usedFlag
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Procedure RefreshUsedColumns - Reset The Occurrences No, refresh the occurrences no based on
    '''                                columns, variables and connections used in the different expressions
    ''' </summary>
    Public Sub RefreshUsedColumns(ByVal reloadControls As Boolean)
        'all used columns should be disabled
        'every used column/variable or connection should be enabled
        If ExpressionMode <> ExpressionMode.ExpressionTask Then
            ' Every flag is cleared first so that inputs no longer referenced by any row end up
            ' unmarked. ExpressionTask mode skips the whole refresh.
            ResetColVarUsedStatus()
            ' Rows whose ExpressionInfo is Nothing are skipped here, so they mark no columns,
            ' variables or connections in this pass.
            For Each ec As ExpressionColumn In _expressionColumnBindingList
                If Not ec.ExpressionInfo Is Nothing Then
                    If Not ec.ExpressionInfo.UsedColumns Is Nothing Then
                        For Each ef As ExpressionFieldInfo In ec.ExpressionInfo.UsedColumns
                            SetFieldInfoUsage(ef, _inColList, True)
                        Next
                    Else
                        ' When UsedColumns is Nothing, usage is read from the placeholder text
                        ' instead. Variable columns match their name case-insensitively in the
                        ' form "<<%name||". Other columns match either as the row's target column,
                        ' through ColumnAction, or by a case-sensitive "||lineage%>>" tag. For
                        ' example, lineage 42 is marked when the text contains "||42%>>".
                        For Each c As ExpressionFieldInfo In _inColList
                            If c.IsVariableColumn Then
                                If ec.ExpressionWithPlaceHolders.ToLower.Contains("<<%" & c.Name.ToLower & "||") Then
                                    c.IsUsed = True
                                End If
                            ElseIf ec.ColumnAction > 0 AndAlso c.LineageID = ec.ColumnAction Then
                                c.IsUsed = True
                            ElseIf ec.ExpressionWithPlaceHolders.Contains("||" & c.LineageID & "%>>") Then
                                c.IsUsed = True
                            End If
                        Next
                    End If

                    ' Variables and connections have no text fallback: a row with a Nothing list
                    ' marks none of them.
                    If Not ec.ExpressionInfo.UsedVariables Is Nothing Then
                        For Each ef As ExpressionFieldInfo In ec.ExpressionInfo.UsedVariables
                            SetFieldInfoUsage(ef, _inVarList, True)
                        Next
                    End If

                    If Not ec.ExpressionInfo.UsedConnections Is Nothing Then
                        For Each ef As ExpressionFieldInfo In ec.ExpressionInfo.UsedConnections
                            SetFieldInfoUsage(ef, _inConnList, True)
                        Next
                    End If
                End If
            Next
            ' In DerivedColumn mode, every row's target column is marked, including rows whose
            ' ExpressionInfo is Nothing and so were skipped above.
            If ExpressionMode = ExpressionMode.DerivedColumn Then
                For Each row As ExpressionColumn In _expressionColumnBindingList
                    If row.ColumnAction > 0 Then
                        For Each c As ExpressionFieldInfo In _inColList
                            If c.LineageID = row.ColumnAction Then
                                ' Passing c back in re-finds the same entry through FindFieldInfo;
                                ' Exit For stops at the first column with that lineage.
                                SetFieldInfoUsage(c, _inColList, True)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
            ' With reloadControls False only the flags change, and the browser tree keeps its old
            ' marks until a later call passes True.
            If reloadControls Then
                ColumnBrowser1.RefreshTreeForUsedCols(_inColList)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False only when the conversion throws, and stores that exception's message in
    ''' ErrorText. ValidateDataType returns True on every path that does not throw, so a successful
    ''' check sets IsValid and clears ErrorText.
    ''' </summary>
    Public Function ValidateDirectValueRow(ByVal exprCol As ExpressionColumn) As Boolean
        Try
            If ValidateDataType(exprCol) = True Then
                exprCol.IsValid = True
                exprCol.ErrorText = ""
            End If
        Catch ex As Exception
            exprCol.IsValid = False
            exprCol.ErrorText = ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Checks a direct value by converting the Expression text to the .NET type for the row's
    ''' DataType and discarding the result, so a bad value surfaces as an exception. For example,
    ''' DT_UI1 with "300" throws OverflowException because a byte holds 0 to 255. Text goes through
    ''' SharedMethods.EmptyToNull before each conversion. DT_STR and DT_WSTR accept any text, and
    ''' types with empty Case branches or no branch at all pass without a check.
    ''' </summary>
    Private Function ValidateDataType(ByVal exprCol As ExpressionColumn) As Boolean

        Select Case exprCol.DataType
            Case Enums.DataTypeEnum.DT_BOOL
                Convert.ToBoolean(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_DATE, Enums.DataTypeEnum.DT_DBDATE, Enums.DataTypeEnum.DT_DBTIMESTAMP
                Convert.ToDateTime(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_UI1
                Convert.ToByte(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_I2
                Convert.ToInt16(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_I4
                Convert.ToInt32(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_I8
                Convert.ToInt64(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_UI2
                Convert.ToChar(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_UI4
                Convert.ToUInt32(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_UI8
                Convert.ToUInt64(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_STR, Enums.DataTypeEnum.DT_WSTR
                Convert.ToString(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_NUMERIC, Enums.DataTypeEnum.DT_DECIMAL
                Convert.ToDecimal(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_R4
                Convert.ToSingle(SharedMethods.EmptyToNull(exprCol.Expression))
            Case Enums.DataTypeEnum.DT_R8
                Convert.ToDouble(SharedMethods.EmptyToNull(exprCol.Expression))

                'NOTE: These are not coded until they are tested and integrated into the Data Buffer Reader
            Case Enums.DataTypeEnum.DT_UI2
            Case Enums.DataTypeEnum.DT_I1
            Case Enums.DataTypeEnum.DT_BYTES
            Case Enums.DataTypeEnum.DT_CY
            Case Enums.DataTypeEnum.DT_DBTIME
            Case Enums.DataTypeEnum.DT_DBTIMESTAMP2
            Case Enums.DataTypeEnum.DT_DBTIME2
            Case Enums.DataTypeEnum.DT_FILETIME
            Case Enums.DataTypeEnum.DT_GUID
            Case Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Refreshes the input info and marks the row dirty. UpdateInnerObject runs before validating
    ''' so the validator sees the latest grid edits. Only this row is validated, as a one-item list,
    ''' against the full grid list; DisableExpressionTest turns off the test run. errMsg and retObj
    ''' are not read afterwards. RefreshUsedColumns(True) then updates the browser tree to match the
    ''' inputs the edited expression now uses.
    ''' </summary>
    Public Sub ValidateExpressionRow(ByVal exprCol As ExpressionColumn)
        'Try atleast to compile expression
        PopulatesInputInfo()
        Dim lst As New List(Of ExpressionColumn)
        exprCol.IsDirty = True
        lst.Add(exprCol)

        UpdateInnerObject(exprCol)

        Dim errMsg As String = String.Empty
        Dim retObj As Object = String.Empty
        Dim testExpression As Boolean = Not exprCol.DisableExpressionTest

        ExpressionBaseUtil.ValidateExpressions(ExpressionMode, GetDataSourceAsList(), lst, True, _
                                                   True, testExpression, True, _
                                                   retObj, "", errMsg, _
                                                   _inColList, _inVarList, _inConnList, _
                                                   True, "", Nothing, mConnections, True, False, False)
        RefreshUsedColumns(True)
    End Sub

    ''' <summary>
    ''' Returns the row at the focused handle; callers such as DelCurrentRow and CopyRow test the
    ''' result for Nothing.
    ''' </summary>
    Public Function GetCurrentRow() As ExpressionColumn
        Return GridView1.GetRow(GridView1.FocusedRowHandle)
    End Function

#End Region

#Region "   Command Events  "
    ''' <summary>
    ''' Confirmation is asked only when mDirtyFlag is set, with No as the default button.
    ''' DialogResult is set to Cancel before OnCancelClicked is raised, so a handler can read it.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            If mDirtyFlag Then
                If MessageBox.Show("Are you sure you want to close and discard any pending changes?", "Close Dialogbox", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Exit Sub
                End If
            End If
            DialogResult = DialogResult.Cancel
            RaiseEvent OnCancelClicked(Me, e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs only when the selected lineage ID is positive. It makes that column read-write on the
    ''' component's first input so the row can overwrite it. It then copies the name, code page,
    ''' length, scale, precision, data type and the column object itself into the focused row.
    ''' _actionDropdownReloadNeeded is set whatever the value, so the action list is rebuilt on next
    ''' use.
    ''' </summary>
    Private Sub OnActionChanged_Transform(ByVal sender As Object)
        Dim cmb As LookUpEdit = DirectCast(sender, LookUpEdit)
        If Convert.ToInt32(cmb.EditValue) > 0 Then


            ' Only InputCollection(0) is consulted; the lineage ID is resolved against that
            ' input's virtual input and its input columns.
            Dim vInput As IDTSInput100 = mMetaData.InputCollection(0)
            mDesignTimeComponent.SetUsageType(vInput.ID, vInput.GetVirtualInput, CInt(cmb.EditValue), DTSUsageType.UT_READWRITE)

            Dim pipeLineColumn As IDTSInputColumn100 = vInput.InputColumnCollection.GetInputColumnByLineageID(cmb.EditValue)
            Dim row As ExpressionColumn = GetCurrentRow()

            row.Name = pipeLineColumn.Name
            row.CodePage = pipeLineColumn.CodePage
            row.Length = pipeLineColumn.Length
            row.Scale = pipeLineColumn.Scale
            row.Precision = pipeLineColumn.Precision
            row.DataType = pipeLineColumn.DataType
            row.SSISColumn = pipeLineColumn

            ' Only these five cells are redrawn; the row's other new values appear on the next
            ' grid refresh.
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, NameColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, DataTypeColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, LengthColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, PrecisionColumn)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, CodePageColumn)


        End If
        Me._actionDropdownReloadNeeded = True
    End Sub
    ''' <summary>
    ''' Stores the chosen task action in ColumnAction. Action 4 clears the Expression and action 5
    ''' clears the Name, while action 1 and any other value keep both. The row is then pushed to its
    ''' inner object, and the Name and Expression cells are redrawn.
    ''' </summary>
    Private Sub OnActionChanged_Task(ByVal sender As Object)
        Dim cmb As LookUpEdit = DirectCast(sender, LookUpEdit)
        Dim selectedAction As enumExpressionTaskAction = CInt(cmb.EditValue)
        Dim row As ExpressionColumn = GetCurrentRow()
        row.ColumnAction = selectedAction

        If selectedAction = 1 Then
        ElseIf selectedAction = 4 Then
            row.Expression = ""
        ElseIf selectedAction = 5 Then
            row.Name = ""
        End If

        UpdateInnerObject(row)

        GridView1.RefreshRowCell(GridView1.FocusedRowHandle, NameColumn)
        GridView1.RefreshRowCell(GridView1.FocusedRowHandle, ExpressionColumn)
    End Sub

    ''' <summary>
    ''' Passes the grid list as both lists, together with _inColList, to ValidateForDuplicateName.
    ''' When hasDuplicate comes back False it shows the duplicate-name alert and returns False;
    ''' otherwise it returns True. cmdValidate_Click stops as soon as this returns False.
    ''' </summary>
    Private Function ValidateForDuplicateGridColumn() As Boolean
        ' Call the procedure which checks for duplicate name
        Dim colList As List(Of ExpressionColumn) = GetDataSourceAsList()
        Dim hasDuplicate As Boolean
        ExpressionBaseUtil.ValidateForDuplicateName(colList, colList, _inColList, hasDuplicate)
        If hasDuplicate = False Then
            MessageHandler.ShowMessage("Validation failed. Duplicate Name not allowed.", _
                                       "Validation Alert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Runs the duplicate check first and then compiles every row through ValidateAndCompileAll.
    ''' </summary>
    Private Sub cmdValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Try
            Dim errorMessage As String = String.Empty
            Dim noCompileFailures As String = String.Empty

            If ValidateForDuplicateGridColumn() = False Then
                Exit Sub
            End If

            If ValidateAndCompileAll(errorMessage, True, "", noCompileFailures) = True Then
                ' Success needs a True result and both message strings empty. Text in
                ' noCompileFailures alone also leads to the alert, but the alert shows only
                ' errorMessage.
                If String.IsNullOrEmpty(errorMessage) = True AndAlso String.IsNullOrEmpty(noCompileFailures) = True Then
                    MessageHandler.ShowMessage("All expressions validated successfully!!!", _
                           "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Else
                    MessageHandler.ShowMessage("One or more expressions failed to validate" _
                                               & vbCrLf _
                                               & vbCrLf _
                                               & errorMessage, _
                                               "Validation Alert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing)
                End If
            Else
                ' A False result from ValidateAndCompileAll shows errorMessage as an error instead
                ' of a validation alert.
                MessageHandler.ShowErrorMessageSimple(errorMessage, False, "Error", Nothing)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub

#End Region

#Region "Toolbar Functions"
    ''' <summary>
    ''' For a cut, the row is cloned before it is deleted, so the clipboard copy survives the
    ''' deletion. Renumbering, the used-input refresh and the button refresh run even when no row
    ''' was focused. The deleted expression may have been the only user of an input, which is why
    ''' RefreshUsedColumns runs here.
    ''' </summary>
    Private Sub DelCurrentRow(ByVal copyToClipboard As Boolean)
        Dim row As ExpressionColumn = GridView1.GetRow(GridView1.FocusedRowHandle)
        If Not row Is Nothing Then
            If copyToClipboard Then
                _CopiedExpression = CType(row.Clone, ExpressionColumn)
            End If
            GridView1.DeleteRow(GridView1.FocusedRowHandle)
        End If
        ReAdjustSortOrder()
        RefreshUsedColumns(True)
        RefreshCommandButtons()
    End Sub

    Private Sub CopyRow()
        Dim row As ExpressionColumn = GetCurrentRow()
        If Not row Is Nothing Then
            ' A clone is stored, so later edits to the grid row do not change the clipboard copy.
            _CopiedExpression = CType(row.Clone, ExpressionColumn)
        Else
            ' Clearing the clipboard when nothing is focused also disables Paste in
            ' RefreshCommandButtons.
            _CopiedExpression = Nothing
        End If
        RefreshCommandButtons()
    End Sub
    ''' <summary>
    ''' Requires _CopiedExpression to be set; the Paste button is enabled only then. Each paste
    ''' clones the clipboard again, so one copy can be pasted many times.
    ''' </summary>
    Private Sub PasteRow()
        Dim previousHandle As Integer = GridView1.FocusedRowHandle
        Dim currentRow As ExpressionColumn = GetCurrentRow()

        Dim itm As ExpressionColumn = CType(_CopiedExpression.Clone, ExpressionColumn)
        If Not currentRow Is Nothing Then
            ' Adding 0.1 places the new row between the current row and the next one. For example,
            ' SortOrder 2 gives 2.1, which sits between 2 and 3 when rows are ordered by
            ' SortOrder. ReAdjustSortOrder then turns the values back into whole numbers.
            itm.SortOrder = currentRow.SortOrder + 0.1
        Else
            itm.SortOrder = itm.SortOrder + 0.1
        End If

        ' Renamed before it is added to the list, so the new row's own name never counts as a
        ' clash.
        itm.Name = GetUniqueColumnName(itm.Name)
        itm.IsDirty = True
        _expressionColumnBindingList.Add(itm)
        GridView1.RefreshData()
        ReAdjustSortOrder()
        Try
            ' Moves focus to the row after the one focused before the paste; a rejected handle is
            ' ignored.
            GridView1.FocusedRowHandle = previousHandle + 1
        Catch ex As Exception

        End Try

        RefreshCommandButtons()
    End Sub

    ''' <summary>
    ''' Always derives at least one new name, even when s is already unique. It keeps deriving names
    ''' until no row in the binding list has the same name, ignoring case. For example, "Col"
    ''' becomes "Col 1", or "Col 2" when "Col 1" is taken.
    ''' </summary>
    Public Function GetUniqueColumnName(ByVal s As String) As String
        Dim found As Boolean = True
        Dim r As String = s
        While found
            r = GetNewName(r)
            found = False
            For Each itm As ColumnBase In _expressionColumnBindingList
                If itm.Name.ToLower = r.ToLower Then
                    found = True
                End If
            Next
        End While
        Return r
    End Function

    ''' <summary>
    ''' A name without trailing digits gets " 1" appended. Otherwise the trailing digits are
    ''' stripped and their value plus one is appended, so "Col9" becomes "Col10" and "Col 09"
    ''' becomes "Col 10". A digit run beyond the Int64 range makes Convert.ToInt64 throw
    ''' OverflowException.
    ''' </summary>
    Public Function GetNewName(ByVal s As String) As String
        Dim lastNumber As String = GetLastNumber(s)
        If String.IsNullOrEmpty(lastNumber) Then
            s &= " 1"
        Else
            s = s.TrimEnd("0123456789".ToCharArray)
            s &= Convert.ToInt64(lastNumber) + 1
        End If
        Return s
    End Function

    ''' <summary>
    ''' Collects the run of digits at the end of s, reading backwards. Returns "" for an empty
    ''' string or one that does not end in a digit; "A12" gives "12".
    ''' </summary>
    Public Function GetLastNumber(ByVal s As String) As String
        Dim r As String = ""
        For i As Integer = s.Length - 1 To 0 Step -1
            Dim c As Char = s(i)
            If Char.IsDigit(c) Then
                r = c & r
            Else
                Exit For
            End If
        Next
        Return r
    End Function


    ''' <summary>
    ''' Adds the row through the grid so its new-row handling runs, then updates the buttons for the
    ''' new focus.
    ''' </summary>
    Public Sub AddNewRow()
        GridView1.AddNewRow()
        RefreshCommandButtons()
    End Sub

    ''' <summary>
    ''' Builds a new font from the family name and the adjusted size, so the style and unit take the
    ''' constructor defaults. A size of zero or less makes the Font constructor throw, and the
    ''' toolbar handlers catch and show that error.
    ''' </summary>
    Public Sub FontPlusMinus(ByVal incr As Double)
        Dim f As Font = GridView1.Appearance.Row.Font
        GridView1.Appearance.Row.Font = New System.Drawing.Font(f.FontFamily.Name, Convert.ToSingle(f.Size + incr))
    End Sub

    ''' <summary>
    ''' Swaps SortOrder with the neighbouring row, then moves focus so it follows the moved row. The
    ''' top row cannot move up and the last data row cannot move down. For example, focused
    ''' SortOrder 4 moving up next to 3 ends with the focused row at 3 and the neighbour at 4.
    ''' </summary>
    Private Sub RowMoveUpOrDown(ByVal upFlag As Boolean)
        Dim gView As GridView = GridView1
        gView.GridControl.Focus()
        Dim idx As Integer = gView.FocusedRowHandle
        If upFlag Then
            If idx <= 0 Then
                Exit Sub
            End If
        Else
            If idx >= (gView.DataRowCount - 1) Then
                Exit Sub
            End If
        End If

        ' Reads the binding list back from the grid's data source, so the swap works on the list
        ' the grid actually displays.
        _expressionColumnBindingList = CType(GridView1.DataSource, BindingList(Of ExpressionColumn))


        Dim irow As ExpressionColumn = GetCurrentRow()
        Dim nRow As ExpressionColumn
        If upFlag Then
            nRow = GetRowData(idx - 1)
        Else
            nRow = GetRowData(idx + 1)
        End If
        ' The values are kept in Object locals before either row is assigned, so neither is
        ' overwritten before it is read.
        Dim isort As Object = irow.SortOrder : Dim nsort As Object = nRow.SortOrder
        irow.SortOrder = Convert.ToDouble(nsort) : nRow.SortOrder = Convert.ToDouble(isort)
        Dim indx As Int32 = 0
        Try
            If upFlag Then
                gView.FocusedRowHandle = idx - 1
            Else
                gView.FocusedRowHandle = idx + 1
            End If
        Catch ex As Exception

        End Try


        ' The focused handle is taken before RefreshData and set again afterwards, so the moved
        ' row stays focused after the reorder.
        indx = gView.FocusedRowHandle
        GridView1.RefreshData()

        GridView1.FocusedRowHandle = indx

        RefreshCommandButtons()

    End Sub

    ''' <summary>
    ''' A negative focused handle means no data row is focused, which disables every row command.
    ''' Paste depends only on whether the clipboard holds a row, and Move Down is also off on the
    ''' last data row. Quick Test additionally needs the row to allow expression testing. The
    ''' description panel shows the focused row's Description, or is cleared and disabled when there
    ''' is none.
    ''' </summary>
    Public Sub RefreshCommandButtons()
        Dim rowNum As Int32 = GridView1.FocusedRowHandle
        Dim row As ExpressionColumn = GetCurrentRow()

        CommonToolbar1.ButtonMoveUp.Enabled = rowNum >= 0
        CommonToolbar1.ButtonCut.Enabled = rowNum >= 0
        CommonToolbar1.ButtonCopy.Enabled = rowNum >= 0
        CommonToolbar1.ButtonPaste.Enabled = Not _CopiedExpression Is Nothing

        CommonToolbar1.ButtonMoveDown.Enabled = (rowNum < GridView1.DataRowCount - 1) And rowNum >= 0
        CommonToolbar1.ButtonDelete.Enabled = rowNum >= 0
        cmdQuickTest.Enabled = rowNum >= 0 _
            AndAlso Not row.DisableExpressionTest
        If Not row Is Nothing Then


            pnlPortDescription.Enabled = True
            txtPortDesc.Text = row.Description
        Else
            txtPortDesc.Text = ""
            pnlPortDescription.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each toolbar handler wraps one command and reports any exception through MessageHandler, so
    ''' a failed command does not escape the event.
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
            DelCurrentRow(False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnFontMinusClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnFontMinusClick
        Try
            ' Each click changes the row font by half a point; FontPlusMinus applies it.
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
            RowMoveUpOrDown(True)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnMoveDownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnMoveDownClick
        Try
            RowMoveUpOrDown(False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnCopyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCopyClick
        Try
            CopyRow()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnCutClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCutClick
        Try
            DelCurrentRow(True)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub CommonToolbar1_OnPasteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnPasteClick
        Try
            PasteRow()
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub
#End Region

#Region "   General Events  "
    ''' <summary>
    ''' Renumbers every data row to its current grid position, from 0 to DataRowCount - 1. This
    ''' turns fractional values left by a paste, such as 2.1, back into consecutive whole numbers.
    ''' </summary>
    Public Sub ReAdjustSortOrder()
        For i As Integer = 0 To GridView1.DataRowCount - 1
            Dim row As ExpressionColumn = GetRowData(i)
            row.SortOrder = i
        Next
    End Sub
#End Region

#Region "   Grid Events "


    ''' <summary>
    ''' Besides storing the data type, DT_STR gets the default code page from SharedMethods and
    ''' DT_DATE gets a scale of 0; other types change only DataType.
    ''' </summary>
    Private Sub OnDataTypeChanged(ByVal row As ExpressionColumn, ByVal item As LookUpEdit)

        row.DataType = CType(item.EditValue, Enums.DataTypeEnum)
        If CInt(item.EditValue) = Enums.DataTypeEnum.DT_STR Then
            ''Lets try to set some good code page here.
            row.CodePage = SharedMethods.GetDefaultCodePage()
        ElseIf CInt(item.EditValue) = Enums.DataTypeEnum.DT_DATE Then
            row.Scale = 0
        End If

    End Sub

    ''' <summary>
    ''' Sets the row's Name to the chosen variable. If the task host has that variable, its managed
    ''' type is mapped to the SSIS buffer type. On a type mismatch, the Expression is seeded from
    ''' the variable's current value and the row adopts the mapped type. Action 4 seeds an empty
    ''' value, and a UInt16 value is seeded as a character. An Expression that was non-empty before
    ''' the change is put back afterwards, so the seed only remains on rows that had no expression.
    ''' </summary>
    Private Sub OnVariableNameChanged(ByVal row As ExpressionColumn, ByVal item As LookUpEdit)
        Dim oldExpresion As String = String.Empty
        If row.Expression.Length > 0 Then
            oldExpresion = row.Expression
        End If
        row.Name = item.EditValue
        If mTaskHost.Variables.Contains(row.Name) Then
            Dim v As Variable = mTaskHost.Variables(row.Name)
            Dim d As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = ZENMEFEN.ExpressionEngine.ParserUtil.ConvertManagedDataTypeToSSISBufferDataType(v.DataType)
            If row.DataType <> d Then
                If row.ColumnAction = 4 Then
                    row.Expression = ""
                ElseIf v.DataType = TypeCode.UInt16 Then
                    row.Expression = Convert.ToChar(v.Value)
                Else
                    row.Expression = (v.Value).ToString
                End If

                row.DataType = d
            End If
            If oldExpresion.Length > 0 Then
                row.Expression = oldExpresion
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pipeline rows need their underlying input column updated when the action changes; exceptions
    ''' from either branch are shown to the user.
    ''' </summary>
    Private Sub RepositoryItemLookUpEditAction_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepositoryItemLookUpEditAction.EditValueChanged
        '' If the action is changed it needs to change the properties of the underlying DTS port.

        Try
            ' In ExpressionTask mode the same column picks a task action; otherwise it picks the target
            ' pipeline column.
            If Me.ExpressionMode = ExpressionMode.ExpressionTask Then
                OnActionChanged_Task(sender)
            Else
                OnActionChanged_Transform(sender)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' After either branch, the row is pushed to its inner object and redrawn. Exceptions here are
    ''' caught and not reported.
    ''' </summary>
    Private Sub RepositoryItemLookUpEditDataTypeOrName_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepositoryItemLookUpEditDataTypeOrNames.EditValueChanged

        Try

            Dim row As ExpressionColumn = GetCurrentRow()
            Dim item As LookUpEdit = CType(sender, LookUpEdit)
            ' This editor is the variable-name picker in ExpressionTask mode and the data-type picker
            ' otherwise.
            If Me.ExpressionMode = ExpressionMode.ExpressionTask Then
                OnVariableNameChanged(row, item)

            Else
                OnDataTypeChanged(row, item)
            End If

            UpdateInnerObject(row)
            RefreshCurrentRow()
        Catch ex As Exception
        End Try


    End Sub
#End Region

#Region "   Properties  "
    Public Property ExpressionMode() As ExpressionMode
        Get
            Return _ExpressionMode
        End Get
        Set(ByVal value As ExpressionMode)
            ' Only a changed value is stored; the setter has no other side effect.
            If _ExpressionMode <> value Then
                _ExpressionMode = value
            End If

        End Set
    End Property

    ''' <summary>
    ''' True shows only Panel2 of the split container, hiding the first panel; False shows both
    ''' panels.
    ''' </summary>
    Public Property EnableSimpleView() As Boolean
        Get
            Return _EnableSimpleView
        End Get
        Set(ByVal value As Boolean)
            _EnableSimpleView = value
            If value = True Then
                SplitContainerControl1.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel2
            Else
                SplitContainerControl1.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Both
            End If
        End Set
    End Property

#End Region


End Class
