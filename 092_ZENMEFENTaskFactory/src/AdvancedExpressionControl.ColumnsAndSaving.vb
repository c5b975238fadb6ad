' Loads expression rows from SSIS task or data-flow metadata into the grid's binding list,
' validates and saves them, fills the lookup dropdowns, and handles the per-row editor buttons.
' The load methods turn output, input and variable columns into ExpressionColumn objects in
' _expressionColumnBindingList. BindExpressionColumnsList fixes sort order and binds that list to
' GridControl1. The row-button handlers edit rows in place and revalidate them. OnSaveUI gathers
' validation and compiler messages, asks the user whether to go on, and only then calls SaveUI,
' which writes the rows and the option table from GetProperties back through
' ExpressionBaseUtil.SaveExpressionColumns.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType
Imports ZENMEFEN.ExpressionEngine
Imports ZENMEFEN.ExpressionEngine.ParserUtil
Imports ZENMEFEN.TaskFactory.SharedMethods


Partial Public Class AdvancedExpressionControl
    Inherits System.Windows.Forms.UserControl

#Region "Functions"

    ''' <summary>
    ''' Returns OK when the rows were saved and Cancel when the user declined at the prompt, so
    ''' callers should treat any result other than OK as "not saved". Yes is never returned, because
    ''' Yes from the prompt falls through to SaveUI and then OK.
    ''' </summary>
    Public Function OnSaveUI() As Windows.Forms.DialogResult
        Dim compilerError As String = String.Empty
        Dim msg As String = String.Empty

        Dim validationMessage As String
        Dim sortedInputMsg As String
        Dim output As Windows.Forms.DialogResult

        Try
            'Attempt to compile and if it fails get the error message
            Me.ValidateAndCompileAll(compilerError, True, "", msg)
        Catch ex As Exception
            ' The exception is turned into text so a failed compile still reaches the prompt
            ' instead of aborting the save.
            compilerError = vbCrLf & "Compiler Error: " & ex.Message & vbCrLf
        End Try

        'Validate the form, should return non empty string if a problem occurs
        validationMessage = Me.ValidateForm()

        ' Only one message source is kept, in priority order: form validation, then the caught
        ' compiler exception, then the message from ValidateAndCompileAll. For example, if
        ' ValidateForm reports a missing name, the compiler text is not shown.
        If String.IsNullOrEmpty(validationMessage) Then
            validationMessage = compilerError
        End If

        If String.IsNullOrEmpty(validationMessage) Then
            validationMessage = msg
        End If

        sortedInputMsg = String.Empty

        ' The sorted-input check runs only when the sorted-input checkbox is unchecked. It works
        ' on the sorted, mode-stamped list from GetDataSourceAsList. Its message goes after a
        ' blank line, and Trim drops the leading line breaks when no earlier message existed.
        If Not Me.IsSortedInput AndAlso Not ExpressionBaseComponent.ValidateForSortedInputs(Me.ExpressionMode, sortedInputMsg, Me.GetDataSourceAsList(), mMetaData) Then
            validationMessage = validationMessage & vbCrLf & vbCrLf & sortedInputMsg
            validationMessage = validationMessage.Trim()
        End If

        ' Yes is the default, so with no messages the code goes straight on to save without
        ' prompting.
        output = DialogResult.Yes
        'if there was something wrong during validation then show the messagebox
        If Not String.IsNullOrEmpty(validationMessage) OrElse Not String.IsNullOrEmpty(compilerError) Then
            ' No and Cancel both return Cancel before SaveUI, so nothing is written to the
            ' metadata.
            output = MessageHandler.ShowMessage("Do you want to continue? One or more expression(s) could be either invalid or may have warnings (such as data truncation)." & vbCrLf & vbCrLf & validationMessage, "Validation Alert", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, Nothing)
            If output = DialogResult.No OrElse output = DialogResult.Cancel Then
                Return DialogResult.Cancel
            End If
        End If

        SaveUI()
        Return DialogResult.OK
    End Function

    ''' <summary>
    ''' Replaces the grid rows with the variable columns stored as XML in the task's
    ''' "VariableColumns" property, deserialized for the current ExpressionMode. If the property is
    ''' absent, the existing rows stay unchanged.
    ''' </summary>
    Public Sub LoadExpressionTaskColumns()

        Dim varColsString As Object = SharedMethods.GetTaskPropertySafe(mTaskHost, "VariableColumns")
        Dim varColList As List(Of ExpressionColumn)

        If (varColsString IsNot Nothing) Then

            varColList = ExpressionBaseUtil.DeSerializeVariableColumnsFromXml(varColsString.ToString(), Me.ExpressionMode)

            ' The list is cleared before the null check, so XML that deserializes to Nothing
            ' leaves an empty grid rather than the old rows.
            Me._expressionColumnBindingList.Clear()

            If (varColList IsNot Nothing) Then

                For Each ExpressionColumn As ExpressionColumn In varColList
                    Me._expressionColumnBindingList.Add(ExpressionColumn)
                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Output columns are added first, then input columns, then variable columns. This order sets
    ''' the row positions that ApplySortOrderIfNeeded uses when every stored sort order is 0.
    ''' </summary>
    Private Sub LoadExpressionTransformColumns()
        LoadColumnsWithNewAction()
        LoadColumnsWithReplaceAction()
        LoadColumnsWithVariableAction()
    End Sub

    ''' <summary>
    ''' Filter mode shows the first output as a single boolean row. Length, precision, scale and
    ''' code page are 0, and the output's description is copied onto the row.
    ''' </summary>
    Private Sub LoadFilterOutput()
        Dim dtsoutput As IDTSOutput100 = mMetaData.OutputCollection.Item(0)
        Dim column As ColumnInfo
        column = New ColumnInfo(dtsoutput.Name, DataType.DT_BOOL, 0, 0, 0, 0, dtsoutput.ID, dtsoutput.CustomPropertyCollection)
        column.Description = dtsoutput.Description
        Me.AddExpressionColumnToBinding(column)
    End Sub

    ''' <summary>
    ''' Adds one boolean row per output except error outputs. Unlike the filter case, the output
    ''' description is not copied.
    ''' </summary>
    Private Sub LoadConditionalSplitOutputs()
        Dim dtsoutput As IDTSOutput100
        Dim column As ColumnInfo
        For Each dtsoutput In mMetaData.OutputCollection
            If Not dtsoutput.IsErrorOut Then
                column = New ColumnInfo(dtsoutput.Name, DataType.DT_BOOL, 0, 0, 0, 0, dtsoutput.ID, dtsoutput.CustomPropertyCollection)
                Me.AddExpressionColumnToBinding(column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each output column of the first output becomes a candidate row. AddExpressionColumnToBinding
    ''' drops any column that lacks the expression custom properties.
    ''' </summary>
    Private Sub LoadColumnsWithNewAction()
        Dim column As ColumnInfo
        Dim dtsoutput As IDTSOutput100 = mMetaData.OutputCollection.Item(0)

        For Each dtsCol As IDTSOutputColumn100 In dtsoutput.OutputColumnCollection
            column = New ColumnInfo(dtsCol)
            Me.AddExpressionColumnToBinding(column)
        Next dtsCol

    End Sub

    ''' <summary>
    ''' Each input column of the first input becomes a candidate row, filtered the same way, so only
    ''' input columns carrying expression properties appear as replace rows.
    ''' </summary>
    Private Sub LoadColumnsWithReplaceAction()
        Dim column As ColumnInfo

        Dim dtsInput As IDTSInput100 = mMetaData.InputCollection.Item(0)

        For Each dtsCol As IDTSInputColumn100 In dtsInput.InputColumnCollection
            column = New ColumnInfo(dtsCol)
            Me.AddExpressionColumnToBinding(column)
        Next dtsCol
    End Sub

    ''' <summary>
    ''' Variable columns come already built from the metadata, so they are added without conversion.
    ''' </summary>
    Private Sub LoadColumnsWithVariableAction()
        Dim deserializeExpressionColumns As List(Of ExpressionColumn)

        ' A failed deserialization is reported to the user. The variable columns are then missing
        ' from the grid, and the load continues.
        Try
            deserializeExpressionColumns = ExpressionBaseUtil.DeSerializeVariableColumns(mMetaData)

            If deserializeExpressionColumns Is Nothing Then
                ' A Nothing result means there are no variable columns to add.
                Return
            End If

            For Each deserializeExpressionColumn As ExpressionColumn In deserializeExpressionColumns
                Me.AddExpressionColumnToBindingDirect(deserializeExpressionColumn)
            Next

        Catch ex As System.Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the grid rows back using the sorted list from GetDataSourceAsList. There is no Try
    ''' block, so a failure inside SaveExpressionColumns propagates and mDirtyFlag stays set.
    ''' </summary>
    Private Sub SaveUI()
        Dim exprColumns As List(Of ExpressionColumn) = Me.GetDataSourceAsList()

        ' In ConditionalSplit mode, the default output name textbox is written to the first
        ' output, and the matching-outputs flag becomes a component custom property.
        If Me.ExpressionMode = ExpressionMode.ConditionalSplit Then
            mMetaData.OutputCollection.Item(0).Name = DefaultOutputNameTextbox.Text
            SharedMethods.SetCustomPropertySafe("SendRowsToAllMatchingOutputs", SendRowsMatchingOutputCheckbox.Checked, mMetaData.CustomPropertyCollection, False)
        End If

        Dim properties As Hashtable = Me.GetProperties()
        ExpressionBaseUtil.SaveExpressionColumns(mTaskHost, mMetaData, mDesignTimeComponent, exprColumns, Me.ExpressionMode, Me._inColList, Me._inVarList, Me._inConnList, True, properties, mConnections)

        ' Cleared only after a successful save, so the control counts as unchanged from this
        ' point.
        mDirtyFlag = False

    End Sub

    ''' <summary>
    ''' Gets custom properties
    ''' </summary>
    Public Function GetProperties() As Hashtable
        ' Builds a table of options keyed by name, chosen by mode. Aggregator gets the
        ' sorted-input flag, the truncation, error and warning options, and the matching-outputs
        ' flag. DerivedColumn gets the truncation, error and warning options. ConditionalSplit
        ' gets the matching-outputs flag. Every mode gets ErrorsToSkip, and LegacyMode is added
        ' when metadata exists. For example, FilterRows with metadata yields only ErrorsToSkip and
        ' LegacyMode. Hashtable.Add throws on a repeated key, and each key is added at most once
        ' on any path.
        Dim properties As New Hashtable
        If Me.ExpressionMode = ExpressionMode.Aggregator AndAlso Me.ExpressionMode = ExpressionMode.Aggregator Then
            properties.Add("IsSortedInput", Me.chkSortedInput.Checked)
        End If

        If Me.ExpressionMode = ExpressionMode.Aggregator OrElse Me.ExpressionMode = ExpressionMode.DerivedColumn Then
            properties.Add("TurncationOption", Me.cmbDataTruncateOptions.EditValue)            'cmbDataTruncateOptions
            properties.Add("ErrorOption", Me.cmbErrorOptions.EditValue)         'cmbErrorOptions
            properties.Add("MaxWarnings", Me.upDownMaxWarnings.Value)
        End If

        If Me.ExpressionMode = ExpressionMode.Aggregator OrElse Me.ExpressionMode = ExpressionMode.ConditionalSplit Then
            properties.Add("SendRowsToAllMatchingOutputs", Me.SendRowsMatchingOutputCheckbox.Checked)
        End If
        properties.Add("ErrorsToSkip", Me.upDownMaxErrorsToSkip.Value)

        If mMetaData IsNot Nothing Then
            ' False is passed as the fallback, so components without a LegacyMode property still
            ' get an entry.
            Dim legacyModeValue As Object = SharedMethods.GetComponentPropertyValueSafe(mMetaData, "LegacyMode", False)
            properties.Add("LegacyMode", legacyModeValue)
        End If

        Return properties
    End Function

    ''' <summary>
    ''' Copies the bound rows into a new list, stamps each with the current ExpressionMode, and
    ''' sorts the copy. The grid's binding list keeps its own order. Save, validation and the editor
    ''' all use this sorted copy.
    ''' </summary>
    Private Function GetDataSourceAsList() As List(Of ExpressionColumn)
        Dim exprDataList As BindingList(Of ExpressionColumn) = CType(GridControl1.DataSource, BindingList(Of ExpressionColumn))
        Dim list As List(Of ExpressionColumn)
        list = New List(Of ExpressionColumn)

        For Each exprColumn As ExpressionColumn In exprDataList
            exprColumn.ExpressionMode = Me.ExpressionMode
            list.Add(exprColumn)
        Next

        'The "SortOrder" property can be reset or adjusted by the user, but we need to consistently sort the list here.
        'Without this sorting, validation in the object would have to search for each item.
        ExpressionBaseUtil.SortExpressionList(list)

        Return list
    End Function

    ''' <summary>
    ''' Validates the properties of the form
    ''' </summary>
    Private Function ValidateForm() As String
        ' Returns an empty string when nothing is wrong, otherwise one line per problem, each
        ' ending in a newline. With no rows at all it returns a fixed message at once.
        Dim exprDataList As BindingList(Of ExpressionColumn) = CType(GridControl1.DataSource, BindingList(Of ExpressionColumn))
        Dim msg As String = String.Empty

        If exprDataList.Count = 0 Then
            Return "No expressions defined"
        End If

        Dim row As Integer

        For Each exprColumn As ExpressionColumn In exprDataList
            ' The counter is 1-based, so a nameless second row gives "ERROR: [At row 2] Please
            ' enter output column name."
            row = row + 1

            ' ExpressionTask rows are not checked for a name here. Every other mode requires a
            ' non-blank output column name.
            If Not Me.ExpressionMode = ExpressionMode.ExpressionTask Then
                'Check for empty column names
                If String.IsNullOrEmpty(exprColumn.Name) OrElse exprColumn.Name.Trim.Length = 0 Then
                    msg = msg & String.Format("ERROR: [At row {0}] Please enter output column name.{1}", row, Environment.NewLine)
                End If
            End If

            ' An invalid row with no error text adds nothing. Warnings are reported whether or not
            ' the row is valid.
            If (Not exprColumn.IsValid) AndAlso (Not String.IsNullOrEmpty(exprColumn.ErrorText)) Then
                msg = msg & String.Format("ERROR: [{0}] {1}.{2}", exprColumn.Name, exprColumn.ErrorText, Environment.NewLine)
            End If

            If Not String.IsNullOrEmpty(exprColumn.WarningText) Then
                msg = msg & String.Format("WARNING: [{0}] {1}.{2}", exprColumn.Name, exprColumn.WarningText, Environment.NewLine)
            End If

        Next

        Return msg
    End Function

    ''' <summary>
    ''' Adds a prebuilt row as is, without UpdateInnerObject or any field mapping.
    ''' </summary>
    Private Sub AddExpressionColumnToBindingDirect(ByVal expcolumn As ExpressionColumn)
        Me._expressionColumnBindingList.Add(expcolumn)
    End Sub

    ''' <summary>
    ''' Turns an SSIS column into a grid row, but only when its custom properties include both
    ''' FriendlyExpression and LastError. Any other column is skipped silently, which is how plain
    ''' pass-through columns stay out of the grid.
    ''' </summary>
    Private Sub AddExpressionColumnToBinding(ByVal column As ColumnInfo)
        Dim expressionColumn As ExpressionColumn
        Dim cusProperties As Hashtable
        Dim customProperty As IDTSCustomProperty100

        If column.CustomPropertyCollection.Count > 0 Then
            expressionColumn = New ExpressionColumn
            expressionColumn.ExpressionMode = Me.ExpressionMode

            ' The property names are put into a Hashtable so both required names can be found by
            ' key instead of by scanning the collection.
            cusProperties = New Hashtable

            For Each customProperty In column.CustomPropertyCollection
                cusProperties.Add(customProperty.Name, Nothing)
            Next

            If cusProperties.ContainsKey("FriendlyExpression") AndAlso cusProperties.ContainsKey("LastError") Then

                expressionColumn.Expression = SharedMethods.NullToEmpty(column.CustomPropertyCollection.Item("FriendlyExpression").Value.ToString())
                expressionColumn.ErrorText = SharedMethods.NullToEmpty(column.CustomPropertyCollection.Item("LastError").Value.ToString())
                expressionColumn.ExpressionWithPlaceHolders = SharedMethods.NullToEmpty(column.CustomPropertyCollection.Item("Expression").Value.ToString())

                Dim customPropertyValue As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "EvaluationOrder")
                If (customPropertyValue IsNot Nothing) Then
                    ' EvaluationOrder is optional. When it is present it becomes the row's
                    ' SortOrder; otherwise SortOrder keeps its initial value and may later be
                    ' numbered by position.
                    expressionColumn.SortOrder = Convert.ToDouble(customPropertyValue.Value)
                End If

                If Me.ExpressionMode = ExpressionMode.Aggregator Then
                    Dim isGroupByColumnProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "IsGroupBy")
                    If isGroupByColumnProperty IsNot Nothing Then
                        ' The group-by flag is read only in Aggregator mode, and only when the
                        ' column has an IsGroupBy property.
                        expressionColumn.GroupBy = CType(isGroupByColumnProperty.Value, Boolean)
                    End If
                End If

                expressionColumn.Name = NullToEmpty(column.Name)
                expressionColumn.DataType = column.DataType
                expressionColumn.Length = column.Length
                expressionColumn.Precision = column.Precision
                expressionColumn.Scale = column.Scale
                expressionColumn.CodePage = column.CodePage
                expressionColumn.ExpressionInfo = New ExpressionFieldInfo
                expressionColumn.Description = column.Description
                ' Conditional split and filter rows are outputs by default, because every such row
                ' stands for an output.
                If Me.ExpressionMode = ExpressionMode.ConditionalSplit OrElse Me.ExpressionMode = ExpressionMode.FilterRows Then
                    'Output by default
                    expressionColumn.IsOutput = True
                End If

                expressionColumn.SSISColumn = column.SSISColumn

                ' Input columns store their lineage ID as the column action, which marks the row
                ' as replacing that input column. Everything else gets 0. For example, an input
                ' column with lineage 57 gets ColumnAction 57.
                If ((column.SSISColumn IsNot Nothing) AndAlso (TypeOf (column.SSISColumn) Is IDTSInputColumn100)) Then
                    expressionColumn.ColumnAction = column.LineageID
                Else
                    expressionColumn.ColumnAction = 0
                End If

                ' Validity is restored from the stored last error, so a column saved with an error
                ' reloads as invalid.
                If Not String.IsNullOrEmpty(expressionColumn.ErrorText) Then
                    expressionColumn.IsValid = False
                Else
                    expressionColumn.IsValid = True
                End If

                ' A freshly loaded row is not dirty. UpdateInnerObject runs before the Add, so the
                ' row's inner data is ready by the time the grid shows it.
                expressionColumn.IsDirty = False
                Me.UpdateInnerObject(expressionColumn)
                Me._expressionColumnBindingList.Add(expressionColumn)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Ensures the binding list exists, refreshes variable-typed rows, fixes sort order, and only
    ''' then binds, so the grid never shows rows before their data types and order are settled.
    ''' Errors are shown to the user, not rethrown.
    ''' </summary>
    Private Sub BindExpressionColumnsList()
        Try
            If Me._expressionColumnBindingList Is Nothing Then
                Me._expressionColumnBindingList = New BindingList(Of ExpressionColumn)
            End If

            If Me.ExpressionMode = ExpressionMode.ExpressionTask Then
                For Each expressionColumn As ExpressionColumn In Me._expressionColumnBindingList
                    ' In ExpressionTask mode, action 2 ("Set Variable from Expression") takes its data
                    ' type from the variable's current type, so the stored type cannot drift
                    ' from the variable.
                    If expressionColumn.ColumnAction = 2 AndAlso mVariables IsNot Nothing AndAlso mVariables.Contains(expressionColumn.Name) Then
                        ' The variable's managed type is converted to the SSIS buffer type. The
                        ' copy in ExpressionInfo is updated too, so both places hold the same
                        ' type.
                        expressionColumn.DataType = ConvertManagedDataTypeToSSISBufferDataType(mVariables(expressionColumn.Name).DataType)
                        If expressionColumn.ExpressionInfo IsNot Nothing Then
                            expressionColumn.ExpressionInfo.ISDatatype = expressionColumn.DataType
                        End If
                    End If
                Next
            End If

            ApplySortOrderIfNeeded(Me._expressionColumnBindingList)

            'Now Bind
            Me.GridControl1.DataSource = Me._expressionColumnBindingList

        Catch ex As Exception

            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)

        End Try

    End Sub

    ''' <summary>
    ''' Leaves every row untouched if any SortOrder is greater than 0. Otherwise it numbers the rows
    ''' by list position. For example, three rows all at 0 become 0, 1 and 2, while 0, 0 and 3 stay
    ''' as they are. Negative values do not count as greater than 0.
    ''' </summary>
    Public Sub ApplySortOrderIfNeeded(ByVal bindingList As BindingList(Of ExpressionColumn))
        'Task based runs leave all sort order values at 0, component based runs use values greater than 0.
        'When every value is 0, the sort order is assigned by position.
        Dim applyInternalSortperSSISSortOrder As Boolean = True
        For Each exprColumn As ExpressionColumn In bindingList
            'keep in mind, previous task based runs have set the value to 0
            If exprColumn.SortOrder > 0 Then
                applyInternalSortperSSISSortOrder = False
            End If
        Next

        If applyInternalSortperSSISSortOrder Then
            Dim index As Integer = 0

            For Each exprColumn As ExpressionColumn In bindingList
                exprColumn.SortOrder = index
                index = index + 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Match predicate comparing a row name with the _currentOutputName field, which must be set
    ''' before the predicate is used.
    ''' </summary>
    Private Function FindColumnByName(ByVal column As ExpressionColumn) As Boolean
        Return column.Name = _currentOutputName
    End Function

    ''' <summary>
    ''' Lists the task host's writable variables, using the qualified name as both text and value.
    ''' Without a task host the dropdown is bound to an empty list. The Value column is hidden, so
    ''' users pick by the visible text.
    ''' </summary>
    Private Sub LoadVariableCombo()

        Dim variableList As New List(Of ListItem)

        If mTaskHost IsNot Nothing Then
            Dim variable As Microsoft.SqlServer.Dts.Runtime.Variable
            For Each variable In mTaskHost.Variables
                If Not variable.ReadOnly Then
                    variableList.Add(New ListItem(variable.QualifiedName, variable.QualifiedName))
                End If
            Next
        End If

        With RepositoryItemLookUpEditDataTypeOrNames

            ' Initialize the repository item columns collection.
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Variable"

            ' Assign a data source to the combo box.
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = variableList

        End With

    End Sub

    ''' <summary>
    ''' Fills the same lookup editor as LoadVariableCombo, but with the SSIS data type list from
    ''' CommonMethods.
    ''' </summary>
    Private Sub LoadDatatypeCombo()
        Dim datatypeList As List(Of ListItem) = CommonMethods.GetSSISDataTypeList()

        With RepositoryItemLookUpEditDataTypeOrNames

            ' Initialize the repository item columns collection.
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select DataType"

            ' Assign a data source to the combo box.
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = datatypeList

        End With

    End Sub

    ''' <summary>
    ''' Offers the five fixed task actions, numbered 1 to 5. Value 2 is the action
    ''' BindExpressionColumnsList checks when it syncs data types from variables. Columns are
    ''' cleared first, so reloading does not duplicate them, and the reload flag is reset
    ''' afterwards.
    ''' </summary>
    Private Sub LoadActionCombo_Task()

        Dim dict As New List(Of ListItem)

        dict.Add(New ListItem("Set Variable", 1))
        dict.Add(New ListItem("Set Variable from Expression", 2))
        dict.Add(New ListItem("Set Variable and Replace Placeholders", 3))
        dict.Add(New ListItem("Replace Placeholders", 4))
        dict.Add(New ListItem("Call Function", 5))

        RepositoryItemLookUpEditAction.NullText = "<select action>"

        With RepositoryItemLookUpEditAction
            ' Initialize the repository item columns collection.
            .Columns.Clear()
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Action"

            ' Assign a data source to the combo box.
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = dict
        End With
        _actionDropdownReloadNeeded = False

    End Sub

    ''' <summary>
    ''' Collects the distinct column actions already used by replace rows and passes them, together
    ''' with the first input's virtual input, to GetSSISColumnActionList. The ContainsKey guard
    ''' stops Hashtable.Add from throwing when two rows replace the same column.
    ''' </summary>
    Private Sub LoadActionCombo_Transform()

        'Only "Replace" action should be shown for the columns 
        Dim cols As New Hashtable
        For Each exprColumn As ExpressionColumn In Me._expressionColumnBindingList
            If exprColumn.IsReplaceColumnAction AndAlso Not cols.ContainsKey(exprColumn.ColumnAction) Then
                cols.Add(exprColumn.ColumnAction, Nothing)
            End If
        Next

        ' This is true only in DerivedColumn mode.
        Dim isDerivedColumn As Boolean = (Me.ExpressionMode = ExpressionMode.DerivedColumn)
        Dim dict As List(Of ListItem) = CommonMethods.GetSSISColumnActionList(Me.GetVirtualInput(), cols, isDerivedColumn)

        With RepositoryItemLookUpEditAction
            ' Initialize the repository item columns collection.
            .Columns.Clear()
            .Columns.Add(New LookUpColumnInfo("Value"))
            .Columns(0).Visible = False
            .Columns.Add(New LookUpColumnInfo("Text"))
            .Columns(1).Caption = "Select Column Action"

            ' Assign a data source to the combo box.
            .DisplayMember = "Text"
            .ValueMember = "Value"
            .DataSource = dict
        End With
        _actionDropdownReloadNeeded = False
    End Sub

