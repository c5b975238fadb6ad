' Connects a DevExpress grid of ExpressionColumn rows to cell error display, per-row editor
' choice, cell shading, edit locking and expression testing, with behaviour switched on the
' control's ExpressionMode (ExpressionTask versus the transform modes). CustomDrawCell and
' ShownEditor both ask GetError for a row's message. Drawn cells get an icon through SetError,
' while the open editor gets a column error. GetRowDisplayText decides which of length, precision,
' scale and code page apply to a data type. Display text, shading and edit locking all use it, so
' a blank field is also greyed and locked. ValidateRow marks the control dirty and sends the row
' to validation, and TestExpression runs one row through ExpressionBaseUtil.ValidateExpressions
' and reports the outcome.
Imports DevExpress
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors

Imports ZENMEFEN.TaskFactory.Enums
Imports ZENMEFEN.ExpressionEngine

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Does nothing for an empty message, so the cell keeps its default look. A non-empty message
    ''' turns on the icon and its tooltip text, and setaswarning picks the warning icon over the
    ''' critical one.
    ''' </summary>
    Private Sub SetError(ByVal cellInfo As BaseEditViewInfo, ByVal errorIconText As String, ByVal setaswarning As Boolean)
        If errorIconText <> String.Empty Then
            cellInfo.ErrorIconText = errorIconText
            cellInfo.ShowErrorIcon = True
            cellInfo.FillBackground = True
            If (setaswarning = True) Then
                cellInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(ErrorType.Warning)
            Else
                cellInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(ErrorType.Critical)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Case-sensitive prefix test on the stored error text. Both callers check IsNullOrEmpty first,
    ''' because StartsWith on Nothing throws. A match moves the message from the Expression column
    ''' to the Name column.
    ''' </summary>
    Public Function IsErrorForDuplicateRow(ByVal msg As String) As Boolean
        If msg.StartsWith("Duplicate column name") Then Return True Else Return False
    End Function


    'Cell ToolTip code
    'return "" if there is no error, otherwise a more specific error message
    ''' <summary>
    ''' Given Cell Value (Expression), get error message if any (or warning message)
    ''' </summary>
    ''' <param name="value">Expression String for the row, under ExpressionColumn</param>
    ''' <param name="rowHandle"></param>
    ''' <param name="column"></param>
    ''' <returns></returns>
    ''' <remarks>return "" if there is no error, otherwise a more specific error message</remarks>
    Public Function GetError(ByVal value As Object, ByVal rowHandle As Integer, ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByRef iswarning As Boolean) As String
        ' iswarning is ByRef and set only on some paths. Elsewhere it keeps the caller's value,
        ' and both callers pass a fresh False local.
        Dim cRow As ExpressionColumn

        cRow = DirectCast(GridView1.GetRow(rowHandle), ExpressionColumn)
        ' A handle with no ExpressionColumn returns Nothing. VB compares Nothing equal to
        ' String.Empty, so SetError draws no icon and ShownEditor clears the column error.
        If (cRow Is Nothing) Then Return Nothing

        If column Is NameColumn Then
            ' In ExpressionTask mode only the name matters. Remove rows need none, so they never report a
            ' name error here.
            If ExpressionMode = ExpressionMode.ExpressionTask Then
                ' ExecuteFunction rows skip the name check. Every other action, including none,
                ' needs a non-blank name; for example, Name "  " trims to "" and returns the
                ' message.
                If Not cRow.ColumnAction = enumExpressionTaskAction.ExecuteFunction Then
                    If String.IsNullOrEmpty(cRow.Name) OrElse cRow.Name.Trim = "" Then
                        Return "Select variable to change"
                    End If
                End If
                ' No further name checks run in this mode, so a duplicate-name ErrorText never
                ' shows on the Name column here.
                Return ""
            Else
                ' A whitespace-only name is caught here before the trailing-space test, so "   "
                ' reports empty rather than the trailing-space warning.
                If String.IsNullOrEmpty(cRow.Name) OrElse cRow.Name.Trim = "" Then
                    Return "Column name cannot be empty"
                End If

                ' For example, "Total " is reported as a warning with the warning icon. The stored
                ' name is not changed.
                If cRow.Name.EndsWith(" ") Then
                    iswarning = True
                    Return "Column name ends with space. Please remove trailing space(s)."
                End If


                ' Only the duplicate-name error is shown on the Name column. Any other ErrorText
                ' is left for the Expression column.
                If Not String.IsNullOrEmpty(cRow.ErrorText) AndAlso IsErrorForDuplicateRow(cRow.ErrorText) Then
                    Return cRow.ErrorText

                End If
            End If

        ElseIf (column Is Me.ExpressionColumn) Then
            ' An error outranks a warning. A duplicate-name error returns "" here so it appears
            ' only once, on the Name column, and a warning on that same row is then not shown
            ' either.
            If Not String.IsNullOrEmpty(cRow.ErrorText) Then
                If IsErrorForDuplicateRow(cRow.ErrorText) = True Then
                    Return ""
                Else
                    iswarning = False
                    Return cRow.ErrorText
                End If
            ElseIf Not String.IsNullOrEmpty(cRow.WarningText) Then
                iswarning = True
                If (column Is Me.ExpressionColumn) Then Return cRow.WarningText
            End If
        End If

        ' Columns other than Name and Expression, and rows with nothing to report, end here with
        ' "".
        Return ""
    End Function

    ''' <summary>
    ''' Only the displayed text changes; the stored value stays. For example, a DT_WSTR row with
    ''' CodePage 1252 shows a blank code-page cell. Exceptions are swallowed so a bad row cannot
    ''' stop the grid from drawing.
    ''' </summary>
    Private Sub GridView1_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        Try
            ' ExpressionTask mode shows raw values. Other modes blank the size fields the row's data type
            ' does not use.
            If (ExpressionMode <> ExpressionMode.ExpressionTask) Then
                Dim lengthstr As String = ""
                Dim precisionstr As String = ""
                Dim scalestr As String = ""
                Dim codepagestr As String = ""

                ' When the handle has no row, the grid keeps its default text.
                If (GetRowDisplayText(e.RowHandle, lengthstr, precisionstr, scalestr, codepagestr) = False) Then Return

                If (e.Column Is Me.LengthColumn) Then
                    e.DisplayText = lengthstr
                ElseIf (e.Column Is Me.PrecisionColumn) Then
                    e.DisplayText = precisionstr
                ElseIf (e.Column Is Me.ScaleColumn) Then
                    e.DisplayText = scalestr
                ElseIf (e.Column Is Me.CodePageColumn) Then
                    e.DisplayText = codepagestr
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Handles only the Name and Expression columns. The cell is cast to GridCellInfo to reach the
    ''' editor view info, and CalcViewInfo runs after SetError so this paint uses the new icon
    ''' settings.
    ''' </summary>
    Private Sub gridView1_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        Dim cellInfo As BaseEditViewInfo
        ' Starts False on every call, so a row with no warning path is drawn as critical.
        Dim drawAsWarning As Boolean

        Try
            If (e.Column Is Me.ExpressionColumn OrElse e.Column Is Me.NameColumn) Then
                cellInfo = DirectCast(e.Cell, DevExpress.XtraGrid.Views.Grid.ViewInfo.GridCellInfo).ViewInfo
                Dim errStr As String = GetError(e.CellValue, e.RowHandle, e.Column, drawAsWarning)
                SetError(cellInfo, errStr, drawAsWarning)
                cellInfo.CalcViewInfo(e.Graphics)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub LogDebug(s As String)
    End Sub

    ''' <summary>
    ''' The unbound value is ListSourceRowIndex, the row's position in the bound list, not the
    ''' visual handle. It therefore does not change when the grid is sorted or filtered. Set
    ''' requests are ignored.
    ''' </summary>
    Private Sub gridView1_CustomUnboundColumnData(ByVal sender As Object, ByVal e As XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        Try
            'need to return $row no
            If (e.IsGetData) Then
                e.Value = e.ListSourceRowIndex
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the same GetError as drawing, but marks the focused column of the open editor. An empty
    ''' result clears an earlier mark, and the two-argument SetColumnError is used for errors that
    ''' are not warnings.
    ''' </summary>
    Private Sub gridView1_ShownEditor(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.ShownEditor
        Dim errStr As String
        Dim drawAsWarning As Boolean

        Try
            errStr = GetError(GridView1.GetFocusedValue(), GridView1.FocusedRowHandle, GridView1.FocusedColumn, drawAsWarning)
            If (errStr = String.Empty) Then
                GridView1.SetColumnError(GridView1.FocusedColumn, "")
            ElseIf drawAsWarning = True Then
                GridView1.SetColumnError(GridView1.FocusedColumn, errStr, ErrorType.Warning)
            Else
                GridView1.SetColumnError(GridView1.FocusedColumn, errStr)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' In ExpressionTask mode, the Name cell gets the lookup editor only for the four
    ''' variable-setting actions. Any other action gets no per-row editor.
    ''' </summary>
    Private Sub GridView1_CustomRowCellEdit(ByVal sender As System.Object, ByVal e As XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles GridView1.CustomRowCellEdit
        Try
            ' Only ExpressionTask mode picks editors per row. Other modes keep the editors defined on the
            ' columns.
            If ExpressionMode = ExpressionMode.ExpressionTask Then
                Dim cExpressionRow As ExpressionColumn = GetRowData(e.RowHandle)
                If cExpressionRow Is Nothing Then Exit Sub
                If e.Column Is NameColumn Then
                    Select Case cExpressionRow.ColumnAction
                        Case enumExpressionTaskAction.SetVarFromDirectValue, enumExpressionTaskAction.SetVarFromExpression, _
                            enumExpressionTaskAction.ReplacePlaceholder, enumExpressionTaskAction.SetVarFromValueAndPlaceholder
                            e.RepositoryItem = Me.RepositoryItemLookUpEditDataTypeOrNames
                        Case Else
                            e.RepositoryItem = Nothing
                    End Select
                ElseIf e.Column Is ExpressionColumn Then
                    ' Expression rows always get the expression button editor. Direct-value rows
                    ' get an editor matched to DataType: for example, DT_BOOL gets a check box,
                    ' DT_I4 and DT_R8 get the calculator, and an unlisted type such as DT_WSTR
                    ' falls back to the button editor.
                    If ExpressionBaseUtil.IsRowExpression(ExpressionMode, cExpressionRow) Then
                        e.RepositoryItem = RepositoryItemButtonEditExpresion
                    Else
                        Select Case cExpressionRow.DataType
                            Case DataTypeEnum.DT_BOOL
                                e.RepositoryItem = RepositoryItemCheckEdit1
                            Case DataTypeEnum.DT_DBTIMESTAMP
                                ' Sets the flag on the shared repository item, so it applies to
                                ' every cell that uses that item, not just this row.
                                RepositoryItemDateEdit1.VistaEditTime = DevExpress.Utils.DefaultBoolean.True
                                e.RepositoryItem = RepositoryItemDateEdit1
                            Case DataTypeEnum.DT_I2, DataTypeEnum.DT_I4, _
                                DataTypeEnum.DT_I1, DataTypeEnum.DT_UI1, _
                                DataTypeEnum.DT_UI4, DataTypeEnum.DT_I8, _
                                DataTypeEnum.DT_UI8
                                e.RepositoryItem = RepositoryItemCalcEdit1
                            Case DataTypeEnum.DT_R4, DataTypeEnum.DT_R8, _
                                DataTypeEnum.DT_DECIMAL, DataTypeEnum.DT_NUMERIC
                                e.RepositoryItem = RepositoryItemCalcEdit1
                            Case Else
                                e.RepositoryItem = RepositoryItemButtonEditExpresion
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            ' Unlike the other grid handlers, failures here are shown to the user instead of being
            ' swallowed.
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub GridView1_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        Try
            ' Command button states follow whichever row has focus.
            RefreshCommandButtons()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GridView1_InitNewRow(ByVal sender As Object, ByVal e As XtraGrid.Views.Grid.InitNewRowEventArgs) Handles GridView1.InitNewRow
        Try
            ' ReAdjustSortOrder runs before the new row takes SortOrder equal to the grid's
            ' current DataRowCount. Any failure, such as no row object behind the handle, is
            ' swallowed.
            Dim cRow As ExpressionColumn = GetRowData(e.RowHandle)

            ReAdjustSortOrder()
            cRow.SortOrder = GridView1.DataRowCount
            ' In output modes every new row is flagged as output. ExpressionTask mode instead stamps the
            ' row's own ExpressionMode.
            If (ExpressionMode = ExpressionMode.ConditionalSplit OrElse ExpressionMode = ExpressionMode.FilterRows) Then
                cRow.IsOutput = True
            ElseIf (ExpressionMode = ExpressionMode.ExpressionTask) Then
                cRow.ExpressionMode = ExpressionMode.ExpressionTask
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub GridView1_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        Try
            If ExpressionMode = ExpressionMode.ExpressionTask Then
                ' Shading and ShowingEditor follow the same rules per mode, so greyed cells are
                ' the ones that refuse to open an editor.
                FormatRowCell_Task(e)
            Else
                FormatRowCell_Transform(e)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub GridView1_ShowingEditor(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GridView1.ShowingEditor
        Try

            If ExpressionMode = ExpressionMode.ExpressionTask Then
                ' Setting e.Cancel in either helper stops the editor from opening.
                GridCell_EnableOrDisableEditing_Task(e)
            Else
                GridCell_EnableOrDisableEditing_Transform(e)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub GridView1_ValidateRow(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles GridView1.ValidateRow
        Dim cRow As ExpressionColumn
        Dim isExpression As Boolean

        Try
            ' mDirtyFlag is set and the description from txtPortDesc is copied into every row that
            ' passes through validation. e.Valid is never changed, so the grid always accepts the
            ' row.
            cRow = CType(e.Row, ExpressionColumn)
            isExpression = ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, cRow)
            mDirtyFlag = True
            cRow.Description = txtPortDesc.Text

            If (isExpression = True) Then
                ' Expression rows with a variable action trigger ValidateAndCompileAll over all
                ' rows instead of validating only this row. Its ByRef outputs are put into tmp and
                ' tmp2 and discarded.
                If (cRow.IsVarColumnAction()) Then
                    Dim tmp As String = ""
                    Dim tmp2 As String = ""
                    ValidateAndCompileAll(tmp, False, "", tmp2)
                Else
                    ValidateExpressionRow(cRow)
                End If
            Else
                ValidateDirectValueRow(cRow)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Without a row object, only the Action column can be edited. A row whose ColumnAction is not
    ''' above none also locks every column but Action. Otherwise ExecuteFunction locks Name and
    ''' SetVarFromDirectValue locks Expression; for example, a SetVarFromExpression row leaves both
    ''' open.
    ''' </summary>
    Private Sub GridCell_EnableOrDisableEditing_Task(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim currentRow As ExpressionColumn
        Dim eResult As Boolean

        currentRow = GetCurrentRow()

        If (currentRow Is Nothing) Then
            If (GridView1.FocusedColumn IsNot Me.ActionColumn) Then e.Cancel = True
            Exit Sub
        ElseIf GridView1.FocusedColumn IsNot Me.ActionColumn Then
            If currentRow.ColumnAction > enumExpressionTaskAction.none Then
                eResult = True
            End If

            If (Not eResult OrElse (GridView1.FocusedColumn Is NameColumn AndAlso currentRow.ColumnAction = enumExpressionTaskAction.ExecuteFunction)) Then
                e.Cancel = True
                Exit Sub
            End If
            If (Not eResult OrElse (GridView1.FocusedColumn Is Me.ExpressionColumn AndAlso currentRow.ColumnAction = enumExpressionTaskAction.SetVarFromDirectValue)) Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables Quick Test only when the focused handle has a row. When DisableAddNew is set, any
    ''' negative handle is blocked, and columns are matched by FieldName rather than by reference.
    ''' </summary>
    Private Sub GridCell_EnableOrDisableEditing_Transform(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim currentRow As ExpressionColumn

        currentRow = GetCurrentRow()

        cmdQuickTest.Enabled = Not (currentRow Is Nothing)

        If (Me.DisableAddNew = True AndAlso GridView1.FocusedRowHandle < 0) Then e.Cancel = True : Return
        Dim lengthstr As String = ""
        Dim precisionstr As String = ""
        Dim scalestr As String = ""
        Dim codepagestr As String = ""

        ' With no row behind the focused handle, this returns without cancelling, so the checks
        ' below never see a Nothing row.
        If (GetCurrentRowDisplayText(lengthstr, precisionstr, scalestr, codepagestr) = False) Then Return


        ' A size field that does not apply to the data type is set to 0 in the row and locked. For
        ' example, on a DT_DECIMAL row, clicking Length stores Length = 0 and cancels the edit,
        ' while Scale stays editable.
        If (GridView1.FocusedColumn.FieldName = Me.LengthColumn.FieldName AndAlso lengthstr = "") Then
            currentRow.Length = 0
            e.Cancel = True
        ElseIf (GridView1.FocusedColumn.FieldName = Me.PrecisionColumn.FieldName AndAlso precisionstr = "") Then
            currentRow.Precision = 0
            e.Cancel = True
        ElseIf (GridView1.FocusedColumn.FieldName = Me.ScaleColumn.FieldName AndAlso scalestr = "") Then
            currentRow.Scale = 0
            e.Cancel = True
        ElseIf (GridView1.FocusedColumn.FieldName = Me.CodePageColumn.FieldName AndAlso codepagestr = "") Then
            currentRow.CodePage = 0
            e.Cancel = True
        End If

        ' Rows with any action keep only Name, Action, Expression and the delete button editable,
        ' and the data type and size fields are locked.
        If currentRow.ColumnAction > enumExpressionTaskAction.none Then
            If GridView1.FocusedColumn.FieldName <> NameColumn.FieldName AndAlso _
                GridView1.FocusedColumn.FieldName <> ActionColumn.FieldName AndAlso _
                GridView1.FocusedColumn.FieldName <> ExpressionColumn.FieldName AndAlso _
                GridView1.FocusedColumn.FieldName <> DeleteButton.FieldName Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Both gradient colours are set, so the cell shows one flat disabled colour.
    ''' </summary>
    Private Sub SetDisableColor(ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        e.Appearance.BackColor = DISABLE_CELL_COLOR
        e.Appearance.BackColor2 = DISABLE_CELL_COLOR
    End Sub
    ''' <summary>
    ''' Greys the same cells that GridCell_EnableOrDisableEditing_Task locks. The Action column is
    ''' never greyed, and cells of a row with no row object are greyed except Action.
    ''' </summary>
    Private Sub FormatRowCell_Task(ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        Dim currentRow As ExpressionColumn = GetRowData(e.RowHandle)
        Dim eResult As Boolean

        If (currentRow Is Nothing) Then
            If (e.Column IsNot Me.ActionColumn) Then SetDisableColor(e)
            Exit Sub
        ElseIf e.Column IsNot Me.ActionColumn Then
            If currentRow.ColumnAction > enumExpressionTaskAction.none Then
                eResult = True
            End If

            If (Not eResult OrElse (e.Column Is Me.ExpressionColumn AndAlso currentRow.ColumnAction = enumExpressionTaskAction.SetVarFromDirectValue)) Then
                SetDisableColor(e)
                Return
            ElseIf (Not eResult OrElse (e.Column Is NameColumn AndAlso currentRow.ColumnAction = enumExpressionTaskAction.ExecuteFunction)) Then
                SetDisableColor(e)
                Return
            End If
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Only the data type and size columns can be greyed. They are greyed when the row has an
    ''' action or when GetRowDisplayText blanked that field; for example, a DT_STR row greys
    ''' Precision and Scale but not Length or Code Page.
    ''' </summary>
    Private Sub FormatRowCell_Transform(ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        Dim currentRow As ExpressionColumn = GetRowData(e.RowHandle)

        If (currentRow Is Nothing) Then Return

        Dim lengthstr As String = ""
        Dim precisionstr As String = ""
        Dim scalestr As String = ""
        Dim codepagestr As String = ""
        If (GetRowDisplayText(e.RowHandle, lengthstr, precisionstr, scalestr, codepagestr) = False) Then Return
        If (e.Column.FieldName = Me.DataTypeColumn.FieldName OrElse e.Column.FieldName = Me.LengthColumn.FieldName OrElse _
            e.Column.FieldName = Me.CodePageColumn.FieldName OrElse e.Column.FieldName = Me.ScaleColumn.FieldName OrElse _
            e.Column.FieldName = Me.PrecisionColumn.FieldName) Then

            If currentRow.ColumnAction > enumExpressionTaskAction.none OrElse _
            (e.Column.FieldName = Me.LengthColumn.FieldName AndAlso lengthstr = "") OrElse _
            (e.Column.FieldName = Me.CodePageColumn.FieldName AndAlso codepagestr = "") OrElse _
                    (e.Column.FieldName = Me.ScaleColumn.FieldName AndAlso scalestr = "") OrElse _
            (e.Column.FieldName = Me.PrecisionColumn.FieldName AndAlso precisionstr = "") Then
                SetDisableColor(e)
            End If
        End If
    End Sub

    Public Sub RefreshRow(ByVal rowhandle As Integer)
        ' Asks the grid to redraw one row, which runs the display, style and draw handlers again
        ' for that row.
        GridView1.RefreshRow(rowhandle)
    End Sub
    Public Sub RefreshCurrentRow()
        GridView1.RefreshRow(GridView1.FocusedRowHandle)
    End Sub

    ''' <summary>
    ''' Gives Nothing for a handle with no row object. DirectCast throws if the row holds any type
    ''' other than ExpressionColumn.
    ''' </summary>
    Public Function GetRowData(ByVal rowHandle As Integer) As ExpressionColumn
        Return DirectCast(GridView1.GetRow(rowHandle), ExpressionColumn)
    End Function

    ''' <summary>
    ''' All four outputs start as the text of the stored numbers, and then the fields that do not
    ''' apply to the type are blanked. For example, DT_NUMERIC with Precision 18 and Scale 2 gives
    ''' "", "18", "2", "". DT_DECIMAL and the three time types keep only scale, DT_TEXT keeps only
    ''' code page, and any unlisted type such as DT_I4 blanks all four.
    ''' </summary>
    Public Function GetRowDisplayText(ByVal rowHandle As Integer, ByRef retLengthStr As String, ByRef retPrecisionStr As String, _
                                   ByRef retScaleStr As String, ByRef retCodePageStr As String) As Boolean

        Dim currentRow As ExpressionColumn
        currentRow = DirectCast(GridView1.GetRow(rowHandle), ExpressionColumn)

        ' False tells callers there is no row, and they leave the cell unchanged.
        If (currentRow Is Nothing) Then Return False

        retLengthStr = CStr(currentRow.Length)
        retPrecisionStr = CStr(currentRow.Precision)
        retScaleStr = CStr(currentRow.Scale)
        retCodePageStr = CStr(currentRow.CodePage)

        Select Case currentRow.DataType
            Case DataTypeEnum.DT_STR
                retPrecisionStr = ""
                retScaleStr = ""

            Case DataTypeEnum.DT_BYTES, DataTypeEnum.DT_WSTR
                retPrecisionStr = ""
                retScaleStr = ""
                retCodePageStr = ""

            Case DataTypeEnum.DT_NUMERIC
                retLengthStr = ""
                retCodePageStr = ""

            Case DataTypeEnum.DT_DECIMAL
                retLengthStr = ""
                retPrecisionStr = ""
                retCodePageStr = ""

            Case DataTypeEnum.DT_DBTIME2, DataTypeEnum.DT_DBTIMESTAMPOFFSET, DataTypeEnum.DT_DBTIMESTAMP2
                retLengthStr = ""
                retPrecisionStr = ""
                retCodePageStr = ""

            Case DataTypeEnum.DT_TEXT
                retLengthStr = ""
                retPrecisionStr = ""
                retScaleStr = ""

            Case Else
                retLengthStr = ""
                retPrecisionStr = ""
                retScaleStr = ""
                retCodePageStr = ""
        End Select

        ' Every data type reaches this point, so True means only that a row exists.
        Return True

    End Function

    Public Function GetCurrentRowDisplayText(ByRef retLengthStr As String, ByRef retPrecisionStr As String, _
                               ByRef retScaleStr As String, ByRef retCodePageStr As String) As Boolean
        ' Same as GetRowDisplayText, but for the focused row handle.
        Return GetRowDisplayText(GridView1.FocusedRowHandle, retLengthStr, retPrecisionStr, retScaleStr, retCodePageStr)
    End Function

    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdQuickTest.Click
        Dim currentRow As ExpressionColumn
        Dim eresult As Boolean
        Try

            ' Input column, variable and connection lists are refreshed first so the test sees
            ' current inputs. The whole grid list is passed so the row is checked against the
            ' other outputs, and the returned flag is ignored.
            PopulatesInputInfo()

            currentRow = GetCurrentRow()

            TestExpression(True, currentRow, GetDataSourceAsList(), Me._inColList, Me._inVarList, Me._inConnList, eresult, Nothing)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub


    ''' <summary>
    ''' Test Expression using values set in inputs
    ''' </summary>
    ''' <param name="showResult">Presents a dialog with expression result if success</param>
    ''' <param name="expColToTest">Set to validate a particular expression, also validating it against allGridColumns</param>
    ''' <param name="allGridColumns">Pass in the list of output collection on which expColToTest will validate against.</param>
    ''' <returns>Returns the expression result, Nothing if expression compile/execute w/ error</returns>
    ''' <remarks></remarks>
    Public Function TestExpression(ByVal showResult As Boolean, ByVal expColToTest As ExpressionColumn, ByVal allGridColumns As List(Of ExpressionColumn), _
                                   ByVal inCols As List(Of ExpressionFieldInfo), ByVal inVars As List(Of ExpressionFieldInfo), _
                                   ByVal inConns As List(Of ExpressionFieldInfo), ByRef successflag As Boolean, Optional testArg As TestingArg = Nothing) As Object
        Dim exprList As List(Of ExpressionColumn)

        ' The row under test is the only member of the list being validated; allGridColumns is the
        ' context it is checked against.
        exprList = New List(Of ExpressionColumn)
        exprList.Add(expColToTest)

        Dim errMsg As String = String.Empty
        Dim execResult As Object = Nothing
        Dim testing As Boolean = True

        ' DisableExpressionTest turns off the testing flag passed to ValidateExpressions for this
        ' row only.
        If (expColToTest.DisableExpressionTest = True) Then testing = False
        If (ExpressionBaseUtil.ValidateExpressions(ExpressionMode, allGridColumns, exprList, True, True, testing, True, execResult, "", errMsg, inCols, inVars, inConns, True, "", testArg, mConnections, True, False, False) = False) Then
            ' When the row itself was marked invalid, its own ErrorText is shown; otherwise errMsg
            ' from the call is shown.
            If expColToTest.IsValid = False Then
                MessageHandler.ShowErrorMessageSimple("Expression test failed with the following error." + ControlChars.CrLf + ControlChars.CrLf + expColToTest.ErrorText, False, "Error", Nothing)
            Else
                MessageHandler.ShowErrorMessageSimple("Expression test failed with the error." + ControlChars.CrLf + ControlChars.CrLf + errMsg, False, "Error", Nothing)
            End If

            successflag = False
            Return Nothing
        Else
            If (showResult = True) Then MessageHandler.ShowMessage((Convert.ToString(execResult)), "Test Result (Using Placeholder Values)", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, Nothing)
            ' successflag separates a passing test whose result is Nothing from a failed test,
            ' since both return Nothing.
            successflag = True
            Return execResult
        End If
    End Function


    ''' <summary>
    ''' Stamps the control's ExpressionMode on the row and turns a Nothing expression into "" before
    ''' building the field info from it.
    ''' </summary>
    Private Function UpdateInnerObject(ByVal userInput As ExpressionColumn) As ExpressionFieldInfo
        If userInput IsNot Nothing Then
            userInput.ExpressionMode = ExpressionMode
        End If

        If userInput.Expression Is Nothing Then userInput.Expression = String.Empty
        Return ExpressionBaseUtil.GetExpInfoFromOutputCol(userInput)
    End Function

    ''' <summary>
    ''' Clears IsUsed on input columns and variables only; connection entries are not touched.
    ''' </summary>
    Public Sub ResetColVarUsedStatus()
        For Each i As ExpressionFieldInfo In Me._inColList
            i.IsUsed = False
        Next

        For Each i As ExpressionFieldInfo In Me._inVarList
            i.IsUsed = False
        Next
    End Sub

    ''' <summary>
    ''' Match is case-insensitive because both QualifiedNames are lowercased. With duplicates the
    ''' first entry in list order wins, and Nothing is returned when there is no match.
    ''' </summary>
    Private Function FindFieldInfo(ByVal fldToFind As ExpressionFieldInfo, ByVal listToScan As List(Of ExpressionFieldInfo)) As ExpressionFieldInfo
        For Each k As ExpressionFieldInfo In listToScan
            If (k.QualifiedName.ToLower = fldToFind.QualifiedName.ToLower) Then Return k
        Next

        Return Nothing
    End Function

End Class
