' Runs a dialog where users write an expression in a syntax-highlighting editor, pick columns,
' variables and functions from browser panes, and check or run that expression through the parent
' control. LoadUI must be called before the form is shown; it sets simple or advanced mode, stores
' the inputs and takes a working copy of the column. Validation and testing both write the editor
' text into that copy, pass it to the parent's TestExpression, and then fill the input grid and
' status labels. Toolbar, popup menu and editor events share one refresh routine, and a flag set
' during LoadUI keeps them quiet while the form is being set up.
#Region "Imports"
Imports DevExpress.XtraGrid.Views.Base
Imports Alsing.SourceCode
Imports ZENMEFEN.ExpressionEngine
Imports Alsing.Windows.Forms
#End Region

''' ----------------------------------------------------------------------------
''' <summary>
''' This form is used to help users create formulas for derived column 
''' and conditonal splits
''' </summary>
''' ----------------------------------------------------------------------------
Public Class ExpressionEditor
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Class Members..."
    ''' <summary>
    ''' True only while LoadUI runs, inside its Try/Finally; the editor and toolbar handlers exit
    ''' early while it is set, so setup changes do not mark the form dirty or refresh buttons.
    ''' </summary>
    Private appModeInitialize As Boolean
    ''' <summary>
    ''' Input columns, variables and connections from the last LoadUI call; validation and testing
    ''' pass all three on to the parent unchanged.
    ''' </summary>
    Private inColumns As List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
    Private inVariables As List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
    Private inConnections As List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
    ''' <summary>
    ''' Set by the caller before LoadUI; when True, LoadUI builds a plain text editor with the test
    ''' panel, validate and test buttons and the second tab hidden.
    ''' </summary>
    Public SimpleMode As Boolean
    ''' <summary>
    ''' Starts False and becomes True after the first advanced-mode load, so later advanced loads
    ''' restore a saved syntax definition and pass False as LoadSyntaxBox's last argument.
    ''' </summary>
    Private firstTimeTextbox As Boolean
    ''' <summary>
    ''' Set after the function browser is loaded once in advanced mode, so later LoadUI calls on
    ''' this same form instance do not reload it.
    ''' </summary>
    Private bypassFuncLoad As Boolean
    Private _savedSyntaxDefinition As SyntaxDefinition
    ''' <summary>
    ''' Set by any text change outside initialisation and cleared after each test run.
    ''' </summary>
    Public Property IsDirty As Boolean
    ''' <summary>
    ''' Taken from the column's DisableExpressionTest when LoadUI runs; it disables the test button.
    ''' </summary>
    Private Property DisableExpressionTesting As Boolean
    Private _allColumns As List(Of ExpressionColumn)
    ''' <summary>
    ''' Working copy of CurrentExpressionColumn that validation and testing edit and send to the
    ''' parent, so the editor text is not written into CurrentExpressionColumn itself.
    ''' </summary>
    Private origCopy As ExpressionColumn
    Private _uiParent As AdvancedExpressionControl
    ''' <summary>
    ''' Declared WithEvents so that each new TestingArg made by TestExpression has its progress
    ''' events routed to testArg_OnProgress.
    ''' </summary>
    Private WithEvents testArg As ZENMEFEN.ExpressionEngine.TestingArg
    Public CurrentExpressionColumn As ExpressionColumn
    ''' <summary>
    ''' Selection length seen last, used to skip toolbar refreshes when the selection size has not
    ''' changed.
    ''' </summary>
    Private lastLength As Integer
    ''' <summary>
    ''' Progress step: the bar is updated only on counts that are multiples of this value, which
    ''' TestExpression sets from the iteration count.
    ''' </summary>
    Private ProgToPercent As Long = 1000
