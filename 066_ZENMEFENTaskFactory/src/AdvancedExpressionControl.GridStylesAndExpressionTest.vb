' Styles and locks the cells of the expression grid and runs expression checks for its rows. Grid
' events are routed by expression mode. Project-parameter rows are grayed and locked by their
' ColumnAction code. Other rows are grayed and locked by which of length, precision, scale and
' code page apply to their data type, as worked out by GetRowDisplayText. Row validation marks the
' editor dirty and sends each row to full compilation, single-row validation or a direct-value
' check, and the quick-test button hands the focused row to TestExpression. RefreshUsedColumns
' rebuilds the IsUsed flags on the shared source-column, variable and connection lists from every
' grid row, then can redraw the column browser tree.
Imports ZENMEFEN.TaskFactory.GUI.Utils
Imports ZENMEFEN.ExpressionEngine
Imports Utils
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.DataTypeUtil
Imports System.ComponentModel

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Set to True whenever a row passes through ValidateRow, so it records that rows were edited
    ''' in the grid.
    ''' </summary>
    Private m_editorDirty As Boolean

    Private m_ConnectionManagers As Connections
    ''' <summary>
    ''' Rows bound to the grid; RefreshUsedColumns walks every one of them to rebuild the usage
    ''' flags.
    ''' </summary>
    Private m_gridColumns As BindingList(Of ExpressionColumn)
    ''' <summary>
    ''' Source columns, variables and connections available to expressions; their IsUsed flags are
    ''' rebuilt by RefreshUsedColumns and the lists are passed to TestExpression.
    ''' </summary>
    Private m_sourceCols As List(Of ExpressionFieldInfo)
    Private m_inVars As List(Of ExpressionFieldInfo)
    Private m_inConns As List(Of ExpressionFieldInfo)
    ''' <summary>
    ''' Written into both gradient colours of a cell by ConvertDisabledCellStyle to show it as
    ''' read-only.
    ''' </summary>
    Private m_disabledrowColor As Color

