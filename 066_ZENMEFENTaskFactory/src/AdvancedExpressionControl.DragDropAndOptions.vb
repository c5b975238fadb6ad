' The partial user control handles lookups for column names and data types, drag and drop onto the
' expression grid, two display options and the error-handling settings. Drops only act on the
' ExpressionColumn cell. A drop on the new-item row creates a row and fills it, taking name and
' type metadata from the tree node's Tag when the Tag holds field info. A drop on an existing row
' appends the dropped text to that row's expression and revalidates it. Lookup edits follow one of
' two paths: where-condition mode reads variables from the task host, and every other mode uses
' the SSIS data type path.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Imports ZENMEFEN.ExpressionEngine
Imports ZENMEFEN.TaskFactory.Enums
Imports ZENMEFEN.TaskFactory.Components

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

#Region " Private Variables "

    ''' <summary>
    ''' Supplies the variables that are looked up by name in where-condition mode.
    ''' </summary>
    Private _taskHost As TaskHost
    ''' <summary>
    ''' Bound list behind the grid; DisableAddNew keeps its AllowNew flag in step with the grid's
    ''' AllowAddRows, so it must be assigned before that property is set.
    ''' </summary>
    Private _exprObject As BindingList(Of ExpressionColumn)
    Private _mode As ExpressionMode
    Private _enableSimpleView As Boolean
    Private _disableAddNew As Boolean

#End Region

#Region " Events "

    Public Delegate Sub OnCancelClickedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public Delegate Sub OnOKClickedEventHandler(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Sets the column name to the selected variable. When the variable's SSIS buffer type differs
    ''' from the column's, the column takes that type and its expression is reset: cleared for the
    ''' Empty action, otherwise filled with the variable's current value. Because an expression that
    ''' was non-empty before the call is put back at the end, only an empty expression keeps the
    ''' variable's value.
    ''' </summary>
    Private Sub ApplyWhereConditionVariable(ByVal column As ExpressionColumn, ByVal cmb As DevExpress.XtraEditors.LookUpEdit)
        ' Snapshot of the expression taken before any change, used by the restore step below.
        Dim str As String = String.Empty
        Dim expr As String = column.Expression
        Dim exprLen As Integer = expr.Length
        If ( exprLen > 0 ) Then
            str = column.Expression
        End If

        column.Name = CStr(cmb.EditValue)

        ' A name that is not among the task host's variables changes only the column name.
        If ( _taskHost.Variables.Contains(column.Name) ) Then
            Dim var As Microsoft.SqlServer.Dts.Runtime.Variable = _taskHost.Variables(column.Name)
            Dim varDbType As Wrapper.DataType = ParserUtil.ConvertManagedDataTypeToSSISBufferDataType(var.DataType)
            If ( Not column.DataType = varDbType ) Then
                Select Case column.ColumnAction
                    Case ExpressionColumnActionEnum.Empty
                        column.Expression = ""
                    Case Else
                        Select Case var.DataType
                            Case System.TypeCode.UInt16 'unsigned int is actually a char in SSIS 
                                column.Expression = Convert.ToChar(var.Value)
                            Case Else
                                column.Expression = var.Value.ToString
                        End Select
                End Select
                column.DataType = varDbType
            End If
            ' Restores the original expression, overriding the reset above, e.g. a column holding
            ' "A" keeps "A" while still taking the variable's data type.
            If ( str.Length > 0 ) Then
                column.Expression = str
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any exception from either path is shown in an error dialog rather than propagating to the
    ''' editor.
    ''' </summary>
    Private Sub cmbAction_EditValueChanged(sender As Object, e As EventArgs) Handles RepositoryItemLookUpEditAction.EditValueChanged
        Try
            If ( Me.ExpressionMode = TaskFactory.ExpressionMode.WhereCondition ) Then
                setWhereConditonDataTypeOrName(sender)
            Else
                setSSISDataTypeOrName(sender)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region " Properties "

    Public Property ExpressionMode() As ExpressionMode
        Get
            Return _mode
        End Get
        Set(ByVal value As ExpressionMode)
            ' The setter only stores the mode; nothing in the UI is refreshed when it changes.
            If _mode <> value Then
                _mode = value
            End If
        End Set
    End Property

    Public Property EnableSimpleView() As Boolean
        Get
            Return _enableSimpleView
        End Get
        Set(ByVal value As Boolean)
            _enableSimpleView = value
            ' True shows only Panel2 of the split container and hides the other panel; False shows
            ' both.
            If value = True Then
                Me.SplitContainerControl1.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel2
            Else
                Me.SplitContainerControl1.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Both
            End If
        End Set
    End Property

    Public Property DisableAddNew() As Boolean
        Get
            Return _disableAddNew
        End Get
        Set(ByVal value As Boolean)
            _disableAddNew = value
            ' Grid and list are switched together so the grid's new-item row and the list's
            ' AllowNew never disagree; re-enabling hands AllowAddRows back to the grid default
            ' rather than forcing True.
            If _disableAddNew = True Then
                Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.False
                _exprObject.AllowNew = False
            Else
                _exprObject.AllowNew = True
                Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.Default
            End If
        End Set
    End Property