#End Region

    ''' <summary>
    ''' Prepares the form for one expression column; curExpCol may be Nothing, in which case the
    ''' editor text, working copy and type label are left as they are.
    ''' </summary>
    Public Sub LoadUI(ByVal parent As AdvancedExpressionControl, ByVal allColumns As List(Of ExpressionColumn), ByVal curExpCol As ExpressionColumn, ByVal varList As Microsoft.SqlServer.Dts.Runtime.Variables, ByVal connList As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVars As List(Of ExpressionFieldInfo), ByVal inConns As List(Of ExpressionFieldInfo))

        ' The Finally clears appModeInitialize even if setup throws, and LoadToolbar runs only
        ' after the flag is cleared, so its refresh is not skipped.
        Try
            ' First, set the processing flag to true...
            Me.appModeInitialize = True

            ' Save the settings...
            _uiParent = parent
            Me._allColumns = allColumns
            ' curExpCol may be Nothing here, as the later checks also allow.
            DisableExpressionTesting = curExpCol IsNot Nothing AndAlso curExpCol.DisableExpressionTest
            iterationCount.Value = 1

            ' Clear the columns in the grid
            Me.GridControl1.DataSource = Nothing
            lblMsg.Visible = False
            txtResult.Text = ""

            ' Set the UI...
            If Me.SimpleMode Then
                Me.Text = "Text Editor"
                Me.pnlTest.Visible = False
                Me.SplitContainerControl2.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Panel1
                cmdValidate.Enabled = False
                cmdTest.Enabled = False
                Me.XtraTabControl1.TabPages(1).PageVisible = False
                Me.XtraTabControl1.TabPages(0).Text = "Variables"
                If curExpCol IsNot Nothing Then
                    Select Case curExpCol.ExpressionType
                        Case ExpressionType.IfCondition
                            ' The language is picked from the column's expression type:
                            ' IfCondition and ResultOutput each get their own definition, and any
                            ' other type uses the derived-column one.
                            Me.txtExpr.Document.Parser.Language = "ZENMEFEN.TaskFactory.CE_ifcond.syn"
                        Case ExpressionType.ResultOutput
                            Me.txtExpr.Document.Parser.Language = "ZENMEFEN.TaskFactory.CE_resultout.syn"
                        Case Else
                            Me.txtExpr.Document.Parser.Language = "ZENMEFEN.TaskFactory.CE_derivedColumn.syn"
                    End Select

                    ' Keep the current highlighting definition before Init(Nothing) clears it for
                    ' plain-text editing. The advanced branch restores it on a later LoadUI call. A
                    ' second simple load finds none and keeps the one saved before.
                    If txtExpr.Document.Parser.SyntaxDefinition IsNot Nothing Then
                        _savedSyntaxDefinition = txtExpr.Document.Parser.SyntaxDefinition
                    End If
                    Dim sdef As Alsing.SourceCode.SyntaxDefinition = Nothing
                    ' Initialising the parser with Nothing removes highlighting, so simple mode
                    ' edits plain text.
                    txtExpr.Document.Parser.Init(sdef)

                    ' Now load the text box...
                    ControlsHelper.LoadSyntaxBox(curExpCol.Expression, txtExpr, "", True, False)
                End If

            Else
                pnlTest.Visible = True
                Me.Text = "Expression Editor"
                Me.XtraTabControl1.TabPages(0).Text = "Columns/Variables"
                Me.XtraTabControl1.TabPages(1).PageVisible = True
                Me.SplitContainerControl2.PanelVisibility = DevExpress.XtraEditors.SplitPanelVisibility.Both
                cmdValidate.Enabled = True
                cmdTest.Enabled = True
                If curExpCol IsNot Nothing Then
                    ' Is this the first time we load the text for this control?
                    If firstTimeTextbox AndAlso (_savedSyntaxDefinition IsNot Nothing) Then
                        ' No, set the saved syntax
                        txtExpr.Document.Parser.Init(_savedSyntaxDefinition)
                    End If
                    ' Advanced mode always loads the expression language; the saved definition is
                    ' cleared once used, so only a simple load that follows can store a new one.
                    ControlsHelper.LoadSyntaxBox(curExpCol.Expression, txtExpr, "ZENMEFEN.TaskFactory.TFExp.syn", True, Not firstTimeTextbox)
                    _savedSyntaxDefinition = Nothing
                    firstTimeTextbox = True
                    Me.txtExpr.BracketBackColor = Color.FromArgb(192, 255, 192)
                End If
            End If

            ' Save input params...
            inColumns = inColList
            inVariables = inVars
            inConnections = inConns
            CurrentExpressionColumn = curExpCol

            ' Save the column...
            If curExpCol IsNot Nothing Then
                ' A new working copy is taken on every load with a column, discarding any edits
                ' that the previous copy held.
                origCopy = CurrentExpressionColumn.Clone()
            End If

            ' Show the advanced (testing features)?
            If Not bypassFuncLoad AndAlso Not Me.SimpleMode Then
                ' The function browser shows advanced entries only in ExpressionsEnhanced mode and
                ' shows the filter in every mode except Simple.
                Dim showAdvanced As Boolean = (parent.ExpressionMode = ExpressionMode.ExpressionsEnhanced)

                Dim showFilter As Boolean = parent.ExpressionMode <> ExpressionMode.Simple

                Me.FunctionBrowser1.LoadUI(showAdvanced, showFilter)
                bypassFuncLoad = True
            End If

            Me.lblMsg.Text = ""
            Me.lblResult.Text = ""
            Me.txtResult.Text = ""


            ' Show/hide test button...
            cmdTest.Enabled = Not DisableExpressionTesting

            ' First, load the columns/variables...
            Me.ColumnBrowser1.LoadUI(inColumns, varList, connList)

            If curExpCol IsNot Nothing Then
                ' Shows the column's type metadata, for example "DataType=..., Length=50,
                ' Prec/Scale=(0,0), CodePage=1252".
                lblResult.Text = "DataType=" & CurrentExpressionColumn.DataType.ToString() & ", " & _
                "Length=" & CurrentExpressionColumn.Length & ", " & _
                "Prec/Scale=(" & CurrentExpressionColumn.Precision & "," & CurrentExpressionColumn.Scale & "), " & _
                "CodePage=" & CurrentExpressionColumn.CodePage
            End If
        Finally
            ' Done processing
            appModeInitialize = False
        End Try

        ' Load the Toolbar
        LoadToolbar()
    End Sub

    ''' <summary>
    ''' Limits the shared toolbar to the six editing buttons and then sets each one's enabled state
    ''' from the editor.
    ''' </summary>
    Public Sub LoadToolbar()

        ' Hide all the buttons
        Me.CommonToolbar1.HideAllButtons()

        ' Show the buttons on the toolbar
        Me.CommonToolbar1.ShowCut = True
        Me.CommonToolbar1.ShowCopy = True
        Me.CommonToolbar1.ShowPaste = True
        Me.CommonToolbar1.ShowDelete = True
        Me.CommonToolbar1.ShowUndo = True
        Me.CommonToolbar1.ShowRedo = True

        ' Hide the separators
        Me.CommonToolbar1.ToolStripSep1.Visible = False
        Me.CommonToolbar1.ToolStripSep2.Visible = False
        Me.CommonToolbar1.ToolStripSep3.Visible = False

        ' Enable or disable all buttons
        Me.RefreshToolbar()
    End Sub

    ''' <summary>
    ''' Reading returns the editor text unchanged; writing normalises line breaks to CR LF.
    ''' </summary>
    Public Property Expression() As String
        Get
            Return txtExpr.Document.Text
        End Get
        Set(ByVal Value As String)
            ' CR LF is first reduced to LF and then every LF becomes CR LF, so "a\r\nb\nc" ends as
            ' "a\r\nb\r\nc" with no doubled CR; a lone CR is left as is.
            txtExpr.Document.Text = Value.Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Lf, ControlChars.CrLf)
        End Set
    End Property

    ' Validate expression
    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click
        Try
            ' Change tab
            Me.XtraTabControl2.SelectedTabPageIndex = 1

            ' Populate grid
            ValidateAndPopulateGrid()
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Validates without running: the parent is called with False and no TestingArg, and its return
    ''' value is shown as the error text when the expression is not valid.
    ''' </summary>
    Public Sub ValidateAndPopulateGrid()
        ' If this function was called externally, there may be no saved copy of the column yet
        If origCopy Is Nothing Then
            origCopy = CurrentExpressionColumn.Clone()
        End If
        origCopy.Expression = Expression
        Dim valid As Boolean
        Dim ex = _uiParent.TestExpression(False, origCopy, _allColumns, inColumns, inVariables, inConnections, valid, Nothing)
        If valid Then
            PopulateInputGrid(origCopy)
            SetMessage("<color=darkgreen>Expression parsed and validated successfully!!!</color>", "")
        Else
            SetMessage("<color=red>Validation failed</color>", Convert.ToString(ex))
        End If
    End Sub

    ''' <summary>
    ''' msg may hold the label's HTML colour tags, since AllowHtmlString is switched on before the
    ''' text is set.
    ''' </summary>
    Public Sub SetMessage(ByVal msg As String, ByVal errMsg As String)
        Me.lblMsg.Visible = True
        Me.lblMsg.AllowHtmlString = True
        Me.lblMsg.Text = msg
        ' errMsg decides the result box colour: red when present, black when empty. A present
        ' errMsg is also shown in the result box, while the message itself goes to lblMsg.
        If String.IsNullOrEmpty(errMsg) Then
            ' With no error the result box text is kept and only its colour is reset, so a result
            ' written just before stays visible in black.
            txtResult.ForeColor = Color.Black
        Else
            txtResult.Text = errMsg
            txtResult.ForeColor = Color.Red
        End If
    End Sub

    ''' <summary>
    ''' A double-click in either browser inserts the node's text exactly as shown, without the
    ''' rewriting that TransformNode applies to drag and drop.
    ''' </summary>
    Private Sub ColumnBrowser1_DoubleClickNode(ByVal sender As Object, ByVal node As NodeClickArgs) Handles ColumnBrowser1.DoubleClickNode, FunctionBrowser1.DoubleClickNode
        Try
            InsertText(node.Node.Text)
        Catch ex As Exception
        End Try
    End Sub

    ' Insert text
    Public Sub InsertText(ByVal s As String)
        ' Assigning to the selection replaces any selected text, or inserts at the caret when
        ' nothing is selected.
        txtExpr.Selection.Text = s
    End Sub

    ' Populate the input columns/variables grid
    Public Sub PopulateInputGrid(ByVal outCol As ExpressionColumn)
        ' create temp list to hold parameters
        Dim userParms As New List(Of ExpressionFieldInfo)

        ' Add columns to queue
        For Each col In outCol.ExpressionInfo.UsedColumns
            userParms.Add(col)
        Next

        ' Add variables to queue
        If outCol.ExpressionInfo.UsedVariables IsNot Nothing Then
            For Each var In outCol.ExpressionInfo.UsedVariables
                ' A variable with no test value gets its default from GetTestValue, so the grid
                ' shows a value the user can edit before testing.
                If var.TestValue_IsNull() Then
                    var.TestValue = var.GetTestValue()
                End If
                userParms.Add(var)
            Next
        End If

        If userParms IsNot Nothing Then
            ' For example, two used columns and one variable give the tab title "Test Input Values
            ' (3)".
            Me.XtraTabControl2.TabPages(1).Text = "Test Input Values (" + userParms.Count.ToString() + ")"
        End If

        Me.GridControl1.DataSource = userParms
    End Sub

    Private Sub cmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTest.Click
        Try
            Me.TestExpression()
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex, False, "Error", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the expression for the chosen number of iterations through the parent and reports the
    ''' result, timing and pass or fail status; exceptions reach the caller after the Finally hides
    ''' the progress controls.
    ''' </summary>
    Public Sub TestExpression()
        Dim valid As Boolean
        Try
            ' A new TestingArg per run resets the cancel flag and counters; because the field is
            ' WithEvents, progress events follow the new instance.
            testArg = New TestingArg()
            testArg.IterationCount = CLng(iterationCount.Value)
            ProgressBar1.Maximum = CInt(iterationCount.Value)
            ' For example, 5000 iterations give a step of 5; 500 or fewer give 0 after CInt
            ' rounding (0.5 rounds to even), which turns progress updates off.
            ProgToPercent = CInt(testArg.IterationCount / 1000)
            ' Change tab
            Me.XtraTabControl2.SelectedTabPageIndex = 0

            If origCopy Is Nothing Then
                origCopy = CurrentExpressionColumn.Clone()
            End If
            origCopy.Expression = Expression

            Me.cmdCancelTest.Visible = True
            Me.ProgressBar1.Visible = True
            ' Lets the cancel button and progress bar paint before the parent call blocks the UI
            ' thread.
            Application.DoEvents()

            ' Does the current parent have test data?  This stems from the advanced expression 
            ' control only...
            If CurrentExpressionColumn.ExpressionInfo IsNot Nothing AndAlso CurrentExpressionColumn.ExpressionInfo.TestValue IsNot Nothing Then
                ' Test data held by the current column's expression info is handed to the working
                ' copy before the run.
                origCopy.ExpressionInfo.TestValue = CurrentExpressionColumn.ExpressionInfo.TestValue
            End If

            ' Test the column...
            Dim delta As TimeSpan
            Dim res = _uiParent.TestExpression(False, origCopy, _allColumns, inColumns, inVariables, inConnections, valid, testArg)

            If res IsNot Nothing Then
                Me.txtResult.Text = res.ToString()
            End If

            ' Get the end time
            delta = testArg.TestEnd - testArg.TestStart
            IsDirty = False
            If valid Then
                PopulateInputGrid(origCopy)
            End If
            If valid Then

                ' A valid run still counts as failed when the result text begins with "Test
                ' Failed"; on success the message shows testArg.CurrentCount and the seconds
                ' rounded to three places.
                If Not txtResult.Text.StartsWith("Test Failed") Then
                    SetMessage(String.Format("<color=darkgreen>Expression test successful... [{0} iteration(s) in {1} seconds]</color>", EngineHelper.FormatNumber(testArg.CurrentCount, 0, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), Math.Round(delta.TotalSeconds, 3)), "")
                Else
                    SetMessage("<color=red>Test failed!!!</color>", txtResult.Text)
                End If
            Else
                    SetMessage("<color=red>Test failed!!!</color>", txtResult.Text)
            End If
            Me.lblResult.Visible = True

        Finally
            Me.ProgressBar1.Visible = False
            Me.cmdCancelTest.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the toolbar only when the selection length changes, so plain caret moves do not
    ''' refresh it.
    ''' </summary>
    Private Sub txtExpr_SelectionChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpr.SelectionChange
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            Dim selLen As Integer = txtExpr.Selection.SelLength
            ' A change from 0 to -1 counts as no change, and lastLength keeps 0.
            If (Me.lastLength = selLen) OrElse (Me.lastLength = 0 AndAlso selLen = -1) Then
                Return
            End If
            Me.lastLength = selLen

            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtExpr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpr.TextChanged
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            Me.IsDirty = True

            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the text dropped into the editor from a browser node.
    ''' </summary>
    Private Function TransformNode(ByVal node As TreeNode) As String
        If CurrentExpressionColumn IsNot Nothing Then
            If CurrentExpressionColumn.ExpressionMode = ExpressionMode.ResultOutput Then
                If CurrentExpressionColumn.ColumnAction = ResultOutputAction.Input OrElse CurrentExpressionColumn.ColumnAction = ResultOutputAction.Output Then
                    ' In ResultOutput mode with Input or Output action the name is wrapped as a
                    ' placeholder: "@[User::Total]" has the @, [ and ] trimmed from both ends and
                    ' becomes "{{User::Total}}".
                    Return "{{" + node.Text.Trim("@"c, "["c, "]"c) + "}}"
                End If
            End If
        End If
        If node.Parent IsNot Nothing Then
            If node.Parent.Text.Contains("<ALL Operators>") Then
                If node.Text.Contains("(") Then
                    ' Operator entries drop their description: for "+ (Add)" the last "(" is at
                    ' index 2, so the first character is kept and trimmed to "+"; text with no "("
                    ' is returned as is.
                    Return node.Text.Substring(0, node.Text.LastIndexOf("(") - 1).Trim()
                End If
            End If
        End If
        Return node.Text
    End Function

    Private Sub ColumnBrowser1_OnNodeDragStart(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles ColumnBrowser1.OnNodeDragStart, FunctionBrowser1.OnNodeDragStart
        Try
            txtExpr.Selection.ClearSelection()
            Dim node As TreeNode = TryCast(e.Item, TreeNode)
            If node IsNot Nothing Then
                ' The dragged data is the transformed text as a string, allowed as either a copy
                ' or a move.
                DoDragDrop(TransformNode(node), DragDropEffects.Copy Or DragDropEffects.Move)
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Toolbar Functions"
    ' Refresh toolbar
    Public Sub RefreshToolbar()

        ' Enable/disable undo's
        Me.CommonToolbar1.ButtonUndo.Enabled = txtExpr.CanUndo
        Me.CommonToolbar1.ButtonRedo.Enabled = txtExpr.CanRedo

        ' Enable/disable insert copy, cut, delete
        Dim canCopy As Boolean = txtExpr.CanCopy
        Me.CommonToolbar1.ButtonCopy.Enabled = canCopy
        Me.CommonToolbar1.ButtonDelete.Enabled = canCopy
        Me.CommonToolbar1.ButtonCut.Enabled = canCopy
        ' Paste is enabled from the editor's own check, independently of any selection.
        Me.CommonToolbar1.ButtonPaste.Enabled = txtExpr.CanPaste

    End Sub

    ' Set text change flag
    Private Sub SyntaxDocument1_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyntaxDocument1.Change
        ' Covers document changes that do not come through the editor events, such as text set
        ' through the Expression property after setup.
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ' Delete
    Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnDeleteClick
        ' Each toolbar action below ignores clicks during initialisation and refreshes the buttons
        ' afterwards, since the action changes selection, clipboard or history.
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            txtExpr.Delete()
            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ' Cut
    Private Sub OnCutClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCutClick
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            Me.txtExpr.Cut()
            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ' Copy
    Private Sub OnCopyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnCopyClick
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            txtExpr.Copy()
            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ' Paste
    Private Sub OnPasteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnPasteClick
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            txtExpr.Paste()
            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ' Redo
    Private Sub OnRedoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnRedoClick
        Try
            If Me.appModeInitialize Then
                Exit Sub
            End If

            txtExpr.Redo()
            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub

    ' Undo
    Private Sub OnUndoClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommonToolbar1.OnUndoClick
        ' Unlike the other toolbar actions, undo has no initialisation check.
        Try
            txtExpr.Undo()
            ' Refresh toolbar
            RefreshToolbar()
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' OK and Cancel hide the form rather than closing it, so the caller reads DialogResult and the
    ''' same instance, with its loaded browsers, can be loaded again later.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' deliver dialog result
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ' hide form
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' deliver dialog result
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ' hide form
            Me.Hide()
        Catch ex As Exception
        End Try
    End Sub