#Region "DX GridView Events"

    Private Sub GridView1_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' Any exception while styling is swallowed, so the cell keeps its default appearance
        ' instead of breaking grid painting.
        Try
            If expressionMode = ExpressionMode.ProjectParameter Then
                RowCellStyleForParams(e)
            Else
                RowCellStyleColumns(e)
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cancels editing of cells that are disabled for the current row
    ''' </summary>
    Private Sub GridView1_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles GridView1.ShowingEditor

        ' Routes by mode in the same way as RowCellStyle, so the cells painted gray are the ones
        ' whose editors are cancelled; an exception is swallowed and the editor then opens
        ' normally.
        Try
            If expressionMode = ExpressionMode.ProjectParameter Then
                ShowingEditorForParams(e)
            Else
                ShowingEditorForColumns(e)
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Private Sub GridView1_ValidateRow(sender As Object, e As DevExpress.XtraGrid.Views.Base.ValidateRowEventArgs) Handles GridView1.ValidateRow
        Try
            Dim currentRow As ExpressionColumn = CType(CType(e, DevExpress.XtraGrid.Views.Base.RowObjectEventArgs).Row, ExpressionColumn)
            Dim isExpression As Boolean = ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, currentRow)
            Me.m_editorDirty = True
            ' The description text box is copied into the row being validated, so its text is
            ' stored on whichever row is leaving edit.
            currentRow.Description = txtPortDesc.Text
            If isExpression Then
                ' Rows flagged as variable-column actions can affect other expressions, so the
                ' whole set is compiled again rather than only this row; the outcome is kept on
                ' the rows and is not used here.
                If currentRow.IsVarColumnAction Then
                    Dim errMsg As String = ""
                    Dim vStr As String = ""
                    Dim infStr As String = ""
                    Dim valid As Boolean = Me.ValidateAndCompileAll(errMsg, False, vStr, infStr)
                Else
                    ValidateExpressionRow(currentRow)
                End If
            Else

                ' Rows that are not expressions hold direct values and get only the direct-value
                ' check.
                Dim valid As Boolean = ValidateDirectValueRow(currentRow)
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub

#End Region


#Region "Public Interface Methods"

    ''' <summary>
    ''' Refreshes the row that is identified by the rowHandle.
    ''' </summary>
    ''' <param name="rowhandle">The row to refresh.</param>
    Public Sub RefreshRow(rowHandle As Integer)
        GridView1.RefreshRow(rowHandle)
    End Sub

    ''' <summary>
    ''' Refreshes the current row of the grid.
    ''' </summary>
    Public Sub RefreshCurrentRow()
        GridView1.RefreshRow(GridView1.FocusedRowHandle)
    End Sub

    ''' <summary>
    ''' Returns the ExpressionColumn bound to the row that is identified by the rowHandle.
    ''' </summary>
    Function GetRowData(rowHandle As Integer) As ExpressionColumn
        ' Casts the bound row object; a handle with no bound object gives Nothing.
        Return CType(GridView1.GetRow(rowHandle), ExpressionColumn)
    End Function

    ''' <summary>
    ''' Returns the display text of the length, precision, scale and code page of a row,
    ''' blanking the values that don't apply to the row's data type.
    ''' </summary>
    Public Function GetRowDisplayText(rowHandle As Integer, ByRef retLengthStr As String, ByRef retPrecisionStr As String, _
                                  ByRef retScaleStr As String, ByRef retCodePageStr As String) As Boolean

        ' When the handle has no row object the function returns False and leaves the ByRef
        ' strings as the caller passed them.
        Dim row As ExpressionColumn = CType(GridView1.GetRow(rowHandle), ExpressionColumn)
        If row Is Nothing Then
            Return False
        End If
        retLengthStr = row.Length.ToString
        retPrecisionStr = row.Precision.ToString
        retScaleStr = row.Scale.ToString
        retCodePageStr = row.CodePage.ToString
        ' A blank string marks a value that doesn't apply: DT_STR keeps length and code page,
        ' DT_BYTES and DT_WSTR keep only length, DT_TEXT keeps only code page, DT_NUMERIC keeps
        ' precision and scale, DT_DECIMAL and the three date-time types keep only scale, and any
        ' other type blanks all four. Callers gray the cell and refuse its editor when its string
        ' is blank.
        Select Case row.DataType
            Case Enums.DataTypeEnum.DT_STR
                retPrecisionStr = ""
                retScaleStr = ""
            Case Enums.DataTypeEnum.DT_BYTES, _
                    Enums.DataTypeEnum.DT_WSTR
                retPrecisionStr = ""
                retScaleStr = ""
                retCodePageStr = ""
            Case Enums.DataTypeEnum.DT_TEXT
                retLengthStr = ""
                retPrecisionStr = ""
                retScaleStr = ""
            Case Enums.DataTypeEnum.DT_NUMERIC
                retLengthStr = ""
                retCodePageStr = ""
            Case Enums.DataTypeEnum.DT_DECIMAL
                retLengthStr = ""
                retPrecisionStr = ""
                retCodePageStr = ""
            Case Enums.DataTypeEnum.DT_DBTIME2, _
                    Enums.DataTypeEnum.DT_DBTIMESTAMP2, _
                    Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
                retLengthStr = ""
                retPrecisionStr = ""
                retCodePageStr = ""
            Case Else
                retLengthStr = ""
                retPrecisionStr = ""
                retScaleStr = ""
                retCodePageStr = ""
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Same as GetRowDisplayText for the focused row; returns False when the focused handle has no
    ''' row object.
    ''' </summary>
    Public Function GetCurrentRowDisplayText(ByRef retLengthStr As String, ByRef retPrecisionStr As String, _
                                    ByRef retScaleStr As String, ByRef retCodePageStr As String) As Boolean
        Return GetRowDisplayText(GridView1.FocusedRowHandle, retLengthStr, retPrecisionStr, retScaleStr, retCodePageStr)
    End Function

#End Region

#Region "Private Methods"
    Private Sub ConvertDisabledCellStyle(e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        e.Appearance.BackColor = Me.m_disabledrowColor
        e.Appearance.BackColor2 = Me.m_disabledrowColor
    End Sub

    ''' <summary>
    ''' Project-parameter styling: ActionColumn is never grayed; with no row object, or with
    ''' ColumnAction at 0 or below, every other cell is grayed.
    ''' </summary>
    Private Sub RowCellStyleForParams(e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        Dim currentRow As ExpressionColumn = GetRowData(e.RowHandle)
        Dim IsOutputRow As Boolean
        If currentRow Is Nothing Then
            If e.Column IsNot ActionColumn Then
                ConvertDisabledCellStyle(e)
            End If
        ElseIf e.Column IsNot ActionColumn Then
            If currentRow.ColumnAction > 0 Then
                IsOutputRow = True
            End If
            ' AndAlso binds tighter than OrElse, so this reads Not IsOutputRow OrElse (expression
            ' cell AndAlso action 4): an output row with action 4 has its expression cell grayed,
            ' and one with action 5 its name cell.
            If Not IsOutputRow OrElse e.Column Is ExpressionColumn AndAlso currentRow.ColumnAction = 4 Then
                'turn expression cell to gray
                ConvertDisabledCellStyle(e)
            ElseIf Not IsOutputRow OrElse e.Column Is NameColumn AndAlso currentRow.ColumnAction = 5 Then
                'turn name cell to gray
                ConvertDisabledCellStyle(e)
            End If
        End If
    End Sub
    Private Sub RowCellStyleColumns(e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs)
        Dim currentRow As ExpressionColumn = GetRowData(e.RowHandle)
        If currentRow IsNot Nothing Then
            Dim lengthStr As String = ""
            Dim precisionStr As String = ""
            Dim scaleStr As String = ""
            Dim codePageStr As String = ""
            If GetRowDisplayText(e.RowHandle, lengthStr, precisionStr, scaleStr, codePageStr) Then
                ' Only the data type, length, code page, scale and precision cells are ever grayed
                ' in this mode.
                If e.Column.FieldName = DataTypeColumn.FieldName OrElse e.Column.FieldName = LengthColumn.FieldName OrElse _
                    e.Column.FieldName = CodePageColumn.FieldName OrElse e.Column.FieldName = ScaleColumn.FieldName OrElse _
                    e.Column.FieldName = PrecisionColumn.FieldName Then
                    ' A row with ColumnAction above 0 has all five grayed; otherwise a cell is
                    ' grayed only when GetRowDisplayText blanked its value, e.g. a DT_DECIMAL row
                    ' has length, precision and code page grayed while scale stays
                    ' editable-looking.
                    If currentRow.ColumnAction > 0 OrElse _
                        (e.Column.FieldName = LengthColumn.FieldName AndAlso lengthStr = "") OrElse _
                        (e.Column.FieldName = CodePageColumn.FieldName AndAlso codePageStr = "") OrElse _
                        (e.Column.FieldName = ScaleColumn.FieldName AndAlso scaleStr = "") OrElse _
                        (e.Column.FieldName = PrecisionColumn.FieldName AndAlso precisionStr = "") Then
                        ConvertDisabledCellStyle(e)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors RowCellStyleForParams so the cells painted gray are the ones that refuse editing;
    ''' the name and expression tests are in the other order, but both rest on the same ActionColumn
    ''' and ColumnAction conditions.
    ''' </summary>
    Private Sub ShowingEditorForParams(e As System.ComponentModel.CancelEventArgs)
        Dim row As ExpressionColumn = GetCurrentRow()
        Dim IsOutputRow As Boolean
        If row Is Nothing Then
            If GridView1.FocusedColumn IsNot ActionColumn Then
                e.Cancel = True
            End If
        ElseIf GridView1.FocusedColumn IsNot ActionColumn Then
            If row.ColumnAction > 0 Then
                IsOutputRow = True
            End If
            If Not IsOutputRow OrElse GridView1.FocusedColumn Is NameColumn AndAlso row.ColumnAction = 5 Then
                e.Cancel = True
            ElseIf Not IsOutputRow OrElse GridView1.FocusedColumn Is ExpressionColumn AndAlso row.ColumnAction = 4 Then
                e.Cancel = True
            End If
        End If
    End Sub
    Private Sub ShowingEditorForColumns(e As System.ComponentModel.CancelEventArgs)
        Dim row As ExpressionColumn = GetCurrentRow()
        ' The quick test can only run when the focused handle has a row object.
        cmdQuickTest.Enabled = row IsNot Nothing
        If DisableAddNew Then
            ' Negative handles are grid-managed rows such as the new-item row; when adding is
            ' disabled none of their cells can be edited.
            If GridView1.FocusedRowHandle < 0 Then
                e.Cancel = True
                Return
            End If
        End If
        Dim lengthStr As String = ""
        Dim precisionStr As String = ""
        Dim scaleStr As String = ""
        Dim codePageStr As String = ""
        ' Returns False when no row object has focus, so row is never used below while it is
        ' Nothing.
        If GetCurrentRowDisplayText(lengthStr, precisionStr, scaleStr, codePageStr) Then
            ' An inapplicable value is reset to 0 before the editor is refused, so a value left
            ' from an earlier data type does not stay on the row; e.g. a DT_TEXT row has Length
            ' set to 0 when its length cell is clicked.
            If GridView1.FocusedColumn.FieldName = LengthColumn.FieldName AndAlso lengthStr = "" Then
                row.Length = 0
                e.Cancel = True
            ElseIf GridView1.FocusedColumn.FieldName = PrecisionColumn.FieldName AndAlso precisionStr = "" Then
                row.Precision = 0
                e.Cancel = True
            ElseIf GridView1.FocusedColumn.FieldName = ScaleColumn.FieldName AndAlso scaleStr = "" Then
                row.Scale = 0
                e.Cancel = True
            ElseIf GridView1.FocusedColumn.FieldName = CodePageColumn.FieldName AndAlso codePageStr = "" Then
                row.CodePage = 0
                e.Cancel = True
            End If
            ' For rows with ColumnAction above 0 only the name, action, expression and delete
            ' cells stay editable, matching the cells RowCellStyleColumns grays.
            If row.ColumnAction > 0 Then
                If GridView1.FocusedColumn.FieldName <> NameColumn.FieldName AndAlso _
                    GridView1.FocusedColumn.FieldName <> ActionColumn.FieldName AndAlso _
                    GridView1.FocusedColumn.FieldName <> ExpressionColumn.FieldName AndAlso _
                    GridView1.FocusedColumn.FieldName <> DeleteButton.FieldName Then
                    e.Cancel = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the expression test for the current Expression Column (dataMapCol)
    ''' </summary>
    Private Sub cmdQuickTest_Click(sender As Object, e As EventArgs) Handles cmdQuickTest.Click
        Dim successflag As Boolean
        Try
            ' Row data is cleaned first so the test sees the current state of every row.
            Me.CleanUnusedColDataForRows()
            Dim currentRow As ExpressionColumn = GetCurrentRow()
            ' The result and success flag are not used. Any exception ends the test and is
            ' reported to the user.
            Dim expValue As Object = TestExpression(True, currentRow, GetGridColumnList(), m_sourceCols, Me.m_inVars, Me.m_inConns, successflag, Nothing)
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Test a single expression to make sure it is valid and returns a value
    ''' </summary>
    Public Function TestExpression(showResult As Boolean, expColToTest As ExpressionColumn, allGridColumns As List(Of ExpressionColumn), inCols As List(Of ExpressionFieldInfo), inVars As List(Of ExpressionFieldInfo), inConns As List(Of ExpressionFieldInfo), ByRef successflag As Boolean, testArg As TestingArg) As Object
        ' The column is wrapped in a one-item list so the shared validator tests only it, while
        ' all grid columns are still passed for references between rows.
        Dim tempList As New List(Of ExpressionColumn)
        tempList.Add(expColToTest)
        Dim errorText As String = String.Empty
        Dim expResult As Object = Nothing
        Dim evalValue As Boolean = True
        ' Columns flagged DisableExpressionTest are still validated but not evaluated.
        If expColToTest.DisableExpressionTest Then
            evalValue = False
        End If

        If Not ExpressionBaseUtil.ValidateExpressions(ExpressionMode, allGridColumns, tempList, True, True, evalValue, True, expResult, "", errorText, inCols, inVars, inConns, True, "", _
                                   testArg, Me.m_ConnectionManagers, True, False, False) Then
            ' The message prefers the error stored on the column when the validator marked it
            ' invalid, and otherwise shows the error text the validator returned.
            If Not expColToTest.IsValid Then
                MessageHandler.ShowErrorMessageSimple("Expression test failed with the following error." & vbCrLf _
                                            & vbCrLf & expColToTest.ErrorText, False, "Error", Nothing)
            Else
                MessageHandler.ShowErrorMessageSimple("Expression test failed with the error." & vbCrLf _
                                            & vbCrLf & errorText, False, "Error", Nothing)
            End If
            successflag = False
            Return Nothing
        Else
            ' The result is shown as its string form, and the caption notes that it came from
            ' placeholder values.
            If showResult Then
                MessageHandler.ShowMessage(Convert.ToString(expResult), "Test Result (Using Placeholder Values)", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            End If
            successflag = True
            Return expResult
        End If

    End Function

    ''' <summary>
    ''' Stamps the control's expression mode onto the column and turns a Nothing expression into an
    ''' empty string before its field info is built.
    ''' </summary>
    Private Function CheckAndCreateExpFldInfo(itm As ExpressionColumn) As ExpressionFieldInfo
        If itm IsNot Nothing Then
            itm.ExpressionMode = Me.ExpressionMode
        End If
        If itm.Expression Is Nothing Then
            itm.Expression = String.Empty
        End If
        Return ExpressionBaseUtil.GetExpInfoFromOutputCol(itm)
    End Function

    ''' <summary>
    ''' Clears IsUsed on source columns and variables so RefreshUsedColumns can set them again from
    ''' nothing.
    ''' </summary>
    Public Sub ResetColVarUsedStatus()
        For Each col As ExpressionFieldInfo In Me.m_sourceCols
            col.IsUsed = False
        Next
        For Each col As ExpressionFieldInfo In Me.m_inVars
            col.IsUsed = False
        Next
    End Sub

    ''' <summary>
    ''' Case-insensitive match on QualifiedName; the first match wins, and Nothing comes back when
    ''' there is none.
    ''' </summary>
    Private Function GetExpFldInfoFromList(inItm As ExpressionFieldInfo, searchItmList As List(Of ExpressionFieldInfo)) As ExpressionFieldInfo
        For Each itm As ExpressionFieldInfo In searchItmList
            If itm.QualifiedName.ToLower = inItm.QualifiedName.ToLower Then
                Return itm
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Returns whether a matching item was found and flagged.
    ''' </summary>
    Private Function SetExpFldInfoFromList(inItm As ExpressionFieldInfo, searchItmList As List(Of ExpressionFieldInfo), isUsed As Boolean) As Boolean
        Dim foundItm As ExpressionFieldInfo = Me.GetExpFldInfoFromList(inItm, searchItmList)
        If foundItm IsNot Nothing Then
            foundItm.IsUsed = isUsed
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub RefreshUsedColumns(reloadControls As Boolean)
        ' In project-parameter mode no flags are reset or set and the tree is left alone.
        If Not Me.ExpressionMode = Enums.ExpressionMode.ProjectParameter Then
            ResetColVarUsedStatus()

            For Each itm As ExpressionColumn In Me.m_gridColumns
                If itm.ExpressionInfo IsNot Nothing Then
                    ' Parsed usage lists are preferred; when UsedColumns is Nothing the
                    ' placeholder text is searched instead.
                    If itm.ExpressionInfo.UsedColumns IsNot Nothing Then
                        For Each usedCol As ExpressionFieldInfo In itm.ExpressionInfo.UsedColumns
                            Dim r As Boolean = Me.SetExpFldInfoFromList(usedCol, Me.m_sourceCols, True)
                        Next
                    Else
                        For Each srcCol As ExpressionFieldInfo In Me.m_sourceCols
                            If srcCol.IsVariableColumn Then
                                ' Variable columns are matched case-insensitively by name in the
                                ' "<<%name||" form.
                                If itm.ExpressionWithPlaceHolders.ToLower.Contains("<<%" & srcCol.Name.ToLower & "||") Then
                                    srcCol.IsUsed = True
                                End If
                            Else
                                ' Other columns count as used when the row's ColumnAction equals
                                ' their LineageID, or when the placeholder text contains "||", the
                                ' LineageID and "%>>" (case-sensitive); e.g. lineage 42 matches
                                ' "||42%>>".
                                If itm.ColumnAction > 0 AndAlso srcCol.LineageID = itm.ColumnAction Then
                                    srcCol.IsUsed = True
                                ElseIf itm.ExpressionWithPlaceHolders.Contains("||" & srcCol.LineageID & "%>>") Then
                                    srcCol.IsUsed = True
                                End If
                            End If
                        Next
                    End If
                    If itm.ExpressionInfo.UsedVariables IsNot Nothing Then
                        For Each usedVar As ExpressionFieldInfo In itm.ExpressionInfo.UsedVariables
                            Dim r As Boolean = Me.SetExpFldInfoFromList(usedVar, Me.m_inVars, True)
                        Next
                    End If
                    If itm.ExpressionInfo.UsedConnections IsNot Nothing Then
                        For Each usedVar As ExpressionFieldInfo In itm.ExpressionInfo.UsedConnections
                            Me.SetExpFldInfoFromList(usedVar, Me.m_inConns, True)
                        Next
                    End If
                End If
            Next

            ' In AdvDataProcessing mode a row whose ColumnAction equals a source column's
            ' LineageID also marks that column used, even when the row has no ExpressionInfo; the
            ' flag lands on the first list item with the same qualified name.
            If Me.ExpressionMode = Enums.ExpressionMode.AdvDataProcessing Then
                For Each itm As ExpressionColumn In Me.m_gridColumns
                    If itm.ColumnAction > 0 Then
                        For Each srcCol As ExpressionFieldInfo In Me.m_sourceCols
                            If srcCol.LineageID = itm.ColumnAction Then
                                Me.SetExpFldInfoFromList(srcCol, Me.m_sourceCols, True)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            ' The tree is redrawn from the source-column flags only.
            If reloadControls Then
                Me.ColumnBrowser1.RefreshTreeForUsedCols(Me.m_sourceCols)
            End If
        End If

    End Sub

    ''' <summary>
    ''' When HasInvalidatedInputDirectVal returns True the row is marked valid and its error
    ''' cleared; an exception marks it invalid with the exception message and returns False,
    ''' otherwise the result is True.
    ''' </summary>
    Function ValidateDirectValueRow(exprCol As ExpressionColumn) As Boolean
        Try
            If Me.HasInvalidatedInputDirectVal(exprCol) Then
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

#End Region

End Class
