' Loads the shared expression editor for whichever component or task mode it is opened in, then
' validates its expressions and handles dragging and the OK button. LoadUI stores the connections,
' variables, metadata and design-time component in fields, reloads input info, fills the function
' and column browsers and dispatches on ExpressionMode to one loader. Each loader sets the toolbar
' buttons, visible grid columns, tabs and error-handling combos, reading values from the
' component's custom properties. Binding the expression list happens in a Finally block, so the
' grid is bound even when a loader throws. ValidateAndCompileAll reloads input info before
' compiling, so it checks against the current upstream columns.
Imports System.ComponentModel
Imports DevExpress.XtraGrid.Views.Base
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Shared.Types.TypeConversion
Imports pwc100 = ZENMEFEN.TaskFactory.Shared.Constants.Pipeline

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

#Region " Events "

#End Region

#Region " Variables "

    Dim mPreviousTypeSelection As String = String.Empty
    Dim mPreviousText As String = String.Empty
    Dim mCancelClicked As Boolean = False

    Private _expressionColumnBindingList As New BindingList(Of ExpressionColumn)
    Private _currentOutputName As String = String.Empty
    Private DISABLE_CELL_COLOR As Color = Color.LightGray
#End Region

#Region " Load Expression Information "

    ''' <summary>
    ''' The fields are assigned before the Try because the per-mode loaders read mMetaData and the
    ''' browsers read mVariables and mConnections.
    ''' </summary>
    Public Sub LoadUI(ByVal connections As Connections, ByVal variables As Variables, ByVal th As TaskHost, ByVal metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, ByVal serviceProvider As IServiceProvider, ByVal designTimeComponent As Microsoft.SqlServer.Dts.Pipeline.Wrapper.CManagedComponentWrapper, ByVal expressionUIMode As ExpressionMode)
        Me.ExpressionMode = expressionUIMode
        mConnections = connections
        mVariables = variables
        mMetaData = metaData
        mServiceProvider = serviceProvider
        mDesignTimeComponent = designTimeComponent
        mTaskHost = th

        Try
            ' Must run before ColumnBrowser1.LoadUI, which is given the _inColList that this call
            ' fills.
            Me.PopulatesInputInfo()

            RepositoryItemLookUpEditAction.ShowHeader = False
            RepositoryItemLookUpEditAction.ShowFooter = False
            RepositoryItemLookUpEditDataTypeOrNames.ShowHeader = False
            RepositoryItemLookUpEditDataTypeOrNames.ShowFooter = False

            ' Aggregate functions are offered only in Aggregator mode, and only ExpressionTask
            ' mode loads the function browser with includeNonPath set to False.
            If EnableSimpleView = False Then
                Dim isForAggregate As Boolean = Me.ExpressionMode = ExpressionMode.Aggregator
                Dim includeNonPath As Boolean = Me.ExpressionMode <> ExpressionMode.ExpressionTask
                FunctionBrowser1.LoadUI(isForAggregate, includeNonPath)
                ColumnBrowser1.LoadUI(Me._inColList, Me.mVariables, Me.mConnections)
            End If

            ' Exactly one loader runs, and any mode not listed here falls through to
            ' LoadUI_Default.
            If Me.ExpressionMode = ExpressionMode.ConditionalSplit Then
                LoadUI_AdvConditionalSplit()
            ElseIf Me.ExpressionMode = ExpressionMode.ExpressionTask Then
                LoadUI_ExpressionTask()
            ElseIf Me.ExpressionMode = ExpressionMode.FilterRows Then
                LoadUI_FilterRows()
            ElseIf Me.ExpressionMode = ExpressionMode.DerivedColumn Then
                LoadUI_AdvDerivedCol()
            ElseIf Me.ExpressionMode = ExpressionMode.Aggregator Then
                LoadUI_Aggregator()
            Else
                LoadUI_Default()
            End If
        Finally
            ' If a loader throws, the list is still bound, but the exception propagates, so the
            ' refresh steps and the dirty-flag reset below are skipped.
            BindExpressionColumnsList()
        End Try

        Me.RefreshUsedColumns(True)
        Me.RefreshUI()
        ' Cleared after both refreshes so the control starts in an unmodified state once loading
        ' is done.
        mDirtyFlag = False

    End Sub
    ''' <summary>
    ''' Hiding everything first makes the visible set exactly the listed buttons, whatever an
    ''' earlier mode left showing.
    ''' </summary>
    Private Sub LoadUI_CommonToolbar()
        CommonToolbar1.HideAllButtons()
        CommonToolbar1.ButtonNew.Visible = True
        CommonToolbar1.ButtonCopy.Visible = True
        CommonToolbar1.ButtonCut.Visible = True
        CommonToolbar1.ButtonPaste.Visible = True
        CommonToolbar1.ButtonDelete.Visible = True
        CommonToolbar1.ButtonMoveUp.Visible = True
        CommonToolbar1.ButtonMoveDown.Visible = True
        CommonToolbar1.ButtonFontPlus.Visible = True
        CommonToolbar1.ButtonFontMinus.Visible = True
    End Sub

    ''' <summary>
    ''' Load UI for Derived Column Transform, Data Source
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadUI_Default()
        DisableAddNew = False
        ' LoadUI_Default is called directly only for modes other than the five handled ones, so
        ' the Advanced tab shows only when this is reached through LoadUI_AdvDerivedCol or
        ' LoadUI_Aggregator.
        xtraTabPageAdvanced.PageVisible = Me.ExpressionMode = ExpressionMode.Aggregator OrElse Me.ExpressionMode = ExpressionMode.DerivedColumn
        LoadDatatypeCombo()
        LoadActionCombo_Transform()
        HideDefaultOutputTextBox()
        GroupByColumn.Visible = False
        DeleteButton.Visible = False
        LoadExpressionTransformColumns()
    End Sub

    ''' <summary>
    ''' Load UIfor Filter Rows Component
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadUI_FilterRows()
        ' Filter rows get no new rows and a read-only name column, so only the existing filter
        ' expressions can be edited.
        DisableAddNew = True
        HideAllColumns()
        NameColumn.Visible = True
        ExpressionColumn.Visible = True

        NameColumn.OptionsColumn.AllowEdit = False

        CommonToolbar1.HideAllButtons()
        CommonToolbar1.ButtonFontPlus.Visible = True
        CommonToolbar1.ButtonFontMinus.Visible = True

        xtraTabPageAdvanced.PageVisible = False

        LoadFilterOutput()
        LoadUI_ErrorHandlingOptions()
    End Sub

    ''' <summary>
    ''' Load UI for Expression Task
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadUI_ExpressionTask()
        ' The toolbar is set first, and the Undo and Redo flags are switched off further down for
        ' this mode only.
        LoadUI_CommonToolbar()
        DisableAddNew = False

        LoadActionCombo_Task()
        LoadVariableCombo()

        HideAllColumns()

        ActionColumn.Visible = True
        NameColumn.Visible = True
        ExpressionColumn.Visible = True
        ActionColumn.Width = 170
        NameColumn.Width = 150
        ActionColumn.VisibleIndex = 0
        NameColumn.VisibleIndex = 1
        ExpressionColumn.VisibleIndex = 2
        ActionColumn.Caption = "Action"
        NameColumn.Caption = "Variable"
        ExpressionColumn.Caption = "Value/Expression"
        CommonToolbar1.ShowRedo = False
        CommonToolbar1.ShowUndo = False
        xtraTabPageAdvanced.PageVisible = False

        LoadExpressionTaskColumns()
    End Sub

    ''' <summary>
    ''' Runs the default setup first and then adds the toolbar and error-handling options on top of
    ''' it.
    ''' </summary>
    Private Sub LoadUI_AdvDerivedCol()
        LoadUI_Default()
        LoadUI_CommonToolbar()
        LoadUI_ErrorHandlingOptions()
        chkSortedInput.Visible = False
    End Sub

    ''' <summary>
    ''' Load UI for Aggregator Component
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadUI_Aggregator()
        LoadUI_Default()
        LoadUI_CommonToolbar()
        LoadUI_ErrorHandlingOptions()
        ' Must come after LoadUI_Default, which sets GroupByColumn to hidden.
        GroupByColumn.Visible = True
        chkSortedInput.Visible = True
        ' When the component has no IsSortedInput property, the checkbox keeps its designer state.
        Dim customSortedInputProp As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "IsSortedInput")
        If Not customSortedInputProp Is Nothing Then
            chkSortedInput.Checked = Convert.ToBoolean(customSortedInputProp.Value)
        End If
    End Sub

    Private Sub LoadUI_ErrorHandlingOptions()
        ' The truncation combo lists every enum value, while the error combo omits
        ' Redirect_Row_to_Error_Output by passing it as a key in the exclusion table.
        CommonMethods.LoadComboBoxWithEnum(cmbDataTruncateOptions, GetType(Enums.ErrorAndTruncationOption), "Truncation Option")
        Dim excludedValueList As New Hashtable
        excludedValueList.Add(Enums.ErrorAndTruncationOption.Redirect_Row_to_Error_Output, Nothing)
        CommonMethods.LoadComboBoxWithEnum(cmbErrorOptions, GetType(Enums.ErrorAndTruncationOption), "Error Option", excludedValueList)

        Dim customProp As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100
        customProp = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "IsSortedInput")
        customProp = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "TurncationOption")
        ' A missing truncation property shows as Not_Set rather than leaving the combo empty.
        If Not customProp Is Nothing Then
            cmbDataTruncateOptions.EditValue = CType(customProp.Value, Enums.ErrorAndTruncationOption)
        Else
            cmbDataTruncateOptions.EditValue = Enums.ErrorAndTruncationOption.Not_Set
        End If

        customProp = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "ErrorOption")
        If Not customProp Is Nothing Then
            cmbErrorOptions.EditValue = CType(customProp.Value, Enums.ErrorAndTruncationOption)
        Else
            cmbErrorOptions.EditValue = Enums.ErrorAndTruncationOption.Not_Set
        End If

        customProp = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "MaxWarnings")
        ' Without a MaxWarnings property the control shows 10, and without ErrorsToSkip it shows
        ' 0.
        If Not customProp Is Nothing Then
            upDownMaxWarnings.Value = Convert.ToDecimal(customProp.Value)
        Else
            upDownMaxWarnings.Value = 10
        End If

        customProp = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "ErrorsToSkip")
        If Not customProp Is Nothing Then
            upDownMaxErrorsToSkip.Value = Convert.ToDecimal(customProp.Value)
        Else
            upDownMaxErrorsToSkip.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' Load the UI for Advance Conditional Split Transform Component
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadUI_AdvConditionalSplit()
        LoadUI_CommonToolbar()
        LoadUI_ErrorHandlingOptions()
        DisableAddNew = False
        ShowDefaultOutputTextBox()

        HideAllColumns()

        NameColumn.Visible = True
        ExpressionColumn.Visible = True
        SendRowsMatchingOutputCheckbox.Visible = True
        xtraTabPageAdvanced.PageVisible = False
        LoadConditionalSplitOutputs()
        ' The checkbox mirrors the component's SendRowsToAllMatchingOutputs property.
        Dim customProp As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(mMetaData.CustomPropertyCollection, "SendRowsToAllMatchingOutputs")
        SendRowsMatchingOutputCheckbox.Checked = Convert.ToBoolean(customProp.Value)
    End Sub
    ''' <summary>
    ''' The space freed by the hidden label and textbox goes to the split container as 30 extra
    ''' pixels, and the Validate and Quick Test buttons move up to the OK button's row.
    ''' </summary>
    Private Sub HideDefaultOutputTextBox()
        DefaultOutputNameLabel.Visible = False
        DefaultOutputNameTextbox.Visible = False
        SplitContainerControl1.Height = SplitContainerControl1.Height + 30
        cmdValidate.Top = Me.OKButton.Top
        cmdQuickTest.Top = Me.OKButton.Top
        SendRowsMatchingOutputCheckbox.Visible = False

    End Sub
    ''' <summary>
    ''' The buttons sit 25 pixels above OK, and the split container is stretched so its bottom meets
    ''' cmdQuickTest.Top. For example, with Top 10, Height 300 and OK at 400, Quick Test goes to 375
    ''' and the height becomes 300 + (375 - 10 - 300) = 365.
    ''' </summary>
    Private Sub ShowDefaultOutputTextBox()
        DefaultOutputNameLabel.Visible = True
        DefaultOutputNameTextbox.Visible = True
        cmdValidate.Top = Me.OKButton.Top - 25
        cmdQuickTest.Top = Me.OKButton.Top - 25
        SplitContainerControl1.Height = SplitContainerControl1.Height + (cmdQuickTest.Top - SplitContainerControl1.Top - SplitContainerControl1.Height)
        ' The first output in the collection is treated as the default output whose name is shown.
        Dim defaultOutput As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100 = mMetaData.OutputCollection(0)
        DefaultOutputNameTextbox.Text = defaultOutput.Name
        SendRowsMatchingOutputCheckbox.Visible = True

    End Sub

    ''' <summary>
    ''' Loaders call this first and then show only the columns their mode needs.
    ''' </summary>
    Public Sub HideAllColumns()
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            col.Visible = False
        Next
    End Sub

