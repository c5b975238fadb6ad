' Handles drag and drop onto the expression grid and the error-option controls of the expression
' editor. DragEnter and DragOver accept only string or TreeNode payloads and move focus to the row
' under the pointer in the expression column. DragDrop then changes the row it lands on. On an
' existing row it appends the dropped text to the expression and revalidates it. On the new-item
' row it fills a fresh row, also copying type metadata when the node carries an
' ExpressionFieldInfo. DisableAddNew keeps the grid's new-item row and the binding list's AllowNew
' in step, and RefreshUI ties the max-errors spinner to the selected error option.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraGrid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ButtonEdit
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports ZENMEFEN.ExpressionEngine
Imports DTSDesigner = Microsoft.SqlServer.Dts
Imports DTSRuntimeWraper = Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports DTSPipeLineWraper = Microsoft.SqlServer.Dts.Pipeline.Wrapper

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub OnCancelClickedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub OnOKClickedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Setting True turns off both the grid's new-item row and the binding list's AllowNew. Setting
    ''' False re-enables AllowNew but returns AllowAddRows to Default rather than True, so the
    ''' grid's own default decides. The backing field is stored first, so the getter already reports
    ''' the new value.
    ''' </summary>
    Public Property DisableAddNew() As Boolean
        Get
            Return _DisableAddNew
        End Get
        Set(ByVal value As Boolean)
            _DisableAddNew = value
            If value = True Then
                'disable both of the new rows
                'Derived Column is an inline column
                Me.GridView1.OptionsBehavior.AllowAddRows = DefaultBoolean.False
                Me._expressionColumnBindingList.AllowNew = False
            Else
                _expressionColumnBindingList.AllowNew = True
                Me.GridView1.OptionsBehavior.AllowAddRows = DefaultBoolean.Default
            End If
        End Set
    End Property

    ''' <summary>
    ''' The payload is checked for the Move effect on every pointer move; anything other than a
    ''' string or TreeNode shows the no-drop cursor.
    ''' </summary>
    Private Sub GridControl1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GridControl1.DragOver
        Try

            If e.Data.GetDataPresent(GetType(String)) OrElse e.Data.GetDataPresent(GetType(TreeNode)) Then
                e.Effect = DragDropEffects.Move
                Dim gridCtrl As GridControl = CType(sender, GridControl)
                Dim view As GridView = TryCast(gridCtrl.MainView, GridView)
                ' e.X and e.Y are screen coordinates, so they are converted to the grid's client
                ' space before CalcHitInfo.
                Dim pt As Point = gridCtrl.PointToClient(New Point(e.X, e.Y))
                Dim gridHitInfo1 As GridHitInfo = view.CalcHitInfo(pt)

                ' Focus follows the pointer only over a data cell of ExpressionColumn, so the user
                ' sees which row will receive the drop.
                If gridHitInfo1.InRowCell AndAlso (gridHitInfo1.Column Is Me.ExpressionColumn) Then
                    view.FocusedRowHandle = gridHitInfo1.RowHandle
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Acts only when the drop lands in a row under ExpressionColumn. Any other drop point leaves
    ''' the data unchanged.
    ''' </summary>
    Private Sub GridControl1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GridControl1.DragDrop
        Try
            Dim gridCtrl As GridControl = CType(sender, GridControl)
            Dim bTreeViewObject As Boolean = False
            Dim strDragText As String = String.Empty
            Dim fieldInfo As ExpressionFieldInfo = Nothing

            If e.Data IsNot Nothing Then
                ' A TreeNode is checked first. Its Text is the dropped text, and its Tag supplies
                ' field metadata only when it is an ExpressionFieldInfo. A plain string carries no
                ' metadata, so fieldInfo stays Nothing and the non-inline branch runs.
                If e.Data.GetDataPresent(GetType(TreeNode)) Then
                    Dim node As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
                    strDragText = node.Text
                    If TypeOf node.Tag Is ExpressionFieldInfo Then
                        fieldInfo = CType(node.Tag, ExpressionFieldInfo)
                    End If
                Else
                    strDragText = e.Data.GetData(GetType(String)).ToString()
                End If
            End If


            ' Retrieve the view from the GridControl instance.
            Dim view As GridView = TryCast(gridCtrl.MainView, GridView)
            Dim pt As Point = gridCtrl.PointToClient(New Point(e.X, e.Y))
            Dim info As GridHitInfo = view.CalcHitInfo(pt)
            Dim hitHandle As Integer = info.RowHandle


            'check if the user dropped on a row
            If info.InRow AndAlso info.Column Is Me.ExpressionColumn Then
                Me.GridView1.Focus()

                ' The row is read before the new-row check. For the new-item row it is read again
                ' after AddNewRow, with the same handle.
                Dim currentRow As ExpressionColumn = Me.GetRowData(hitHandle)
                Dim isNewRow As Boolean = False


                'check if this is the new Row
                If view.IsNewItemRow(hitHandle) = True Then
                    isNewRow = True
                    'this is the new row just add the datagrid
                    AddNewRow()
                    'make sure that this is a new row
                    currentRow = Me.GetRowData(hitHandle)

                End If


                ' With field metadata, dropping on the new-item row creates an inline column whose
                ' name and type come from the field.
                If fieldInfo IsNot Nothing Then
                    '********************INLINE Column*****************************************************
                    'first check if we are inserting or updating only 
                    'because we dont have to validate the expression for a direct value expression
                    If isNewRow = False Then
                        'it is an update so just add the expression value to the end of the expresiion
                        currentRow.Expression &= strDragText
                        If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, currentRow) = True Then
                            ValidateExpressionRow(currentRow)
                        Else
                            ValidateDirectValueRow(currentRow)
                        End If

                        ' The cell is redrawn and the editor closed so the grid shows the updated
                        ' value rather than a stale in-place edit.
                        Me.GridView1.RefreshRowCell(hitHandle, Me.ExpressionColumn)
                        Me.GridView1.CloseEditor()

                        Me.GridView1.LayoutChanged()
                    Else
                        ' Name and DataType, Precision, Scale, CodePage and Length are all copied
                        ' from the field info. The same text is also written into the expression
                        ' cell, and IsDirty marks the row as changed.
                        currentRow.Name = strDragText
                        currentRow.DataType = fieldInfo.ISDatatype
                        currentRow.Precision = fieldInfo.Precision
                        currentRow.Scale = fieldInfo.Scale
                        currentRow.CodePage = fieldInfo.CodePage
                        currentRow.Length = fieldInfo.Length

                        view.SelectCell(hitHandle, info.Column)
                        view.SetFocusedRowCellValue(info.Column, strDragText)
                        currentRow.IsDirty = True
                        view.RefreshRow(hitHandle)

                    End If
                    '*********************Inline Column************************************************
                Else

                    '********************NON-INLINE Column*****************
                    'if there is no field info then this is a non inline column
                    If isNewRow = False Then
                        'it is an update so just add the expression value to the end of the expresiion
                        currentRow.Expression += strDragText
                        If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, currentRow) = True Then
                            ValidateExpressionRow(currentRow)
                        Else
                            ValidateDirectValueRow(currentRow)
                        End If

                        Me.GridView1.RefreshRowCell(hitHandle, Me.ExpressionColumn)
                        Me.GridView1.CloseEditor()
                        Me.GridView1.LayoutChanged()
                    Else

                        'set the focued row.
                        view.SelectCell(hitHandle, info.Column)
                        view.SetFocusedRowCellValue(info.Column, strDragText)
                        currentRow.IsDirty = True
                        view.RefreshRow(hitHandle)
                    End If
                    '*********************NON-INLINE Column*************
                End If
            Else
                'default ignore the drop

            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub RepositoryItemButtonEditExpresion_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles RepositoryItemButtonEditExpresion.DragDrop
        Try

            Dim gridCtrl As GridControl = CType(sender, GridControl)

            Dim strDragText As String = CStr(e.Data.GetData(GetType(String)))


            Dim newRow As ExpressionColumn = Me.GetCurrentRow()

            ' Retrieve the view from the GridControl. 

            Dim view As GridView = TryCast(gridCtrl.MainView, GridView)
            Dim pt As Point = gridCtrl.PointToClient(New Point(e.X, e.Y))
            Dim info As GridHitInfo = view.CalcHitInfo(pt)
            Dim hitHandle As Integer = info.RowHandle


            If info.InRowCell Then
                Dim _columnType As GridColumn = info.Column


                If _columnType Is Me.ExpressionColumn Then
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs once as the drag enters, before any DragOver, so the grid already has focus in the
    ''' column that drops target.
    ''' </summary>
    Private Sub GridControl1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GridControl1.DragEnter
        Try
            Me.GridView1.Focus()
            GridView1.FocusedColumn = Me.ExpressionColumn
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Copies the description box into the focused row as focus leaves the box. With no current row
    ''' nothing is stored, and e.Cancel is never set, so leaving the box is never blocked.
    ''' </summary>
    Private Sub txtPortDesc_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPortDesc.Validating
        Try
            Dim currentRow As ExpressionColumn = Me.GetCurrentRow()
            If currentRow IsNot Nothing Then
                currentRow.Description = txtPortDesc.Text
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only EditValue 4 or 0 enables the spinner. An empty EditValue (Nothing) converts to 0 and
    ''' also enables it. A value that cannot convert to Integer throws here.
    ''' </summary>
    Public Sub RefreshUI()
        'this controlls the updating of the control based on the various settings.
        'check the error options
        If CType(Me.cmbErrorOptions.EditValue, Integer) = 4 OrElse _
           CType(Me.cmbErrorOptions.EditValue, Integer) = 0 Then
            Me.upDownMaxErrorsToSkip.Enabled = True
        Else
            Me.upDownMaxErrorsToSkip.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Runs RefreshUI on every change of the error option. A conversion failure is caught here, so
    ''' the spinner keeps its previous state.
    ''' </summary>
    Private Sub cmbErrorOptions_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbErrorOptions.EditValueChanged
        Try
            RefreshUI()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub upDownMaxErrorsToSkip_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles upDownMaxErrorsToSkip.ValueChanged

    End Sub

End Class
