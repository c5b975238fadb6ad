' Loads expression columns from a data flow component and its task host into a grid, validates and
' compiles them, and writes them back when the user confirms. Loading fills m_variableColumns from
' output columns, input columns and serialized variable columns through the AddToGrid overloads.
' LoadUI then binds that list to the grid after fixing sort order and, in dependency mode,
' variable data types. Saving runs through OnSaveUI: ValidateAndCompileAll and GetAllErrorsText
' gather errors and warnings, the user may cancel, and SaveUI hands the sorted grid list and the
' GetProperties option table to the engine's save routine. Because GetListFromGrid reads the
' grid's bound list, edits in the grid act on the same objects that loading created.
Imports ZENMEFEN.ExpressionEngine
Imports System.ComponentModel
Imports ZENMEFEN.ExpressionEngine.Enums
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shows the default output name box and the send-to-all-matching-outputs checkbox, lifts the
    ''' validate and quick-test buttons 25 pixels above OK, and fills the box with the first
    ''' output's name, so OutputCollection(0) must exist.
    ''' </summary>
    Private Sub ShowDefaultOutputControls()

        DefaultOutputNameLabel.Visible = True
        DefaultOutputNameTextbox.Visible = True
        cmdValidate.Top = OKButton.Top - 25
        cmdQuickTest.Top = OKButton.Top - 25
        ' Grows or shrinks the split container so its bottom meets the buttons' top: with Top 10,
        ' Height 300 and cmdQuickTest.Top 400, Height becomes 300 + (400 - 10 - 300) = 390.
        SplitContainerControl1.Height += (cmdQuickTest.Top - SplitContainerControl1.Top) - SplitContainerControl1.Height
        With m_dataFlowComponent.OutputCollection(0)
            DefaultOutputNameTextbox.Text = .Name
        End With
        SendRowsMatchingOutputCheckbox.Visible = True

    End Sub

    ''' <summary>
    ''' Only hides the grid columns; they stay in the collection and can be made visible again.
    ''' </summary>
    Public Sub HideAllColumns()

        For Each columnView As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            columnView.Visible = False
        Next


    End Sub

    ''' <summary>
    ''' Returns True at once when no column is a row expression, without calling the engine.
    ''' Otherwise ExpressionBaseUtil.ValidateExpressions receives both the full list and the
    ''' row-only list. sCompileMessage and warningMsgs are ByRef outputs, and on success any
    ''' warnings replace the compile message text.
    ''' </summary>
    Public Function ValidateAndCompileAll(ByRef sCompileMessage As String, ByVal compile As Boolean, ByVal filterText As String, ByRef warningMsgs As String) As Boolean

        ' Pushes pending grid edits into the columns and resets their used status before the lists
        ' are built, so validation sees current values.
        RefreshColumnDataWithPlaceHoldersWithCurrentGridValues()
        ResetColVarUsedStatus()

        Dim allExpressionColumns As List(Of ExpressionColumn) = GetListFromGrid()
        Dim rowExpressionColumns As New List(Of ExpressionColumn)

        For Each expressionColumn As ExpressionColumn In allExpressionColumns
            If ExpressionBaseUtil.IsRowExpression(ExpressionMode, expressionColumn) Then
                rowExpressionColumns.Add(expressionColumn)
            End If
        Next

        If rowExpressionColumns.Count = 0 Then
            Return True
        End If

        Dim invalidRowList As New List(Of Integer)

        ' Records rows whose IsValid flag is already False before the engine runs on this call.
        For rowNumber As Integer = 0 To GridView1.DataRowCount - 1
            Dim expressionColumn = GetRowData(rowNumber)

            If expressionColumn.IsValid = False Then
                invalidRowList.Add(rowNumber)
            End If
        Next

        Dim isValid As Boolean
        If Not ExpressionBaseUtil.ValidateExpressions(ExpressionMode, allExpressionColumns, rowExpressionColumns, True, compile, True, False, "", warningMsgs, sCompileMessage, m_package2, m_currentExpressionTask, m_connMgr, True, filterText, Nothing, m_contextInfo, True, False, False) Then
            isValid = False
        Else
            isValid = True

            If String.IsNullOrEmpty(warningMsgs) = False Then
                sCompileMessage = warningMsgs
            End If
        End If
        ' Each previously invalid row is focused in turn, then the original focused row is
        ' restored, so the visible focus ends where it started.
        Dim currentRow = GridView1.FocusedRowHandle
        For Each rowNumber As Integer In invalidRowList
            GridView1.FocusedRowHandle = rowNumber
        Next
        GridView1.FocusedRowHandle = currentRow
        RefreshUsedColumns(True)

        Return isValid

    End Function

    ''' <summary>
    ''' For children of a node whose text contains "&lt;ALL Operators&gt;", cuts the text before the
    ''' last "(" minus one more character and trims it. For example, "Add (+)" has "(" at index 4,
    ''' so Substring(0, 3) gives "Add". Other nodes return their text unchanged.
    ''' </summary>
    Private Function GetTextWithoutAbbreviation(ByVal node As TreeNode) As String

        If node.Parent IsNot Nothing Then
            If node.Parent.Text.Contains("<ALL Operators>") Then
                If node.Text.Contains("(") Then
                    Return node.Text.Substring(0, node.Text.LastIndexOf("(") - 1).Trim
                End If
            End If
        End If


        Return node.Text


    End Function

    ''' <summary>
    ''' Shared by both browsers. Starts a copy-or-move drag with the TreeNode itself as data,
    ''' ignores items that are not TreeNodes, and discards any exception so a failed drag does not
    ''' reach the form.
    ''' </summary>
    Private Sub ColumnBrowser1_OnNodeDragStart(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ColumnBrowser1.OnNodeDragStart, FunctionBrowser1.OnNodeDragStart

        Try
            Dim node As TreeNode = TryCast(e.Item, TreeNode)
            If node IsNot Nothing Then
                Dim result = Me.DoDragDrop(node, DragDropEffects.Copy Or DragDropEffects.Move)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' OnOKClicked is raised only when OnSaveUI returns OK, which happens only after SaveUI has
    ''' run. Any other outcome leaves the control open with Cancel.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Try
            Me.DialogResult = OnSaveUI()
            If DialogResult = DialogResult.OK Then
                RaiseEvent OnOKClicked(Me, e)
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Cancel when the user answers No or Cancel to the warning prompt; otherwise it saves
    ''' and returns OK. The error text shown takes per-row errors first, falls back to compile
    ''' messages, then to warnings. Sorted-input violations are appended when
    ''' m_noDefinitionalViolation is False.
    ''' </summary>
    Public Function OnSaveUI() As DialogResult

        Dim compileMessages As String = String.Empty
        Dim warningMsgs As String = String.Empty

        Try
            Dim isValid As Boolean = ValidateAndCompileAll(compileMessages, True, "", warningMsgs)

        Catch ex As Exception
            ' A validation exception is turned into a compile message, so the user still gets the
            ' prompt and may choose to save anyway.
            compileMessages = vbNewLine & "Compiler Error: " & ex.Message & vbNewLine
        End Try

        ' An empty grid yields "No expressions defined", so saving an empty grid always triggers
        ' the prompt.
        Dim allErrorsText As String = GetAllErrorsText()
        If (String.IsNullOrEmpty(allErrorsText)) Then
            allErrorsText = compileMessages
        End If
        If (String.IsNullOrEmpty(allErrorsText)) Then
            allErrorsText = warningMsgs
        End If
        Dim sortedErrMsg As String = String.Empty
        If m_noDefinitionalViolation = False Then
            If ExpressionBaseComponent.ValidateForSortedInputs(ExpressionMode, sortedErrMsg, GetListFromGrid(), m_dataFlowComponent) = False Then
                allErrorsText = allErrorsText & (vbNewLine + vbNewLine) & sortedErrMsg
                allErrorsText = allErrorsText.Trim
            End If
        End If

        Dim result As DialogResult = System.Windows.Forms.DialogResult.Yes
        ' The prompt appears when there is error text or a compile message. A Yes answer falls
        ' through to saving.
        If String.IsNullOrEmpty(allErrorsText) = False OrElse String.IsNullOrEmpty(compileMessages) = False Then
            result = MessageHandler.ShowMessage("Do you want to continue? One or more expression(s) could be either invalid or may have warnings (such as data truncation)." & vbNewLine & vbNewLine & allErrorsText, "Validation Alert", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, Nothing)
            If result = Windows.Forms.DialogResult.No OrElse result = Windows.Forms.DialogResult.Cancel Then
                Return DialogResult.Cancel
            End If
        End If


        ' At this time we know user is intending to save.
        SaveUI()
        Return System.Windows.Forms.DialogResult.OK

    End Function

    ''' <summary>
    ''' Reads the task host's "VariableColumns" property. When the property is absent,
    ''' m_variableColumns is left as it was. When it is present, the list is cleared and refilled,
    ''' and it stays empty if deserialization returns Nothing.
    ''' </summary>
    Public Sub LoadExpressionTaskColumns()

        Dim xmlString = SharedMethods.GetTaskPropertySafe(m_taskHost, "VariableColumns")

        If xmlString IsNot Nothing Then

            Dim variables = ExpressionBaseUtil.DeSerializeVariableColumnsFromXml(xmlString.ToString, ExpressionMode)
            m_variableColumns.Clear()

            If variables IsNot Nothing Then
                For Each expressionColumn As ExpressionColumn In variables
                    m_variableColumns.Add(expressionColumn)
                Next

            End If


        End If

    End Sub

    ''' <summary>
    ''' Order matters: outputs, then inputs, then serialized variables form the list order.
    ''' ApplySortOrderIfNeeded later numbers rows in that order when no column has a positive
    ''' SortOrder.
    ''' </summary>
    Private Sub PopulateGridWithExpressions()

        PopulateGridFromComponentOutputs()
        PopulateGridFromComponentInputs()
        PopulateGridFromModelObject()

    End Sub

    ''' <summary>
    ''' The attributes from the custom property collection will be used for the default output
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddMetaData()

        ' Presents the default output as a DT_BOOL row with zero length, precision, scale and code
        ' page, carrying the output's ID and custom properties. AddToGrid adds it only if those
        ' properties include FriendlyExpression and LastError.
        With m_dataFlowComponent.OutputCollection(0)
            Dim column As New ColumnInfo(.Name, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL, 0, 0, 0, 0, .ID, .CustomPropertyCollection)
            column.Description = .Description
            AddToGrid(column)
        End With

    End Sub

    Private Sub WriteStubOutput()
        ' Same stub row as AddMetaData, repeated for each output that is not an error output.
        For Each output As IDTSOutput100 In m_dataFlowComponent.OutputCollection
            If output.IsErrorOut = False Then
                Dim stubColumn As New ColumnInfo(output.Name, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL, 0, 0, 0, 0, output.ID, output.CustomPropertyCollection)
                AddToGrid(stubColumn)
            End If
        Next
    End Sub


    ''' <summary>
    ''' Load any inputs in the component
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateGridFromComponentInputs()


        ' Only the first input's columns are loaded.
        For Each columnInfo As IDTSInputColumn100 In m_dataFlowComponent.InputCollection(0).InputColumnCollection
            AddToGrid(New ColumnInfo(columnInfo))
        Next

    End Sub

    Private Sub PopulateGridFromComponentOutputs()

        For Each columnInfo As IDTSOutputColumn100 In m_dataFlowComponent.OutputCollection(0).OutputColumnCollection
            AddToGrid(New ColumnInfo(columnInfo))
        Next

    End Sub


    ''' <summary>
    ''' A Nothing result from deserialization simply adds nothing.
    ''' </summary>
    Private Sub PopulateGridFromModelObject()

        Try
            ' Exceptions are reported. Items added before a failure stay in the grid.
            Dim variables As List(Of ExpressionColumn) = ExpressionBaseUtil.DeSerializeVariableColumns(m_dataFlowComponent)
            If variables Is Nothing Then
                Exit Sub
            End If

            For Each variable As ExpressionColumn In variables
                AddToGrid(variable)
            Next


        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try


    End Sub

    ''' <summary>
    ''' In script mode the default output name and the send-to-all-matching-outputs flag are written
    ''' straight to the component before the engine save. m_isDirty is cleared only after
    ''' SaveExpressionColumns returns, so if it throws the flag stays set.
    ''' </summary>
    Private Sub SaveUI()

        Dim listItems As List(Of ExpressionColumn) = GetListFromGrid()
        If Me.ExpressionMode = Enums.ExpressionMode.ScriptExpression Then
            m_dataFlowComponent.OutputCollection(0).Name = DefaultOutputNameTextbox.Text
            SharedMethods.SetCustomPropertySafe("SendRowsToAllMatchingOutputs", Me.SendRowsMatchingOutputCheckbox.Checked, m_dataFlowComponent.CustomPropertyCollection, False)
        End If

        Dim properties As Hashtable = GetProperties()


        ExpressionBaseUtil.SaveExpressionColumns(m_taskHost, m_dataFlowComponent, m_savedColumns, listItems, ExpressionMode, m_package2, m_currentExpressionTask, m_connMgr, True, properties, m_contextInfo)

        m_isDirty = False

    End Sub
#Region " Read To UI "


    ''' <summary>
    ''' Keys depend on ExpressionMode: IsSortedInput only for row mode, truncation, error and
    ''' max-warning options for row and output modes, and SendRowsToAllMatchingOutputs for row and
    ''' script modes. ErrorsToSkip is always added. LegacyMode is added only when a component is
    ''' present and defaults to False.
    ''' </summary>
    Public Function GetProperties() As Hashtable

        Dim returnValue As New Hashtable
        If (Me.ExpressionMode = Enums.ExpressionMode.RowExpression) Then
            If (Me.ExpressionMode = Enums.ExpressionMode.RowExpression) Then

                returnValue.Add("IsSortedInput", chkSortedInput.Checked)

            End If
        End If

        If Me.ExpressionMode = ExpressionMode.RowExpression OrElse Me.ExpressionMode = ExpressionMode.OutputExpression Then
            returnValue.Add("TurncationOption", cmbDataTruncateOptions.EditValue)
            returnValue.Add("ErrorOption", cmbErrorOptions.EditValue)
            returnValue.Add("MaxWarnings", upDownMaxWarnings.Value)

        End If
        If Me.ExpressionMode = ExpressionMode.RowExpression OrElse Me.ExpressionMode = ExpressionMode.ScriptExpression Then
            returnValue.Add("SendRowsToAllMatchingOutputs", Me.SendRowsMatchingOutputCheckbox.Checked)
        End If

        returnValue.Add("ErrorsToSkip", upDownMaxErrorsToSkip.Value)

        If m_dataFlowComponent IsNot Nothing Then
            Dim legacyPropetyValue = SharedMethods.GetComponentPropertyValueSafe(m_dataFlowComponent, "LegacyMode", False)
            returnValue.Add("LegacyMode", legacyPropetyValue)
        End If

        Return returnValue


    End Function

    ''' <summary>
    ''' Stamps the current ExpressionMode onto every bound column, which changes the shared objects,
    ''' and returns a new list sorted by ExpressionBaseUtil.SortExpressionList. The bound list keeps
    ''' its own order. DataSource must already be the BindingList that LoadUI set.
    ''' </summary>
    Private Function GetListFromGrid() As List(Of ExpressionColumn)

        Dim allItems As BindingList(Of ExpressionColumn) = GridControl1.DataSource
        Dim returnList As New List(Of ExpressionColumn)

        For Each expressionColumn As ExpressionColumn In allItems
            expressionColumn.ExpressionMode = Me.ExpressionMode
            returnList.Add(expressionColumn)
        Next

        ExpressionBaseUtil.SortExpressionList(returnList)

        Return returnList

    End Function

    ''' <summary>
    ''' Builds one line per problem, counting rows from 1 in bound-list order. For example, a blank
    ''' name on the second item gives "ERROR: [At row 2] Please enter output column name." Names are
    ''' not checked in dependency mode. Errors are listed only for invalid columns with error text,
    ''' while warnings are listed whatever the validity.
    ''' </summary>
    Private Function GetAllErrorsText() As String

        Dim returnValue As String = String.Empty


        Dim allItems As BindingList(Of ExpressionColumn) = GridControl1.DataSource


        If allItems.Count = 0 Then

            Return "No expressions defined"

        Else

            Dim count As Integer

            For Each expressionColumn As ExpressionColumn In allItems

                count += 1

                If Not Me.ExpressionMode = Enums.ExpressionMode.DependencyExpression Then
                    If String.IsNullOrEmpty(expressionColumn.Name) OrElse expressionColumn.Name.Trim.Length = 0 Then
                        returnValue &= String.Format("ERROR: [At row {0}] Please enter output column name.{1}", count, Environment.NewLine)
                    End If
                End If

                If expressionColumn.IsValid = False Then
                    If String.IsNullOrEmpty(expressionColumn.ErrorText) = False Then
                        returnValue &= String.Format("ERROR: [{0}] {1}.{2}", expressionColumn.Name, expressionColumn.ErrorText, Environment.NewLine)
                    End If
                End If

                If String.IsNullOrEmpty(expressionColumn.WarningText) = False Then
                    returnValue &= String.Format("WARNING: [{0}] {1}.{2}", expressionColumn.Name, expressionColumn.WarningText, Environment.NewLine)
                End If

            Next

            Return returnValue

        End If


    End Function

#End Region
#Region " Add Entry To UI "

    ''' <summary>
    ''' Adds an already built column with no filtering.
    ''' </summary>
    Private Sub AddToGrid(ByVal expressionColumn As ExpressionColumn)
        m_variableColumns.Add(expressionColumn)
    End Sub


    ''' <summary>
    ''' Builds a column only when the custom properties include both FriendlyExpression and
    ''' LastError; any other column is skipped without notice. The hashtable serves only as a set of
    ''' property names.
    ''' </summary>
    Private Sub AddToGrid(ByVal columnInfo As ColumnInfo)

        If (columnInfo.CustomPropertyCollection.Count > 0) Then
            Dim existingExpressionColumn As New ExpressionColumn
            existingExpressionColumn.ExpressionMode = Me.ExpressionMode

            Dim propertyList As New Hashtable
            For Each property1 As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 In columnInfo.CustomPropertyCollection
                propertyList.Add(property1.Name, Nothing)
            Next

            If propertyList.ContainsKey("FriendlyExpression") Then
                If propertyList.ContainsKey("LastError") Then
                    ' FriendlyExpression becomes the displayed expression, while the "Expression"
                    ' property supplies the placeholder form.
                    existingExpressionColumn.Expression = SharedMethods.NullToEmpty((columnInfo.CustomPropertyCollection("FriendlyExpression").Value)).ToString()
                    existingExpressionColumn.ErrorText = SharedMethods.NullToEmpty((columnInfo.CustomPropertyCollection("LastError").Value)).ToString()
                    existingExpressionColumn.ExpressionWithPlaceHolders = SharedMethods.NullToEmpty((columnInfo.CustomPropertyCollection("Expression").Value)).ToString()

                    Dim customProp = SharedMethods.GetCustomPropertyInCollection(columnInfo.CustomPropertyCollection, "EvaluationOrder")
                    If customProp IsNot Nothing Then
                        ' A stored EvaluationOrder becomes SortOrder. Without it the default
                        ' remains, and ApplySortOrderIfNeeded may renumber it.
                        existingExpressionColumn.SortOrder = Convert.ToDouble(customProp.Value)
                    End If

                    If (Me.ExpressionMode = Enums.ExpressionMode.RowExpression) Then
                        ' GroupBy is read only in row mode.
                        Dim isGroupByCustomProp = SharedMethods.GetCustomPropertyInCollection(columnInfo.CustomPropertyCollection, "IsGroupBy")
                        If isGroupByCustomProp IsNot Nothing Then
                            existingExpressionColumn.GroupBy = CBool(isGroupByCustomProp.Value)
                        End If
                    End If

                    existingExpressionColumn.Name = SharedMethods.NullToEmpty(columnInfo.Name)
                    existingExpressionColumn.DataType = columnInfo.DataType
                    existingExpressionColumn.Length = columnInfo.Length
                    existingExpressionColumn.Precision = columnInfo.Precision
                    existingExpressionColumn.Scale = columnInfo.Scale
                    existingExpressionColumn.CodePage = columnInfo.CodePage
                    existingExpressionColumn.ExpressionInfo = New ExpressionFieldInfo
                    existingExpressionColumn.Description = columnInfo.Description
                    ' Script and column modes mark every loaded column as an output.
                    If (Me.ExpressionMode = Enums.ExpressionMode.ScriptExpression) OrElse (Me.ExpressionMode = Enums.ExpressionMode.ColumnExpression) Then
                        existingExpressionColumn.IsOutput = True

                    End If
                    existingExpressionColumn.SSISColumn = columnInfo.SSISColumn

                    ' Only input columns carry their column action; output columns get None.
                    If columnInfo.SSISColumn IsNot Nothing AndAlso TypeOf columnInfo.SSISColumn Is Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 Then

                        existingExpressionColumn.ColumnAction = columnInfo.InputColumnAction

                    Else

                        existingExpressionColumn.ColumnAction = ColumnActionType.None

                    End If

                    ' Validity comes from the stored LastError, so an error saved earlier shows
                    ' again as invalid on reload.
                    If String.IsNullOrEmpty(existingExpressionColumn.ErrorText) = False Then
                        existingExpressionColumn.IsValid = False
                    Else
                        existingExpressionColumn.IsValid = True
                    End If
                    ' Freshly loaded columns start unchanged.
                    existingExpressionColumn.IsDirty = False
                    Dim valueToPass = GetExpressionInfo(existingExpressionColumn)
                    m_variableColumns.Add(existingExpressionColumn)
                End If
            End If
        End If


    End Sub

#End Region

    ''' <summary>
    ''' Creates an empty list when none exists, so the grid always gets a data source. Errors are
    ''' shown in a message box and not rethrown.
    ''' </summary>
    Private Sub LoadUI()

        Try

            If m_variableColumns Is Nothing Then
                m_variableColumns = New BindingList(Of ExpressionColumn)
            End If

            If Me.ExpressionMode = ExpressionMode.DependencyExpression Then
                For Each expressionColumn As ExpressionColumn In m_variableColumns
                    Dim value = expressionColumn.ColumnAction
                    ' In dependency mode, a UseVariable column whose name is found in
                    ' m_allVariableList takes that variable's type, converted to a buffer data
                    ' type. ExpressionInfo.ISDatatype is updated to match.
                    If value = ColumnActionType.UseVariable AndAlso m_allVariableList IsNot Nothing Then
                        If m_allVariableList.Contains(expressionColumn.Name) Then
                            Dim mgdDatatypeNum = m_allVariableList(expressionColumn.Name).DataType
                            expressionColumn.DataType = ParserUtil.ConvertManagedDataTypeToSSISBufferDataType(mgdDatatypeNum)

                            If (expressionColumn.ExpressionInfo IsNot Nothing) Then
                                expressionColumn.ExpressionInfo.ISDatatype = expressionColumn.DataType
                            End If
                        End If
                    End If
                Next
            End If

            ApplySortOrderIfNeeded(m_variableColumns)
            GridControl1.DataSource = m_variableColumns

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Renumbers only when no column has a positive SortOrder; a single positive value leaves every
    ''' column untouched. For example, orders 0,0,0 become 0,1,2, but 0,3,0 stay as they are. An
    ''' empty list is left as it is.
    ''' </summary>
    Public Sub ApplySortOrderIfNeeded(ByVal bindingList As BindingList(Of ExpressionColumn))

        Dim expressionsFromCursor As Boolean = True

        For Each expressionColumn In bindingList

            If expressionColumn.SortOrder > 0 Then
                expressionsFromCursor = False
            End If

        Next

        If expressionsFromCursor Then

            Dim sortOrder As Integer = 0
            For Each expressionColumn In bindingList
                expressionColumn.SortOrder = sortOrder
                sortOrder += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Matches columns whose Name equals m_searchColumnName.
    ''' </summary>
    Private Function context_Match(ByVal column As ZENMEFEN.TaskFactory.ExpressionColumn) As Boolean

        Return column.Name = m_searchColumnName

    End Function


    ''' <summary>
    ''' Lists only writable task-host variables, using the qualified name as both value and text.
    ''' Without a task host the lookup gets an empty list.
    ''' </summary>
    Private Sub PopulateVariableList()

        Dim listOfVariables As List(Of ListItem) = New List(Of ListItem)

        If m_taskHost IsNot Nothing Then

            Dim varEnum As Microsoft.SqlServer.Dts.Runtime.VariableEnumerator = m_taskHost.Variables.GetEnumerator()

            While (varEnum.MoveNext())
                Dim variable As Microsoft.SqlServer.Dts.Runtime.Variable
                variable = varEnum.Current

                If variable.ReadOnly = False Then
                    listOfVariables.Add(New ListItem(variable.QualifiedName, variable.QualifiedName))
                End If


            End While


        End If


        With RepositoryItemLookUpEditDataTypeOrNames

            ' The lookup binds Value as the hidden key column and shows Text under the caption
            ' "Select Variable".
            Dim column = .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Variable"
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = listOfVariables
        End With


    End Sub


End Class