#End Region

#Region " Compile Expression "

    ''' <summary>
    ''' Determine if the grid is valid
    ''' </summary>
    ''' <param name="sCompileMessage"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidateAndCompileAll(ByRef sCompileMessage As String, ByVal compile As Boolean, ByVal filterText As String, ByRef warningMsgs As String) As Boolean
        'Reset input variable info and force it to reload the data again so that we have the lastest data from upstream.
        PopulatesInputInfo()

        Dim currentPos As Integer
        Dim validExpressions As Boolean
        Dim sErrorItemName As Object = ""
        ' The whole list is still passed to the validator, while only the rows kept below are
        ' compiled.
        Dim dataSource As List(Of ExpressionColumn) = GetDataSourceAsList()

        ' Used flags are cleared before validating and rebuilt by RefreshUsedColumns at the end.
        ResetColVarUsedStatus()

        'Try compiling all expressions.
        Dim expressionColumns As New List(Of ExpressionColumn)

        For Each curColumn In dataSource
            If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, curColumn) Then
                expressionColumns.Add(curColumn)
            End If
        Next

        ' Returns True without touching the message arguments when no row holds an expression.
        If expressionColumns.Count = 0 Then
            'No expression columns, there is nothing to validate.
            Return True
        End If

        'Gather all invalid rows from the grid so that we can use this information to restore the row's check status once 
        'the compilation or validation is completed.
        Dim invalidRowPos As New List(Of Integer)
        ' Invalid row indexes are captured before validation changes row state, so those rows can
        ' be revisited afterwards.
        For index As Integer = 0 To GridView1.DataRowCount - 1
            If Not (Me.GetRowData(index)).IsValid Then
                invalidRowPos.Add(index)
            End If
        Next

        'don't validate constants
        validExpressions = ExpressionBaseUtil.ValidateExpressions(Me.ExpressionMode, dataSource, expressionColumns, True, compile, True, False, sErrorItemName, warningMsgs, sCompileMessage, Me._inColList, Me._inVarList, Me._inConnList, True, filterText, Nothing, Me.mConnections, True)

        ' A failed validation returns at once, skipping the focus cycling and the used-column
        ' refresh, and leaves sCompileMessage as the validator filled it.
        If validExpressions = False Then
            Return False
        Else
            validExpressions = True
            'Display compile success message.
            If String.IsNullOrEmpty(warningMsgs) = False Then
                ' Any warnings replace the compile message, so the caller shows the warnings
                ' instead.
                sCompileMessage = warningMsgs
            End If
        End If

        ' The focused row is saved so it can be restored after the loop below moves the focus.
        currentPos = GridView1.FocusedRowHandle
        For Each pos As Integer In invalidRowPos
            'Just move the focused row to invalid rows in order to trigger its row override HighPriorityExpression function so that 
            'the source will automatically update the row's status based on the error validty.
            GridView1.FocusedRowHandle = pos
        Next
        'Reset currentRow back to position on which the checkbox was clicked.
        GridView1.FocusedRowHandle = currentPos
        ' Rebuilds the used flags that ResetColVarUsedStatus cleared at the start.
        RefreshUsedColumns(True)

        Return validExpressions
    End Function

