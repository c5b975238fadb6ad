' Runs an editor dialog in which an expression, or plain text in simple mode, is written, checked
' and test-run against the parent control. LoadUI must run before the form is used: it picks
' simple or full mode, loads the syntax definition and function list once per form instance, and
' clones the current column. Validation and testing copy the editor text onto that clone and hand
' it, with the input lists, to the parent's TestExpression; they then fill the input grid and
' report through SetMessage. While _loading is set, the editor and most toolbar handlers do
' nothing. The toolbar and context menu follow the editor's undo, redo, copy and paste state.
Imports ZENMEFEN.ExpressionEngine
Imports DevExpress.XtraEditors
Imports System.ComponentModel

Imports Alsing.Windows.Forms
Imports Alsing.Windows.Forms.Document
Imports Alsing.SourceCode

Public Class ExpressionEditor
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Set only for the duration of LoadUI, so that loading text into the editor does not mark the
    ''' dialog dirty or refresh the toolbar part-way through setup.
    ''' </summary>
    Private _loading As Boolean
    Private _inColList As List(Of ExpressionFieldInfo)
    Private _inVarList As List(Of ExpressionFieldInfo)
    Private _inConnList As List(Of ExpressionFieldInfo)
    ''' <summary>
    ''' Set to True by each text change made outside loading, and cleared only by TestExpression,
    ''' not by validation.
    ''' </summary>
    Property IsDirty As Boolean
    Public SimpleMode As Boolean

    ''' <summary>
    ''' After the first full-mode load, this flag stops the syntax file from being loaded again; the
    ''' last argument to LoadSyntaxBox is its negation.
    ''' </summary>
    Private flagSyntaxFileLoaded As Boolean
    Private flagFunctionsLoaded As Boolean
    ''' <summary>
    ''' Holds the parser's syntax definition while simple mode has switched highlighting off, so
    ''' that the next full-mode load can restore it.
    ''' </summary>
    Private _syntaxDef As SyntaxDefinition
    Private Property DisableExpressionTesting As Boolean
    Private _allColumns As List(Of ExpressionColumn)
    ''' <summary>
    ''' Validation and testing write the expression into this copy, so CurrentExpressionColumn
    ''' itself is not changed by Validate or Test.
    ''' </summary>
    Private cloneOutCol As ExpressionColumn
    Private _parent As AdvancedExpressionControl
    ''' <summary>
    ''' A new instance is created for each test run; its OnProgress event drives the progress bar,
    ''' and its Cancel flag is set by the cancel button.
    ''' </summary>
    Private WithEvents testArg As TestingArg

    Public CurrentExpressionColumn As ExpressionColumn
    Private prevSelLength As Integer
    ''' <summary>
    ''' The progress bar is redrawn only every updateIncr iterations; TestExpression recomputes the
    ''' value for each run.
    ''' </summary>
    Private updateIncr As Long = 1000


    Public Sub LoadUI(ByVal parent As AdvancedExpressionControl, ByVal allColumns As List(Of ExpressionColumn), ByVal curExpCol As ExpressionColumn, _
                      ByVal varList As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal connList As Microsoft.SqlServer.Dts.Runtime.Connections, _
                      ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVars As List(Of ExpressionFieldInfo), ByVal inConns As List(Of ExpressionFieldInfo))

        Me._loading = True

        Try

            Me._parent = parent
            Me._allColumns = allColumns
            Me.DisableExpressionTesting = curExpCol IsNot Nothing AndAlso curExpCol.DisableExpressionTest

            Me.iterationCount.Value = 1
            Me.GridControl1.DataSource = Nothing

            Me.lblMsg.Visible = False
            Me.txtResult.Text = ""

            If Me.SimpleMode Then

                Me.pnlTest.Visible = True

                Me.Text = "Text Editor"

                'simple mode
                Me.SplitContainerControl2.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1

                Me.cmdValidate.Enabled = False
                Me.cmdTest.Enabled = True

                Me.XtraTabControl1.TabPages.Item(1).PageVisible = False
                Me.XtraTabControl1.TabPages.Item(0).Text = "Variables"

                ' The parser's current definition is saved and then replaced with Nothing, so the
                ' text appears without highlighting. The typed local makes Init bind to the
                ' overload that takes a SyntaxDefinition.
                If Not curExpCol Is Nothing Then
                    If Not Me.txtExpr.Document.Parser.SyntaxDefinition Is Nothing Then
                        Me._syntaxDef = Me.txtExpr.Document.Parser.SyntaxDefinition
                    End If
                    Dim nullSyntDef As SyntaxDefinition = Nothing
                    Me.txtExpr.Document.Parser.Init(nullSyntDef)
                    ControlsHelper.LoadSyntaxBox(curExpCol.Expression, Me.txtExpr, "", True, False)
                End If
            Else

                Me.Text = "Expression Editor"

                Me.XtraTabControl1.TabPages(0).Text = "Columns/Variables"
                Me.XtraTabControl1.TabPages.Item(1).PageVisible = True

                Me.SplitContainerControl2.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Both

                Me.cmdValidate.Enabled = True
                Me.cmdTest.Enabled = True

                If Not curExpCol Is Nothing Then
                    ' This restores the definition saved by an earlier simple-mode load before the
                    ' text is reloaded; the saved copy is cleared afterwards.
                    If Me.flagSyntaxFileLoaded = True AndAlso Not Me._syntaxDef Is Nothing Then
                        Me.txtExpr.Document.Parser.Init(Me._syntaxDef)
                    End If
                    ControlsHelper.LoadSyntaxBox(curExpCol.Expression, Me.txtExpr, "ZENMEFEN.TaskFactory.TFExp.syn", True, Not Me.flagSyntaxFileLoaded)
                    Me._syntaxDef = Nothing
                    Me.flagSyntaxFileLoaded = True
                    Me.txtExpr.BracketBackColor = Color.FromArgb(192, 255, 192)
                End If
            End If

            Me._inColList = inColList
            Me._inVarList = inVars
            Me._inConnList = inConns

            Me.CurrentExpressionColumn = curExpCol


            If Not curExpCol Is Nothing Then
                ' The clone is made afresh on each load with a column, so edits from an earlier
                ' session do not carry over.
                Me.cloneOutCol = CType(Me.CurrentExpressionColumn.Clone(), ExpressionColumn)
            End If

            ' Runs once per form instance and only in full mode. Aggregator mode passes
            ' lookUnbounded=True, and ExpressionTask mode passes isConfigurable=False.
            If Not Me.flagFunctionsLoaded AndAlso Not Me.SimpleMode = True Then
                Dim lookUnbounded As Boolean = (Me._parent.ExpressionMode = ExpressionMode.Aggregator)
                Dim isConfigurable As Boolean = Not (Me._parent.ExpressionMode = ExpressionMode.ExpressionTask)
                FunctionBrowser1.LoadUI(lookUnbounded, isConfigurable)
                Me.flagFunctionsLoaded = True
            End If

            Me.lblMsg.Text = ""
            Me.lblResult.Text = ""
            Me.txtResult.Text = ""
            Me.cmdTest.Enabled = Not Me.DisableExpressionTesting

            Me.ColumnBrowser1.LoadUI(Me._inColList, varList, connList)

            If Not curExpCol Is Nothing Then
                ' This produces, for example, "DataType=DT_WSTR, Length=50, Prec/Scale=(0,0),
                ' CodePage=0".
                Me.lblResult.Text = "DataType=" & CurrentExpressionColumn.DataType.ToString & ", Length=" & CurrentExpressionColumn.Length & _
                                   ", Prec/Scale=(" & CurrentExpressionColumn.Precision & "," & CurrentExpressionColumn.Scale & "), CodePage=" & CurrentExpressionColumn.CodePage
            End If

        Finally
            ' Resetting in Finally keeps the editor handlers from staying silenced if setup
            ' throws. LoadToolbar after the Try runs only when no exception escaped.
            Me._loading = False
        End Try

        Me.LoadToolbar()
    End Sub

    ''' <summary>
    ''' Hides every button, then shows only the six editing buttons without separators. It then
    ''' syncs their enabled state with the editor.
    ''' </summary>
    Public Sub LoadToolbar()
        Me.CommonToolbar1.HideAllButtons()

        Me.CommonToolbar1.ShowCut = True
        Me.CommonToolbar1.ShowCopy = True
        Me.CommonToolbar1.ShowPaste = True
        Me.CommonToolbar1.ShowDelete = True
        Me.CommonToolbar1.ShowUndo = True
        Me.CommonToolbar1.ShowRedo = True

        Me.CommonToolbar1.ToolStripSep1.Visible = False
        Me.CommonToolbar1.ToolStripSep2.Visible = False
        Me.CommonToolbar1.ToolStripSep3.Visible = False

        Me.RefreshToolbar()
    End Sub

    Public Property Expression() As String
        Get
            Return Me.txtExpr.Document.Text
        End Get
        Set(ByVal value As String)
            ' Line endings are normalised in two steps: CRLF is first collapsed to LF, then each
            ' LF is expanded to CRLF. So "a\r\nb\nc" becomes "a\r\nb\r\nc". Expanding alone would
            ' turn an existing CRLF into CR CR LF.
            Me.txtExpr.Document.Text = value.Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Lf, ControlChars.CrLf)
        End Set
    End Property

    Private Sub cmdValidate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Try

            ' Shows the input-values tab, which ValidateAndPopulateGrid fills on success.
            Me.XtraTabControl2.SelectedTabPageIndex = 1

            Me.ValidateAndPopulateGrid()

        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Validation is a TestExpression call on the parent with no TestingArg. res is read afterwards
    ''' as the success flag, and the returned object is shown as the error text on failure.
    ''' </summary>
    Public Sub ValidateAndPopulateGrid()
        If Me.cloneOutCol Is Nothing Then
            ' Creates the clone if LoadUI ran without a column to copy.
            Me.cloneOutCol = CType(Me.CurrentExpressionColumn.Clone(), ExpressionColumn)
        End If
        Me.cloneOutCol.Expression = Me.Expression


        Dim res As Boolean
        Dim msg As Object
        msg = Me._parent.TestExpression(False, Me.cloneOutCol, Me._allColumns, _inColList, _inVarList, _inConnList, res, Nothing)

        If res = True Then
            Me.PopulateInputGrid(Me.cloneOutCol)
            Me.SetMessage("<color=darkgreen>Expression parsed and validated successfully!!!</color>", "")
        Else
            Me.SetMessage("<color=red>Validation failed</color>", Convert.ToString(msg))
        End If

    End Sub

    ''' <summary>
    ''' errMsg decides the colour of the result box and, when present, is shown in it; the label
    ''' shows msg as HTML with colour tags.
    ''' </summary>
    Public Sub SetMessage(ByVal msg As String, ByVal errMsg As String)
        ' When errMsg is empty, the existing result text is left in place and only its colour is
        ' reset to black.
        Me.lblMsg.Visible = True
        Me.lblMsg.AllowHtmlString = True
        Me.lblMsg.Text = msg
        If String.IsNullOrEmpty(errMsg) Then
            Me.txtResult.ForeColor = Color.Black
        Else
            Me.txtResult.Text = errMsg
            Me.txtResult.ForeColor = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' A double-click inserts the node text exactly as displayed; unlike dragging, it does not pass
    ''' through GetNodeText.
    ''' </summary>
    Private Sub Browser_DoubleClickNode(ByVal sender As Object, ByVal e As NodeClickArgs) Handles ColumnBrowser1.DoubleClickNode, FunctionBrowser1.DoubleClickNode
        Try
            Me.InsertText(e.Node.Text)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub InsertText(ByVal s As String)
        ' Assigning the selection's text puts s in place of any selected text, or at the caret
        ' when nothing is selected.
        Me.txtExpr.Selection.Text = s
    End Sub

    ''' <summary>
    ''' Lists the used columns first, then the used variables. A variable with no test value gets
    ''' the one from GetTestValue, which changes the field info object held by ExpressionInfo
    ''' itself. With 2 columns and 1 variable, the tab reads "Test Input Values (3)".
    ''' </summary>
    Public Sub PopulateInputGrid(ByVal outCol As ExpressionColumn)

        Dim inputs As New List(Of ExpressionFieldInfo)
        For Each info As ExpressionFieldInfo In outCol.ExpressionInfo.UsedColumns
            inputs.Add(info)
        Next

        If Not outCol.ExpressionInfo.UsedVariables Is Nothing Then
            For Each xVar As ExpressionFieldInfo In outCol.ExpressionInfo.UsedVariables
                If xVar.TestValue_IsNull Then
                    xVar.TestValue = xVar.GetTestValue
                End If
                inputs.Add(xVar)
            Next
        End If

        If Not inputs Is Nothing Then
            Me.XtraTabControl2.TabPages.Item(1).Text = "Test Input Values (" & inputs.Count & ")"
        End If
        Me.GridControl1.DataSource = inputs
    End Sub

    Private Sub cmdTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        Try
            Me.TestExpression()
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each run gets a fresh TestingArg sized from the iteration box, and the parent's
    ''' TestExpression runs the clone with it. The outcome then goes to the result box, the input
    ''' grid and the message label.
    ''' </summary>
    Public Sub TestExpression()

        Try

            Me.testArg = New TestingArg
            Me.testArg.IterationCount = CLng(Me.iterationCount.Value)
            Me.ProgressBar1.Maximum = CInt(Me.iterationCount.Value)
            ' Dividing a Long with / gives a Double, and CInt then rounds it to the nearest even
            ' integer. So 5000 iterations give 5, 500 iterations give 0 (no progress updates), and
            ' 600 give 1 (an update on every iteration).
            updateIncr = CInt(Me.testArg.IterationCount / 1000)

            Me.XtraTabControl2.SelectedTabPageIndex = 0

            If Me.cloneOutCol Is Nothing Then
                Me.cloneOutCol = CType(Me.CurrentExpressionColumn.Clone(), ExpressionColumn)
            End If
            Me.cloneOutCol.Expression = Me.Expression

            Me.cmdCancelTest.Visible = True
            Me.ProgressBar1.Visible = True
            ' Lets the cancel button and progress bar paint before the test occupies the UI
            ' thread.
            Application.DoEvents()

            ' Carries the original column's test value onto the clone. This assumes the clone's
            ' ExpressionInfo is not Nothing.
            If Not Me.CurrentExpressionColumn.ExpressionInfo Is Nothing AndAlso Not Me.CurrentExpressionColumn.ExpressionInfo.TestValue Is Nothing Then
                Me.cloneOutCol.ExpressionInfo.TestValue = Me.CurrentExpressionColumn.ExpressionInfo.TestValue
            End If

            Dim res As Boolean
            Dim msg As Object
            msg = Me._parent.TestExpression(False, Me.cloneOutCol, Me._allColumns, _inColList, _inVarList, _inConnList, res, Me.testArg)

            If Not msg Is Nothing Then
                Me.txtResult.Text = msg.ToString
            End If

            Dim ts As TimeSpan
            ' The elapsed time comes from the start and end times recorded on the TestingArg
            ' during the run.
            ts = Me.testArg.TestEnd - Me.testArg.TestStart

            ' Cleared after every run, whether or not the test succeeded.
            Me.IsDirty = False

            If res = True Then
                Me.PopulateInputGrid(Me.cloneOutCol)
            End If

            ' Success needs both res and a result text that does not begin with "Test Failed".
            ' Either failure shows the result text in red.
            If res = True AndAlso Me.txtResult.Text.StartsWith("Test Failed") = False Then
                ' The message reports testArg.CurrentCount rather than the requested count, and
                ' rounds the seconds to three places, so 1.23456 is shown as 1.235.
                Me.SetMessage(String.Format("<color=darkgreen>Expression test successful... [{0} iteration(s) in {1} seconds]</color>", EngineHelper.FormatNumber(Me.testArg.CurrentCount, 0, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), Math.Round(ts.TotalSeconds, 3)), "")
            Else
                Me.SetMessage("<color=red>Test failed!!!</color>", Me.txtResult.Text)
            End If

            Me.lblResult.Visible = True

        Finally
            ' These are hidden even when the test throws. The exception then reaches
            ' cmdTest_Click, which shows it.
            Me.ProgressBar1.Visible = False
            Me.cmdCancelTest.Visible = False
        End Try

    End Sub


    Private Sub txtExpr_SelectionChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpr.SelectionChange
        Try
            If Me._loading Then
                Exit Sub
            End If

            Dim selLen As Integer = Me.txtExpr.Selection.SelLength
            ' The toolbar is refreshed only when the selection length changes. A change from 0 to
            ' -1 counts as no change, so plain caret moves do not trigger refreshes.
            If Me.prevSelLength = selLen OrElse (Me.prevSelLength = 0 AndAlso selLen = -1) Then
                Exit Sub
            End If
            Me.prevSelLength = selLen
            Me.RefreshToolbar()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtExpr_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpr.TextChanged
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.IsDirty = True
            Me.RefreshToolbar()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Gives the text a dragged node drops into the editor. In ExpressionTask mode with a
    ''' placeholder action, "@", "[" and "]" are trimmed from both ends and the result is wrapped,
    ''' so "@[User::Name]" becomes "{{User::Name}}".
    ''' </summary>
    Private Function GetNodeText(ByVal nd As System.Windows.Forms.TreeNode) As String
        If Not Me.CurrentExpressionColumn Is Nothing AndAlso Me.CurrentExpressionColumn.ExpressionMode = ExpressionMode.ExpressionTask Then
            If Me.CurrentExpressionColumn.ColumnAction = enumExpressionTaskAction.ReplacePlaceholder OrElse Me.CurrentExpressionColumn.ColumnAction = enumExpressionTaskAction.SetVarFromValueAndPlaceholder Then
                Return "{{" & nd.Text.Trim("@[]".ToCharArray) & "}}"
            End If
        End If


        If Not nd.Parent Is Nothing AndAlso nd.Parent.Text.Contains("<ALL Operators>") AndAlso nd.Text.Contains("(") Then
            ' For nodes under "<ALL Operators>", keeps the text before the last "(" minus one
            ' character, trimmed. So "+ (Add)" gives "+".
            Return nd.Text.Substring(0, nd.Text.LastIndexOf("(") - 1).Trim
        Else
            Return nd.Text
        End If
    End Function

    Private Sub Tree_OnNodeDragStart(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles FunctionBrowser1.OnNodeDragStart, ColumnBrowser1.OnNodeDragStart
        Try
            Me.txtExpr.Selection.ClearSelection()
            Dim node As TreeNode = TryCast(e.Item, TreeNode)
            If node IsNot Nothing Then
                ' The drag carries the GetNodeText string, which the editor receives as a copy or
                ' a move.
                Me.DoDragDrop(GetNodeText(node), DragDropEffects.Copy Or DragDropEffects.Move)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Sub RefreshToolbar()
        ' Delete and Cut follow CanCopy, so they are enabled only when there is a selection that
        ' could be copied.
        Me.CommonToolbar1.ButtonUndo.Enabled = Me.txtExpr.CanUndo
        Me.CommonToolbar1.ButtonRedo.Enabled = Me.txtExpr.CanRedo
        Dim canCopy As Boolean = Me.txtExpr.CanCopy

        Me.CommonToolbar1.ButtonCopy.Enabled = canCopy
        Me.CommonToolbar1.ButtonDelete.Enabled = canCopy
        Me.CommonToolbar1.ButtonCut.Enabled = canCopy
        Me.CommonToolbar1.ButtonPaste.Enabled = Me.txtExpr.CanPaste

    End Sub

    Private Sub SyntaxDocument1_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyntaxDocument1.Change
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CommonToolbar1_OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnDeleteClick
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.txtExpr.Delete()
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommonToolbar1_OnCutClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCutClick
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.txtExpr.Cut()
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommonToolbar1_OnCopyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCopyClick
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.txtExpr.Copy()
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommonToolbar1_OnPasteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnPasteClick
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.txtExpr.Paste()
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommonToolbar1_OnRedoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnRedoClick
        Try
            If Me._loading Then
                Exit Sub
            End If
            Me.txtExpr.Redo()
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CommonToolbar1_OnUndoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnUndoClick
        Try
            ' Unlike the other toolbar handlers, Undo is not blocked while _loading is set.
            Me.txtExpr.Undo()
            Me.RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' Hiding instead of closing keeps the instance alive. Expression can still be read,
            ' and LoadUI can run again with the once-only flags kept.
            Me.DialogResult = DialogResult.OK
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the toolbar buttons' enabled state, so it is only as current as the last
    ''' RefreshToolbar call. Select All is always enabled.
    ''' </summary>
    Public Sub RefreshPopupMenuItems()
        Me.CutToolStripMenuItem.Enabled = CommonToolbar1.ButtonCut.Enabled
        Me.CopyToolStripMenuItem.Enabled = CommonToolbar1.ButtonCopy.Enabled
        Me.PasteToolStripMenuItem.Enabled = CommonToolbar1.ButtonPaste.Enabled
        Me.DeleteToolStripMenuItem.Enabled = CommonToolbar1.ButtonDelete.Enabled
        Me.SelectAllToolStripMenuItem.Enabled = True
    End Sub

    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            ' The clicked item is matched by Name to choose the editor action.
            Dim itemName As String = e.ClickedItem.Name
            If itemName = CutToolStripMenuItem.Name Then
                Me.txtExpr.Cut()
            ElseIf itemName = CopyToolStripMenuItem.Name Then
                Me.txtExpr.Copy()
            ElseIf itemName = PasteToolStripMenuItem.Name Then
                Me.txtExpr.Paste()
            ElseIf itemName = DeleteToolStripMenuItem.Name Then
                Me.txtExpr.Delete()
            ElseIf itemName = SelectAllToolStripMenuItem.Name Then
                Me.txtExpr.SelectAll()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        Try
            Me.RefreshPopupMenuItems()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub testArg_OnProgress(current As Long) Handles testArg.OnProgress
        Try
            ' Updates only on multiples of updateIncr. The DoEvents call lets a click on the
            ' cancel button be handled while the test is still running.
            If Me.updateIncr > 0 AndAlso current Mod Me.updateIncr = 0 Then
                Me.ProgressBar1.Value = CInt(current)
                Application.DoEvents()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles cmdCancelTest.Click
        Try
            ' Sets Cancel on the current run's TestingArg. The cancel button is visible only while
            ' TestExpression is running.
            If Not Me.testArg Is Nothing Then
                Me.testArg.Cancel = True
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