#End Region

#Region "Handle Row buttons"

    ''' <summary>
    ''' Deletes the focused row and shows any exception instead of letting it escape the grid event.
    ''' </summary>
    Private Sub RepositoryItemDeleteButton_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemDeleteButton.ButtonPressed
        Try
            Me.DelCurrentRow(False)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Takes the grid's current editing value first, so text typed but not yet committed is what
    ''' the dialog opens with. On OK the new text is written back and the cell is redrawn. On cancel
    ''' the row keeps the editing value.
    ''' </summary>
    Public Sub Invoke_TextEditor(ByVal row As ExpressionColumn)
        Dim frmCopyMsg As New CopyMessageForm
        frmCopyMsg.StripHTML = False
        Dim input As String = Convert.ToString(GridView1.EditingValue)
        row.Expression = input

        frmCopyMsg.Message = row.Expression
        frmCopyMsg.MemoEdit1.Properties.ReadOnly = False

        'Set the backcolor to helps the user understand that it's an editable memo.
        frmCopyMsg.MemoEdit1.BackColor = Color.White
        frmCopyMsg.Text = "Edit Value"

        If frmCopyMsg.ShowDialog() = DialogResult.OK Then
            row.Expression = frmCopyMsg.Message
            UpdateInnerObject(row)
            GridView1.RefreshRowCell(GridView1.FocusedRowHandle, Me.ExpressionColumn)
        End If
    End Sub

    ''' <summary>
    ''' Works on the first selected grid row, not on the row passed in. The editor form is created
    ''' once and reused on later calls. Before opening it, the method forces a fresh load of input
    ''' columns, variables and connections, so the editor sees the current metadata.
    ''' </summary>
    Public Sub Invoke_ExpressionEditor(ByVal row As ExpressionColumn, ByVal simpleMode As Boolean)
        Benchmark.StartTicker("execution")

        Dim focusedRow As Int32 = GridView1.GetSelectedRows()(0)
        Dim Expr_Column As ExpressionColumn = DirectCast(GridView1.GetRow(focusedRow), ExpressionColumn)
        If Expr_Column Is Nothing Then
            MessageHandler.ShowMessage("Please enter column name before editing expression.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        If editor Is Nothing Then
            editor = New ExpressionEditor
        End If

        PopulatesInputInfo()
        RefreshUsedColumns(False)
        GridView1.InvalidateRowCell(focusedRow, Me.ExpressionColumn)

        editor.SimpleMode = simpleMode
        Dim input As String = Convert.ToString(GridView1.EditingValue)
        Expr_Column.Expression = input

        ' The editor receives the sorted full row list, so it can see every row as well as the one
        ' being edited.
        editor.LoadUI(Me, GetDataSourceAsList(), Expr_Column, mVariables, mConnections, Me._inColList, Me._inVarList, Me._inConnList)

        If Expr_Column Is Nothing Then
            GridView1.AddNewRow()
            Expr_Column = DirectCast(GridView1.GetRow(GridView1.GetSelectedRows()(0)), ExpressionColumn)
        End If

        editor.Expression = Expr_Column.Expression
        UpdateInnerObject(Expr_Column)

        Benchmark.StopTicker("InvokeEditor")

        ' Validity is recorded before the dialog so a change from invalid to valid can be detected
        ' afterwards.
        Dim wasInvalid As Boolean = Not Expr_Column.IsValid

        If editor.ShowDialog() = DialogResult.OK Then

            Expr_Column.Expression = editor.Expression

            If (editor.IsDirty) Then
                Expr_Column.IsDirty = True
            End If

            ' Expression rows and direct-value rows are validated differently, and IsRowExpression
            ' decides which path applies for this mode.
            If ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, Expr_Column) Then
                ValidateExpressionRow(Expr_Column)
            Else
                ValidateDirectValueRow(Expr_Column)
            End If

            GridView1.RefreshRowCell(focusedRow, Me.ExpressionColumn)
            GridView1.HideEditor()
            GridView1.LayoutChanged()
        End If

        ' When a row becomes valid, SendKeys moves focus away and back to refresh the row in the
        ' grid. Rows with SortOrder 0 or 1 step down then up; rows with a higher SortOrder step up
        ' then down.
        If ((wasInvalid) AndAlso (Expr_Column.IsValid)) Then
            'there is no other way to do this
            If (Expr_Column.SortOrder > 1) Then
                System.Windows.Forms.SendKeys.Send("{UP}")
                System.Windows.Forms.SendKeys.Send("{DOWN}")
            Else
                System.Windows.Forms.SendKeys.Send("{DOWN}")
                System.Windows.Forms.SendKeys.Send("{UP}")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens the expression editor for the current row. Simple mode is used only for ExpressionTask
    ''' rows that are not expression rows.
    ''' </summary>
    Private Sub RepositoryItemButtonEdit1_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles RepositoryItemButtonEditExpresion.ButtonPressed
        Try
            Dim exprColumn As ExpressionColumn = Me.GetCurrentRow()

            Dim simpleMode As Boolean = False
            'Activating simple mode (OutputBranchBox) if selected row is "not" action or function/ expression type row
            If Me.ExpressionMode = ExpressionMode.ExpressionTask AndAlso Not ExpressionBaseUtil.IsRowExpression(Me.ExpressionMode, exprColumn) Then
                simpleMode = True
            End If

            Me.Invoke_ExpressionEditor(exprColumn, simpleMode)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex, "Error", Nothing, False)
        End Try
    End Sub

#End Region

#Region "Grid Management Methods"

    ''' <summary>
    ''' Before the grid is bound, variable columns are read straight from the metadata. After
    ''' binding, they come from the rows with a variable action, and each row's inner object is
    ''' refreshed before its ExpressionInfo is added.
    ''' </summary>
    Private Function GetVariableColumns() As List(Of ExpressionFieldInfo)
        Dim list As List(Of ExpressionFieldInfo) = New List(Of ExpressionFieldInfo)

        Dim bList As BindingList(Of ExpressionColumn) = CType(GridControl1.DataSource, BindingList(Of ExpressionColumn))
        If bList Is Nothing Then
            ExpressionBaseUtil.PopulatesInputInfo_VariableColumns_FromMetaData(mMetaData, list, Nothing, Nothing)
            Return list
        End If

        For Each col As ExpressionColumn In bList
            If col.IsVarColumnAction() Then
                UpdateInnerObject(col)
                list.Add(col.ExpressionInfo)
            End If
        Next

        Return list
    End Function

    ''' <summary>
    ''' Returns the first input's virtual input, or Nothing when there is no metadata or the
    ''' component has no inputs.
    ''' </summary>
    Private Function GetVirtualInput() As IDTSVirtualInput100
        If mMetaData IsNot Nothing AndAlso mMetaData.InputCollection.Count > 0 Then
            Return mMetaData.InputCollection.Item(0).GetVirtualInput()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' The parameterless form always forces a refresh into the control's own input lists.
    ''' </summary>
    Private Overloads Sub PopulatesInputInfo()
        PopulatesInputInfo(True)
    End Sub

    Private Overloads Sub PopulatesInputInfo(ByVal forcePopulate As Boolean)
        Me.PopulatesInputInfo(forcePopulate, _inColList, _inVarList, _inConnList, Nothing)
    End Sub

    Private Overloads Sub PopulatesInputInfo(ByVal forcePopulate As Boolean, ByRef inputCols As List(Of ExpressionFieldInfo), ByRef inputVars As List(Of ExpressionFieldInfo), ByRef inputConns As List(Of ExpressionFieldInfo), ByVal inputVarCols As List(Of ExpressionFieldInfo))
        ' Without force, the lists are refilled only when one of the three is missing or empty.
        ' Variable columns are built here only for modes that support them, and only when the
        ' caller did not pass any.
        If forcePopulate OrElse inputCols Is Nothing OrElse inputCols.Count = 0 OrElse inputVars Is Nothing OrElse inputVars.Count = 0 OrElse inputConns Is Nothing OrElse inputConns.Count = 0 Then
            ' Variable columns are built only for Aggregator and DerivedColumn, and only
            ' when the caller did not pass them in.
            If Me.HasVariableColumnSupport AndAlso inputVarCols Is Nothing Then
                inputVarCols = GetVariableColumns()
            End If
            Dim connList As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(mConnections, mMetaData)
            ExpressionBaseUtil.PopulatesInputInfo(mMetaData, mVariables, connList, inputCols, inputVars, inputConns, inputVarCols, Nothing)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Backed directly by the checkbox, so reading or setting it always matches what the user sees.
    ''' </summary>
    Private Property IsSortedInput() As Boolean
        Get
            Return Me.chkSortedInput.Checked
        End Get
        Set(ByVal value As Boolean)
            Me.chkSortedInput.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Only Aggregator and DerivedColumn modes have variable columns, and this gates
    ''' GetVariableColumns in PopulatesInputInfo.
    ''' </summary>
    Private ReadOnly Property HasVariableColumnSupport() As Boolean
        Get
            Return (Me.ExpressionMode = ExpressionMode.Aggregator OrElse Me.ExpressionMode = ExpressionMode.DerivedColumn)
        End Get
    End Property


End Class