#End Region

#Region " Treeview Events "
    ''' <summary>
    ''' Under the "&lt;ALL Operators&gt;" node, the text is cut one character before the last "("
    ''' and trimmed. For example, "Add (+)" has its last "(" at index 4, so Substring(0, 3) gives
    ''' "Add". Any other node returns its text unchanged.
    ''' </summary>
    Private Function GetNodeText(ByVal nd As TreeNode) As String

        If Not nd.Parent Is Nothing AndAlso nd.Parent.Text.Contains("<ALL Operators>") Then
            If nd.Text.Contains("(") Then
                Return nd.Text.Substring(0, nd.Text.LastIndexOf("(") - 1).Trim
            Else
                Return nd.Text
            End If
        Else
            Return nd.Text
        End If

    End Function


#End Region

    ''' <summary>
    ''' Both browsers share this handler, and only TreeNode items start a drag. Any exception is
    ''' swallowed, so a failed drag does nothing.
    ''' </summary>
    Private Sub Tree_OnNodeDragStart(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles ColumnBrowser1.OnNodeDragStart, FunctionBrowser1.OnNodeDragStart
        Try
            Dim nd As TreeNode = TryCast(e.Item, TreeNode)
            If Not nd Is Nothing Then
                DoDragDrop(nd, DragDropEffects.Move Or DragDropEffects.Copy)
            End If
            Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' OnOKClicked is raised only when OnSaveUI returns OK. Exceptions are shown through the
    ''' message handler and are not propagated to the caller.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Try
            'Raise OK Clicked Event

            Me.DialogResult = Me.OnSaveUI

            If Me.DialogResult = DialogResult.OK Then
                RaiseEvent OnOKClicked(Me, e)
            End If

        Catch ex As Exception
            ErrorReporting.MessageHandler.ShowErrorMessage(ex)
        End Try
    End Sub

End Class