#Region "Popup Menu Functions"
    ''' <summary>
    ''' Copies the toolbar's enabled states, so it is only correct after RefreshToolbar has run for
    ''' the current selection; Select All is always enabled.
    ''' </summary>
    Public Sub RefreshPopupMenuItems()

        Me.CutToolStripMenuItem.Enabled = Me.CommonToolbar1.ButtonCut.Enabled
        Me.CopyToolStripMenuItem.Enabled = Me.CommonToolbar1.ButtonCopy.Enabled
        Me.PasteToolStripMenuItem.Enabled = Me.CommonToolbar1.ButtonPaste.Enabled
        Me.DeleteToolStripMenuItem.Enabled = Me.CommonToolbar1.ButtonDelete.Enabled

        Me.SelectAllToolStripMenuItem.Enabled = True

    End Sub

    ''' <summary>
    ''' Items are matched by control name; a click on an item that is not listed does nothing.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Try
            Select Case e.ClickedItem.Name
                Case Me.CutToolStripMenuItem.Name
                    txtExpr.Cut()
                Case Me.CopyToolStripMenuItem.Name
                    txtExpr.Copy()
                Case Me.PasteToolStripMenuItem.Name
                    txtExpr.Paste()
                Case Me.DeleteToolStripMenuItem.Name
                    txtExpr.Delete()
                Case Me.SelectAllToolStripMenuItem.Name
                    txtExpr.SelectAll()
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the menu each time it opens, so it matches the toolbar at that moment.
    ''' </summary>
    Private Sub ContextMenuStrip1_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening
        Try
            Me.RefreshPopupMenuItems()
        Catch ex As Exception
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Raised by the running test with the count reached; with a step of 5, counts 5, 10, 15 and so
    ''' on move the bar and pump messages.
    ''' </summary>
    Private Sub testArg_OnProgress(ByVal curCount As Long) Handles testArg.OnProgress
        Try
            ' If you have less than 500 rows, then don't do progress
            If ProgToPercent > 0 Then
                If curCount Mod ProgToPercent = 0 Then
                    ProgressBar1.Value = CInt(curCount)
                    ' Pumping messages here is what lets a click on the cancel button be handled
                    ' while the test is still running.
                    Application.DoEvents()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the cancel flag on the current run's TestingArg, which the test reads; with a step of 0
    ''' no messages are pumped during the run, so this click is not handled until the run ends.
    ''' </summary>
    Private Sub cmdCancelTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancelTest.Click
        Try
            If testArg IsNot Nothing Then
                testArg.Cancel = True
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