#End Region

#Region " Drag Drop Events "

    ''' <summary>
    ''' Moves focus to the expression column so the drop targets that cell; any error here is
    ''' swallowed.
    ''' </summary>
    Private Sub GridControl1_DragEnter(ByVal sender As Object, ByVal e As Windows.Forms.DragEventArgs) Handles GridControl1.DragEnter
        Try
            Me.GridView1.Focus()
            Me.GridView1.FocusedColumn = ExpressionColumn
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GridControl1_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles GridControl1.DragOver
        Try
            ' Only string or TreeNode payloads get the Move effect; anything else is refused
            ' before hit testing.
            If Not e.Data.GetDataPresent(GetType(String)) Then
                If Not e.Data.GetDataPresent(GetType(TreeNode)) Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If
            End If
            e.Effect = DragDropEffects.Move
            Dim gridControl As DevExpress.XtraGrid.GridControl = CType(sender, DevExpress.XtraGrid.GridControl)
            Dim gridView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(gridControl.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            ' Drag coordinates are in screen space, so they are converted to client coordinates
            ' before the hit test.
            Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = gridView.CalcHitInfo(gridControl.PointToClient(New Point(e.X, e.Y)))
            ' While the pointer moves over expression cells, the focused row follows it so the
            ' user sees the drop target.
            If hitInfo.InRowCell AndAlso (hitInfo.Column Is Me.ExpressionColumn) Then
                gridView.FocusedRowHandle = hitInfo.RowHandle
            End If
        Catch ex As Exception
            'ignore errors here
        End Try
    End Sub

    ''' <summary>
    ''' Reads the payload, preferring a TreeNode over a plain string, then acts only when the hit
    ''' test lands on a row in the expression column. Any exception is swallowed, so a failed drop
    ''' leaves the grid unchanged without a message.
    ''' </summary>
    Private Sub GridControl1_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles GridControl1.DragDrop
        Try
            Dim gridControl As DevExpress.XtraGrid.GridControl = CType(sender, DevExpress.XtraGrid.GridControl)
            Dim draggedData As String = String.Empty
            Dim dragFieldInfo As ExpressionFieldInfo = Nothing
            Dim dragNode As TreeNode
            If ( Not e.Data Is Nothing ) Then
                ' The node's text is the dropped text; its Tag supplies type metadata only when it
                ' is an ExpressionFieldInfo.
                If ( e.Data.GetDataPresent(GetType(TreeNode)) ) Then
                    dragNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
                    draggedData = dragNode.Text
                    If (TypeOf dragNode.Tag Is ExpressionFieldInfo) Then
                        Dim val As Object = dragNode.Tag
                        dragFieldInfo = CType(dragNode.Tag, ExpressionFieldInfo)
                    End If
                Else
                    draggedData = CType(e.Data.GetData(GetType(String)), String).ToString
                End If
            End If
            Dim gridView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(gridControl.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = gridView.CalcHitInfo(gridControl.PointToClient(New Point(e.X, e.Y)))
            Dim doAddNewRow As Boolean
            Dim ExprColumn As ExpressionColumn
            Dim rowHandle As Integer = hitInfo.RowHandle
            ' Drops anywhere other than a row in the expression column fall through and do
            ' nothing.
            If hitInfo.InRow AndAlso (hitInfo.Column Is Me.ExpressionColumn) Then
                Me.GridView1.Focus()
                Dim col As ExpressionColumn = GetRowData(rowHandle)
                ExprColumn = col
                ' Over the new-item row, AddNewRow runs and the row is read again by the same
                ' handle, because the earlier read came from the placeholder row.
                If gridView.IsNewItemRow(rowHandle) Then
                    doAddNewRow = True
                    AddNewRow()
                    Dim nextCol As ExpressionColumn = GetRowData(rowHandle)
                    ExprColumn = nextCol
                End If
                ' Field info only changes the outcome for a new row; on an existing row its text
                ' is appended exactly as plain text would be.
                If Not dragFieldInfo Is Nothing Then
                    If Not doAddNewRow Then
                        'Adding another column to an existing expression
                        ExprColumn.Expression += draggedData
                        ' Row expressions and direct values are validated differently, chosen from
                        ' the mode and the column.
                        If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, ExprColumn) Then
                            ValidateExpressionRow(ExprColumn)
                        Else
                            ValidateDirectValueRow(ExprColumn)
                        End If
                        Me.GridView1.RefreshRowCell(rowHandle, Me.ExpressionColumn)
                        ' Closes the open editor and redoes the layout so the appended text shows
                        ' at once.
                        Me.GridView1.CloseEditor()
                        Me.GridView1.LayoutChanged()
                        Exit Sub
                    End If

                    ' Example: dropping a node with text X onto the new-item row sets Name to X,
                    ' copies type, precision, scale, code page and length from the field info, and
                    ' also writes X into the expression cell.
                    ExprColumn.Name = draggedData
                    ExprColumn.DataType = dragFieldInfo.ISDatatype
                    ExprColumn.Precision = dragFieldInfo.Precision
                    ExprColumn.Scale = dragFieldInfo.Scale
                    ExprColumn.CodePage = dragFieldInfo.CodePage
                    ExprColumn.Length = dragFieldInfo.Length
                    gridView.SelectCell(rowHandle, hitInfo.Column)
                    gridView.SetFocusedRowCellValue(hitInfo.Column, draggedData)
                    ' Marked dirty because the values were written directly rather than typed by
                    ' the user.
                    ExprColumn.IsDirty = True
                    gridView.RefreshRow(rowHandle)
                    Exit Sub
                End If

                If Not doAddNewRow Then
                    'Adding another column to an existing expression
                    ExprColumn.Expression += draggedData
                    If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, ExprColumn) Then
                        ValidateExpressionRow(ExprColumn)
                    Else
                        ValidateDirectValueRow(ExprColumn)
                    End If
                    Me.GridView1.RefreshRowCell(rowHandle, Me.ExpressionColumn)
                    Me.GridView1.CloseEditor()
                    Me.GridView1.LayoutChanged()
                    Exit Sub
                End If

                ' Plain text dropped on the new-item row only sets the cell value and carries no
                ' type metadata.
                gridView.SelectCell(rowHandle, hitInfo.Column)
                gridView.SetFocusedRowCellValue(hitInfo.Column, draggedData)
                ExprColumn.IsDirty = True
                gridView.RefreshRow(rowHandle)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbDataTypeOrNames_DragDrop(ByVal sender As Object, ByVal e As Windows.Forms.DragEventArgs) Handles RepositoryItemButtonEditExpresion.DragDrop
        Try
            Dim gridControl As DevExpress.XtraGrid.GridControl = CType(sender, DevExpress.XtraGrid.GridControl)
            Dim drag As String = CType(e.Data.GetData(GetType(String)), String)
            Dim column As ExpressionColumn = GetCurrentRow()
            Dim gridView As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(gridControl.MainView, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = gridView.CalcHitInfo(gridControl.PointToClient(New Point(e.X, e.Y)))
            Dim rowHandle As Integer = hitInfo.RowHandle
            If hitInfo.InRowCell Then
                Dim dropColumn As DevExpress.XtraGrid.Columns.GridColumn = hitInfo.Column
                Dim exprGridColumn As DevExpress.XtraGrid.Columns.GridColumn = Me.ExpressionColumn
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " ZENMEFEN.TaskFactory.Enum.ExpressionMode.WhereOnPopupConditionFilter Events "

    ''' <summary>
    ''' After either lookup path, the column's dependent properties are updated and the row redrawn;
    ''' errors are swallowed.
    ''' </summary>
    Private Sub cmbDataTypeOrNamesFilter_EditValueChanged(sender As Object, e As EventArgs) Handles RepositoryItemLookUpEditDataTypeOrNames.EditValueChanged
        Try
            Dim column As ExpressionColumn = GetCurrentRow()
            Dim cmb As DevExpress.XtraEditors.LookUpEdit = CType(sender, DevExpress.XtraEditors.LookUpEdit)
            If ( Me.ExpressionMode = TaskFactory.ExpressionMode.WhereCondition ) Then
                ApplyWhereConditionVariable(column, cmb)
            Else
                ApplySSISDataTypeOrName(column, cmb)
            End If
            UpdateColumnProperties(column)
            RefreshCurrentRow()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The description is copied to the current row when the text box validates on losing focus, so
    ''' typing alone does not store it.
    ''' </summary>
    Private Sub txtPortDesc_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPortDesc.Validating
        Try
            Dim column As ExpressionColumn = GetCurrentRow()
            If ( Not column Is Nothing ) Then
                column.Description = txtPortDesc.Text
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region " Error Configuration "

    Public Sub RefreshUI()
        ' Option values 0 and 4 enable the max-errors spinner and all others disable it; an empty
        ' EditValue converts to 0 and so enables it.
        If CInt(cmbErrorOptions.EditValue) = 4 OrElse CInt(cmbErrorOptions.EditValue) = 0 Then
            upDownMaxErrorsToSkip.Enabled = True
        Else
            upDownMaxErrorsToSkip.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the spinner state on every change of the error option.
    ''' </summary>
    Private Sub cmbErrorOptions_EditValueChanged(sender As Object, e As EventArgs) Handles cmbErrorOptions.EditValueChanged
        Try
            RefreshUI()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub upDownMaxErrorsToSkip_ValueChanged(ByVal sender As Object, e As EventArgs) Handles upDownMaxErrorsToSkip.ValueChanged

    End Sub

#End Region

End Class
