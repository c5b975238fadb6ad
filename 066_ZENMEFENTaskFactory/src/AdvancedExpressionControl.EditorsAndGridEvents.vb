' Supplies the grid's lookup editors, opens the text and expression editors for a grid row, and
' handles GridView1 events for errors, per-cell editors and new rows. An expression edit goes from
' the button press through Invoke_ExpressionEditor. That method rebuilds the table, column and
' variable lists with CreateColumnGridSource, hands them to the shared Editor, and validates the
' row on OK. GetError is the single source of cell messages: CustomDrawCell paints them through
' SetCellError and ShownEditor copies them onto the active editor. Both action lookups rebuild the
' same repository item and then clear _isInitializingActionRepoItem.
Option Explicit On
Option Strict On
Imports System.ComponentModel
Imports System.Drawing
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper


Imports ZENMEFEN.Base
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports ZENMEFEN.Enums
Imports ZENMEFEN.TaskFactory.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Controls
Imports System.Linq
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports Microsoft.VisualBasic.CompilerServices
Imports ZENMEFEN.Common
Imports Microsoft.SqlServer.Dts.Design
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Popup
Imports ZENMEFEN.ExpressionEngine
Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

#Region " Methods "
    ''' <summary>
    ''' Binds the data-type lookup to the list from GetSSISDataTypeList. Each column is configured
    ''' right after it is added, so index 0 is the hidden Value column and index 1 is the captioned
    ''' Text column that the user sees.
    ''' </summary>
    Private Sub PopulateDataTypeRiposity()
        Dim source = CommonMethods.GetSSISDataTypeList()
        With Me.RepositoryItemLookUpEditDataTypeOrNames
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False

            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select DataType"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = source
        End With

    End Sub

    ''' <summary>
    ''' Offers a fixed set of five actions. Each value is stored as the Integer of its
    ''' enumExpressionTaskAction member, so the lookup's ValueMember matches the row's ColumnAction.
    ''' </summary>
    Private Sub PopulateExpressionActionRiposity()
        Dim source As New List(Of ListItem)
        source.Add(New ListItem("Set Variable", CInt(enumExpressionTaskAction.SetVarFromDirectValue)))
        source.Add(New ListItem("Set Variable from Expression", CInt(enumExpressionTaskAction.SetVarFromExpression)))
        source.Add(New ListItem("Set Variable and Replace Placeholders", CInt(enumExpressionTaskAction.SetVarFromValueAndPlaceholder)))
        source.Add(New ListItem("Replace Placeholders", CInt(enumExpressionTaskAction.ReplacePlaceholder)))
        source.Add(New ListItem("Call Function", CInt(enumExpressionTaskAction.ExecuteFunction)))

        ' This placeholder is shown while a row has no action selected yet.
        Me.RepositoryItemLookUpEditAction.NullText = "<select action>"

        With Me.RepositoryItemLookUpEditAction
            ' PopulateColumnActionRiposity fills this same repository item, so the columns are
            ' cleared first; otherwise indexes 0 and 1 would point at the other list's columns.
            .Columns.Clear()
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False

            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Action"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = source
        End With

        ' The flag is cleared only after the data source is set, so it stays True while the lookup
        ' is half configured.
        _isInitializingActionRepoItem = False
    End Sub
    Private Sub PopulateColumnActionRiposity()
        ' Gathers the ColumnAction values already used by replace-column rows as Hashtable keys.
        ' The ContainsKey check is needed because Hashtable.Add throws when a key is already
        ' present.
        Dim _existingActions As New Hashtable
        For Each item In Me.ExpressionColumns
            If item.IsReplaceColumnAction Then
                If Not _existingActions.ContainsKey(item.ColumnAction) Then
                    _existingActions.Add(item.ColumnAction, Nothing)
                End If
            End If
        Next
        Dim simpleMode = (Me.ExpressionMode = ExpressionMode.Simple)
        ' GetOutputColumns gives Nothing when the component has no input, so the action list is
        ' built without virtual input columns in that case.
        Dim source = CommonMethods.GetSSISColumnActionList(Me.GetOutputColumns(), _existingActions, simpleMode)

        With Me.RepositoryItemLookUpEditAction
            .Columns.Clear()
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False

            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Column Action"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = source
        End With

        _isInitializingActionRepoItem = False
    End Sub


    Private Sub RepositoryItemDeleteButton_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemDeleteButton.ButtonPressed
        Try

            ' Errors from the delete are shown to the user rather than escaping the grid's button
            ' event.
            Me.DeleteSelectedRow(False)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the text still being typed in the cell into the row and opens it in an editable
    ''' CopyMessageForm. On OK the edited text replaces the expression, the row's expression info is
    ''' reloaded and the cell is repainted. On cancel the row keeps the in-cell text.
    ''' </summary>
    Public Sub Invoke_TextEditor(ByVal row As ExpressionColumn)
        Dim frmMsg As New CopyMessageForm
        frmMsg.StripHTML = False
        Dim s = Convert.ToString(Me.GridView1.EditingValue)
        row.Expression = s
        frmMsg.Message = row.Expression
        frmMsg.MemoEdit1.Properties.ReadOnly = False
        frmMsg.MemoEdit1.BackColor = Color.White
        frmMsg.Text = "Edit Value"
        If frmMsg.ShowDialog() = DialogResult.OK Then
            row.Expression = frmMsg.Message
            Me.LoadExpressionInfo(row)
            Me.GridView1.RefreshRowCell(Me.GridView1.FocusedRowHandle, Me.ExpressionColumn)
        End If
    End Sub
    Public Sub Invoke_ExpressionEditor(ByVal row As ExpressionColumn, ByVal simpleMode As Boolean)
        Benchmark.StartTicker("execution")


        ' The row used is the first selected grid row, so at least one row must be selected or
        ' this index fails.
        Dim rowHandle = Me.GridView1.GetSelectedRows()(0)
        Dim currentRow As ExpressionColumn = CType(Me.GridView1.GetRow(rowHandle), ExpressionColumn)
        If currentRow Is Nothing Then
            MessageHandler.ShowMessage("Please enter column name before editing expression.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        ' The editor dialog is created once and reused by later calls.
        If Editor Is Nothing Then
            Editor = New ExpressionEditor()
        End If

        ' With no arguments this overload forces getSavedExpressions to True, so the table, column
        ' and variable lists are always rebuilt before LoadUI receives them.
        CreateColumnGridSource()
        RefreshUsedColumns(False)
        Me.GridView1.InvalidateRowCell(rowHandle, Me.ExpressionColumn)
        Editor.SimpleMode = simpleMode
        Dim s As String
        ' The text being typed in the cell is copied into the row before the editor loads, so
        ' unsaved typing is what the dialog opens with. A Nothing EditingValue gives an empty string.
        s = Convert.ToString(Me.GridView1.EditingValue)
        currentRow.Expression = s

        Me.Editor.LoadUI(Me, Me.GetMetaData(), currentRow, Me._udmInfo, Me._package, Me.Tables, Me.Connections, Me.Variables)

        If currentRow Is Nothing Then
            Me.GridView1.AddNewRow()
            currentRow = CType(Me.GridView1.GetRow(Me.GridView1.GetSelectedRows()(0)), ExpressionColumn)
        End If

        Me.Editor.Expression = currentRow.Expression
        LoadExpressionInfo(currentRow)

        Benchmark.StopTicker("InvokeEditor")

        ' Validity is captured before the dialog opens, so the code after it can detect a row that
        ' has changed from invalid to valid.
        Dim isRowInvalid As Boolean = Not currentRow.IsValid
        If Me.Editor.ShowDialog() = DialogResult.OK Then
            currentRow.Expression = Me.Editor.Expression
            If Me.Editor.IsDirty Then
                currentRow.IsDirty = True
            End If
            ' Expression rows and direct-value rows are checked by different validators, and
            ' ExpressionBaseUtil decides which kind this row is.
            If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, currentRow) Then
                ValidateExpressionRow(currentRow)
            Else
                ValidateDirectValueRow(currentRow)
            End If
            Me.GridView1.RefreshRowCell(rowHandle, Me.ExpressionColumn)
            ' HideEditor closes the in-place editor without posting its text. This keeps the old
            ' cell text from being written back over the expression that was just accepted.
            Me.GridView1.HideEditor()
            Me.GridView1.LayoutChanged()
        End If

        ' When the row becomes valid, focus is moved off the row and back onto it. This raises
        ' FocusedRowChanged, which refreshes the command buttons. Rows after the first go up then
        ' down; for SortOrder 1, going up would leave the grid, so it goes down then up.
        If isRowInvalid AndAlso currentRow.IsValid Then
            If currentRow.SortOrder > 1 Then
                SendKeys.Send("{UP}")
                SendKeys.Send("{DOWN}")
            Else
                SendKeys.Send("{DOWN}")
                SendKeys.Send("{UP}")
            End If
        End If

    End Sub
    Private Sub ButtonInvokeEditor_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEditExpresion.ButtonPressed
        Try

            Dim row = GetCurrentRow()
            ' Simple mode is used only in AssignVariable mode for rows that are not expression
            ' rows. For example, a direct-value row there gets True, and every row in the other
            ' modes gets False.
            Dim simpleMode As Boolean = False
            If Me.ExpressionMode = ExpressionMode.AssignVariable Then
                If Not ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, row) Then
                    simpleMode = True
                End If
            End If


            Invoke_ExpressionEditor(row, simpleMode)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the variable-style field list passed to PopulatesInputInfo. When the grid has no data
    ''' source, the list comes from the component metadata instead of the grid rows.
    ''' </summary>
    Private Function FromExpressionColumnsToExpressionInfos() As List(Of ExpressionFieldInfo)
        Dim infos As New List(Of ExpressionFieldInfo)
        Dim es As BindingList(Of ExpressionColumn) = CType(GridControl1.DataSource, BindingList(Of ExpressionColumn))
        If es Is Nothing Then
            Dim variables As List(Of ExpressionFieldInfo) = Nothing
            ExpressionBaseUtil.PopulatesInputInfo_VariableColumns_FromMetaData(Me.Input, infos, variables, Nothing)
            Return infos
        End If
        For Each e In es
            ' Only rows with a variable column action are included. LoadExpressionInfo runs first
            ' so that ExpressionInfo reflects the row's current values before it is added.
            If e.IsVarColumnAction Then
                LoadExpressionInfo(e)
                infos.Add(e.ExpressionInfo)
            End If
        Next
        Return infos
    End Function

    ''' <summary>
    ''' Returns the virtual input of the first input. It gives Nothing when there is no Input object
    ''' or its input collection is empty.
    ''' </summary>
    Private Function GetOutputColumns() As IDTSVirtualInput100
        Dim rsp As IDTSVirtualInput100 = Nothing

        If Not Me.Input Is Nothing Then
            If Me.Input.InputCollection.Count > 0 Then
                rsp = Me.Input.InputCollection(0).GetVirtualInput
            End If
        End If
        Return rsp
    End Function
    Private Sub CreateColumnGridSource()
        CreateColumnGridSource(True)
    End Sub
    Private Sub CreateColumnGridSource(ByVal getSavedExpressions As Boolean)
        CreateColumnGridSource(getSavedExpressions, Tables, Connections, Variables, Nothing)

    End Sub
    Private Sub CreateColumnGridSource(ByVal getSavedExpressions As Boolean, _
                                      ByRef tables As List(Of ExpressionFieldInfo), _
                                      ByRef columns As List(Of ExpressionFieldInfo), _
                                      ByRef variables As List(Of ExpressionFieldInfo), _
                                      ByVal varAndInputVariables As List(Of ExpressionFieldInfo))

        ' The lists are rebuilt when saved expressions are requested or when any of the three
        ' lists is missing or empty. Otherwise the lists already passed in are left as they are.
        If getSavedExpressions OrElse tables Is Nothing OrElse tables.Count = 0 OrElse columns Is Nothing OrElse columns.Count = 0 OrElse variables Is Nothing OrElse variables.Count = 0 Then
            ' Grid-based variable infos are built only for modes that treat input columns as
            ' variables, and only when the caller did not pass a list.
            If Me.UsesInputColumnAsVar AndAlso varAndInputVariables Is Nothing Then
                varAndInputVariables = Me.FromExpressionColumnsToExpressionInfos()
            End If
            Dim connList = SharedMethods.GetConnectionList(Me._package, Me.Input)
            ExpressionBaseUtil.PopulatesInputInfo(Input, Me._udmInfo, connList, tables, columns, variables, varAndInputVariables, Nothing)
        End If
    End Sub

#End Region

    Private Property ChkInputSorted() As Boolean
        Get
            Return chkSortedInput.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkSortedInput.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' True only in EvaluateExpression and Simple modes; every other mode gives False.
    ''' </summary>
    Private ReadOnly Property UsesInputColumnAsVar() As Boolean
        Get
            If Me.ExpressionMode = ExpressionMode.EvaluateExpression OrElse Me.ExpressionMode = ExpressionMode.Simple Then
                Return True
            End If
            Return False
        End Get
    End Property
#Region "Errors"
    Private Sub SetCellError(ByVal ctrlInfo As BaseEditViewInfo, ByVal _error As String, ByVal isWarningError As Boolean)
        ' In Visual Basic, comparing Nothing to String.Empty with <> gives False, so a Nothing
        ' from GetError leaves the cell drawn without an icon, just as an empty message does.
        If _error <> String.Empty Then
            ctrlInfo.ErrorIconText = _error
            ctrlInfo.ShowErrorIcon = True
            ctrlInfo.FillBackground = True
            ' The warning flag chooses between the warning icon and the critical icon. The text
            ' and background fill are the same for both.
            If isWarningError Then
                ctrlInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(ErrorType.Warning)
            Else
                ctrlInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(ErrorType.Critical)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Detects duplicate-name messages by their prefix. msg must not be Nothing, which is why the
    ''' callers check IsNullOrEmpty first.
    ''' </summary>
    Public Function IsErrorForDuplicateRow(ByVal msg As String) As Boolean
        If msg.StartsWith("Duplicate column name") Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Decides the message for a name or expression cell and sets iswarning only on some branches.
    ''' On the other branches the caller's value is left untouched.
    ''' </summary>
    Public Function GetError(ByVal value As Object, ByVal rowHandle As Integer, ByVal column As GridColumn, ByRef iswarning As Boolean) As String
        Dim row As ExpressionColumn = CType(Me.GridView1.GetRow(rowHandle), ExpressionColumn)
        If row Is Nothing Then
            Return Nothing
        End If
        If column Is Me.NameColumn Then
            If Me.ExpressionMode = ExpressionMode.AssignVariable Then
                ' AndAlso binds tighter than OrElse, so this reads as ExecuteFunction OrElse (name
                ' not empty AndAlso name not blank). A function call needs no variable, and any
                ' other action needs a variable name that is not blank.
                If row.ColumnAction = enumExpressionTaskAction.ExecuteFunction OrElse Not String.IsNullOrEmpty(row.Name) AndAlso row.Name.Trim() <> "" Then
                    Return ""
                Else
                    Return "Select variable to change"

                End If
            End If

            If Not String.IsNullOrEmpty(row.Name) AndAlso row.Name.Trim() <> "" Then
                ' A trailing space is reported as a warning rather than an error, and it takes
                ' priority over the duplicate-name check.
                If row.Name.EndsWith(" ") Then
                    iswarning = True
                    Return "Column name ends with space. Please remove trailing space(s)."
                End If
                ' Duplicate-name errors are shown on the name cell only; any other row error is
                ' left for the expression cell.
                If Not String.IsNullOrEmpty(row.ErrorText) AndAlso IsErrorForDuplicateRow(row.ErrorText) Then
                    Return row.ErrorText
                Else
                    Return ""
                End If
            Else
                Return "Column name cannot be empty"
            End If
        ElseIf column Is Me.ExpressionColumn Then
            If Not String.IsNullOrEmpty(row.ErrorText) Then
                ' Duplicate-name errors are left to the name cell, so the expression cell shows
                ' nothing for them.
                If IsErrorForDuplicateRow(row.ErrorText) Then
                    Return String.Empty
                End If
                iswarning = False
                Return row.ErrorText
            ElseIf Not String.IsNullOrEmpty(row.WarningText) Then
                iswarning = True
                If column Is Me.ExpressionColumn Then
                    Return row.WarningText
                End If

            End If
        End If
        Return ""
    End Function


    Private Sub GridView1_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        Try
            ' Type attribute columns are filled in only outside AssignVariable mode. If
            ' GetRowDisplayText returns False, the grid keeps its default text. Exceptions are
            ' swallowed so that painting goes on.
            If Not Me.ExpressionMode = ExpressionMode.AssignVariable Then
                Dim length As String = ""
                Dim precision As String = ""
                Dim scale As String = ""
                Dim codePage As String = ""
                If Not GetRowDisplayText(e.RowHandle, length, precision, scale, codePage) Then
                    Exit Sub
                End If
                If e.Column Is Me.LengthColumn Then
                    e.DisplayText = length
                ElseIf e.Column Is Me.PrecisionColumn Then
                    e.DisplayText = precision
                ElseIf e.Column Is Me.ScaleColumn Then
                    e.DisplayText = scale
                ElseIf e.Column Is Me.CodePageColumn Then
                    e.DisplayText = codePage
                End If


            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub GridView1_CustomDrawCell(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles GridView1.CustomDrawCell
        Dim iswarning As Boolean
        Try
            ' The error for name and expression cells is computed on every paint. CalcViewInfo
            ' then recalculates the cell's view info, so the icon and fill are laid out before the
            ' grid draws the cell.
            If e.Column Is Me.ExpressionColumn OrElse e.Column Is NameColumn Then
                Dim errCtrlInfo As BaseEditViewInfo = CType(e.Cell, DevExpress.XtraGrid.Views.Grid.ViewInfo.GridCellInfo).ViewInfo
                Dim _error As String = GetError(e.CellValue, e.RowHandle, e.Column, iswarning)
                SetCellError(errCtrlInfo, _error, iswarning)
                errCtrlInfo.CalcViewInfo(e.Graphics)
            End If
        Catch

        End Try
    End Sub
    Public Sub LogDebug(ByVal s As String)
    End Sub
#End Region


    Private Sub GridView1_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles GridView1.CustomUnboundColumnData
        Try
            ' The unbound column shows each row's zero-based position in the underlying list.
            ' Values set into it are ignored.
            If e.IsGetData Then
                e.Value = e.ListSourceRowIndex
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub GridView1_ShownEditor(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridView1.ShownEditor
        Dim isWarning As Boolean
        Try
            ' When a cell editor opens, it gets the same message that GetError gives for painting.
            ' An empty message clears any earlier column error.
            Dim err = GetError(Me.GridView1.GetFocusedValue, Me.GridView1.FocusedRowHandle, Me.GridView1.FocusedColumn, isWarning)
            If err = String.Empty Then
                Me.GridView1.SetColumnError(Me.GridView1.FocusedColumn, "")
            Else
                If isWarning Then
                    Me.GridView1.SetColumnError(Me.GridView1.FocusedColumn, err, ErrorType.Warning)
                Else
                    Me.GridView1.SetColumnError(Me.GridView1.FocusedColumn, err)
                End If
            End If

        Catch ex As Exception


        End Try
    End Sub

    Private Sub GridView1_CustomRowCellEdit(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.CustomRowCellEditEventArgs) Handles GridView1.CustomRowCellEdit
        Try
            ' Cell editors are changed per row only in AssignVariable mode; other modes use the
            ' column defaults.
            If Me.ExpressionMode <> ExpressionMode.AssignVariable Then Return
            Dim row As ExpressionColumn = Me.GetRowData(e.RowHandle)
            If Not row Is Nothing Then
                If e.Column Is Me.NameColumn Then
                    ' Set and replace actions get the lookup for picking a variable name. Other
                    ' actions, such as ExecuteFunction, get Nothing, so the grid falls back to the
                    ' column's default editor.
                    Select Case CType(row.ColumnAction, enumExpressionTaskAction)
                        Case enumExpressionTaskAction.SetVarFromDirectValue,
                            enumExpressionTaskAction.SetVarFromExpression,
                            enumExpressionTaskAction.ReplacePlaceholder,
                            enumExpressionTaskAction.SetVarFromValueAndPlaceholder
                            e.RepositoryItem = Me.RepositoryItemLookUpEditDataTypeOrNames
                        Case Else
                            e.RepositoryItem = Nothing
                    End Select
                ElseIf e.Column Is Me.ExpressionColumn Then
                    If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, row) Then
                        e.RepositoryItem = Me.RepositoryItemButtonEditExpresion
                    Else

                        ' Direct values are edited with an editor that fits the row's data type.
                        ' Booleans get a check box, timestamps get a date editor with time editing
                        ' enabled, and all integer and floating types get the calculator. Any
                        ' other type gets the expression button edit.
                        Select Case row.DataType
                            Case Enums.DataTypeEnum.adBoolean
                                e.RepositoryItem = RepositoryItemCheckEdit1
                            Case Enums.DataTypeEnum.adDBTimeStamp
                                RepositoryItemDateEdit1.VistaEditTime = DefaultBoolean.True
                                e.RepositoryItem = RepositoryItemDateEdit1
                            Case Enums.DataTypeEnum.adSmallInt, Enums.DataTypeEnum.adInteger, Enums.DataTypeEnum.adTinyInt, Enums.DataTypeEnum.adUnsignedTinyInt,
                                Enums.DataTypeEnum.adUnsignedInt, Enums.DataTypeEnum.adBigInt, Enums.DataTypeEnum.adUnsignedBigInt
                                e.RepositoryItem = RepositoryItemCalcEdit1
                            Case Enums.DataTypeEnum.adSingle, Enums.DataTypeEnum.adDouble, Enums.DataTypeEnum.adDecimal, Enums.DataTypeEnum.adNumeric
                                e.RepositoryItem = RepositoryItemCalcEdit1
                            Case Else
                                e.RepositoryItem = RepositoryItemButtonEditExpresion
                        End Select
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try


    End Sub
    Private Sub GridView1_FocusedRowChanged(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs) Handles GridView1.FocusedRowChanged
        Try
            ' Exceptions from refreshing the buttons are ignored so that focus changes are never
            ' interrupted.
            Me.RefreshCommandButtons()
        Catch
        End Try
    End Sub
    Private Sub GridView1_InitNewRow(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.InitNewRowEventArgs) Handles GridView1.InitNewRow
        Try
            Dim row As ExpressionColumn = Me.GetRowData(e.RowHandle)
            ' Existing sort orders are readjusted before the new row's SortOrder is taken from the
            ' grid's data row count. Doing it in this order places the new row after the others.
            ReAdjustSortOrder()
            row.SortOrder = Me.GridView1.DataRowCount
            ' Rows added in AssignInputColumn or Advanced mode are marked as output. In
            ' AssignVariable mode the row is stamped with that mode. Other modes leave the row as
            ' it was created.
            Select Case Me.ExpressionMode
                Case ExpressionMode.AssignInputColumn, ExpressionMode.Advanced
                    row.IsOutput = True
                Case ExpressionMode.AssignVariable
                    row.ExpressionMode = ExpressionMode.AssignVariable
            End Select
        Catch
        End Try
    End Sub

End Class
