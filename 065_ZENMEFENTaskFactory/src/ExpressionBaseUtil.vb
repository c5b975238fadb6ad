' Saves expression rows edited in a grid into SSIS data-flow component metadata or into an
' expression task, and compiles and validates those rows through the expression engine.
' SaveExpressionColumns is the save entry point. It gathers upstream columns, variables and
' connections as ExpressionFieldInfo lists through the PopulatesInputInfo family, and converts
' each row with SaveExpression. It then writes the result onto output columns, input columns,
' outputs or a serialized VariableColumns property, depending on the ExpressionMode, and can
' rebuild runtime connections and prune unused columns. GenerateExpressionAssembly and
' ValidateExpressions convert the same rows and build an AsmGen assembly; they either bind
' delegates for execution or run compile and execute tests that set IsValid, ErrorText and
' WarningText on each row. The pruning steps read the ExpressionInfo that SaveExpression attaches
' to each row, so saving must come before pruning.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Runtime.InteropServices.Marshal
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Text
Imports System.Xml.Serialization
Imports ZENMEFEN.ExpressionEngine
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Linq

''' <summary>
''' All members are shared, and the only mutable state is _lineageCounter, so every caller in the
''' process draws from one sequence.
''' </summary>
Public Module ExpressionBaseUtil
    
    ''' <summary>
    ''' ValidateColumNameInUpstream writes "Duplicate column name [x]." and later clears any
    ''' ErrorText starting with this prefix, so the prefix and that message must stay in step.
    ''' </summary>
    Public Const ERR_DUPLICATE_COL As String = "Duplicate column name"

    ''' <summary>
    ''' Starts at 0 and only grows, so GetNextLineageId returns 1, 2, 3 and so on for the life of
    ''' the process; nothing here resets it.
    ''' </summary>
    Private _lineageCounter As Integer

    ''' <summary>
    ''' This is the method that saves the expression column.
    ''' </summary>
    ''' <param name="mMetaData"></param>  
    ''' <param name="gridoutputColumns"></param>
    ''' <param name="expMode"></param>
    ''' <remarks></remarks>
    Public Sub SaveExpressionColumns(ByVal mTaskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal expMode As ExpressionMode, ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVarList As List(Of ExpressionFieldInfo), ByVal inConnList As List(Of ExpressionFieldInfo), ByVal removeUnusedCols As Boolean, ByVal custProps As Hashtable, Optional ByVal designtimeConnections As Microsoft.SqlServer.Dts.Runtime.Connections = Nothing)

        ' A Nothing column list means the caller has not gathered any inputs, and
        ' PopulatesInputInfo then builds them from metadata alone. Because no variables or
        ' connections are supplied, the passed variable and connection lists are cleared and stay
        ' empty. Variable columns then come from the serialized property or, failing that, from
        ' the grid rows.
        If inColList Is Nothing Then
            PopulatesInputInfo(mMetaData, Nothing, Nothing, inColList, inVarList, inConnList, Nothing, gridoutputColumns)
        End If

        If custProps IsNot Nothing Then
            ' Custom properties are stored on the component metadata in every mode except the
            ' expression task. For Aggregator and DerivedColumn, the two option keys also push a
            ' row disposition onto every column of output 0 before the value is stored as a
            ' property.
            If expMode <> ExpressionMode.ExpressionTask Then
                For Each item In custProps
                    Dim entry As DictionaryEntry = item
                    If expMode = ExpressionMode.Aggregator OrElse expMode = ExpressionMode.DerivedColumn Then
                        ' Keys are matched exactly as spelled. The first branch passes False,
                        ' which targets TruncationRowDisposition; the second passes True, which
                        ' targets ErrorRowDisposition.
                        If entry.Key.ToString = "TurncationOption" Then
                            SetOutputErrorAndTruncationOption(mMetaData.OutputCollection(0), CType(entry.Value, Enums.ErrorAndTruncationOption), False)
                        ElseIf entry.Key.ToString = "ErrorOption" Then
                            SetOutputErrorAndTruncationOption(mMetaData.OutputCollection(0), CType(entry.Value, Enums.ErrorAndTruncationOption), True)
                        End If
                    End If
                    SharedMethods.SetCustomPropertySafe(entry.Key.ToString, entry.Value, mMetaData.CustomPropertyCollection, False)
                Next
            End If
        End If

        ' Each mode writes its own metadata shape: outputs for ConditionalSplit, output 0
        ' properties for FilterRows, a task property for ExpressionTask, and input or output
        ' columns plus a serialized property for the remaining modes.
        If expMode = ExpressionMode.ConditionalSplit Then
            SaveForConditionalSplit(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            ' Runs after the save call because it reads ExpressionInfo.UsedConnections or
            ' TokensConnections, and SaveExpression has just replaced the ExpressionInfo of each
            ' saved row.
            DeleteUnusedRuntimeConnections(mMetaData, mDesignTimeComponent, gridoutputColumns, designtimeConnections)
        ElseIf expMode = ExpressionMode.FilterRows Then
            SaveForFilterRows(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            DeleteUnusedRuntimeConnections(mMetaData, mDesignTimeComponent, gridoutputColumns, designtimeConnections)
        ElseIf expMode = ExpressionMode.ExpressionTask Then
            SaveForExpressionTask(mTaskHost, gridoutputColumns, inVarList)
        Else
            'aggregator or derived column
            SaveAdditionalColumns(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            ' Order matters here. SaveAdditionalColumns and UpdateExistingColumns bind SSISColumn
            ' and refresh ExpressionInfo on new and replace rows, and DeleteUnusedInputColumns and
            ' IsColumnUsedInAnyExpression rely on both later. UpdateVariableColumns then
            ' serializes only the variable rows.
            UpdateExistingColumns(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            UpdateVariableColumns(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            DeleteUnusedRuntimeConnections(mMetaData, mDesignTimeComponent, gridoutputColumns, designtimeConnections)
        End If

        ' Pruning runs only when asked for and when a design-time wrapper is given, because it
        ' needs SetUsageType. Input columns are pruned before outputs, and the component is asked
        ' to reinitialize last, against the final column set.
        If removeUnusedCols AndAlso mDesignTimeComponent IsNot Nothing Then
            DeleteUnusedInputColumns(mMetaData, mDesignTimeComponent, gridoutputColumns)
            DeleteUnusedOutputColumns(mMetaData, mDesignTimeComponent, gridoutputColumns)
            mDesignTimeComponent.ReinitializeMetaData()
        End If

    End Sub

    ''' <summary>
    ''' This is the method that Sets the value to the output colums
    ''' </summary>
    ''' <param name="mOutputCol"></param>   
    ''' <param name="mTruncOrErrOptionValue"></param>
    ''' <param name="bSetErrorDisposition"></param>
    ''' <remarks></remarks>
    Private Sub SetOutputErrorAndTruncationOption(ByVal mOutputCol As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100, ByVal mTruncOrErrOptionValue As Enums.ErrorAndTruncationOption, ByVal bSetErrorDisposition As Boolean)
        ' Zero is treated as no option chosen and leaves every disposition untouched. Otherwise
        ' every column of the given output gets the same disposition; for example,
        ' Redirect_Row_to_Error_Output with bSetErrorDisposition True sets ErrorRowDisposition to
        ' RD_RedirectRow on each column.
        If mTruncOrErrOptionValue <> 0 Then
            If mTruncOrErrOptionValue = Enums.ErrorAndTruncationOption.Fail_Component Then
                SetComponentDisposition(mOutputCol, bSetErrorDisposition, DTSRowDisposition.RD_FailComponent)
            ElseIf mTruncOrErrOptionValue = Enums.ErrorAndTruncationOption.Ignore_And_Output_NULL Then
                SetComponentDisposition(mOutputCol, bSetErrorDisposition, DTSRowDisposition.RD_IgnoreFailure)
            ElseIf mTruncOrErrOptionValue = Enums.ErrorAndTruncationOption.Output_Truncated_Data Then
                If bSetErrorDisposition Then
                    'Cannot set Error Disposition to Truncation Disposition
                Else
                    ' Output_Truncated_Data maps to RD_IgnoreFailure on the truncation side, the
                    ' same disposition that Ignore_And_Output_NULL gives.
                    SetComponentDisposition(mOutputCol, bSetErrorDisposition, DTSRowDisposition.RD_IgnoreFailure)
                End If
            ElseIf mTruncOrErrOptionValue = Enums.ErrorAndTruncationOption.Redirect_Row_to_Error_Output Then
                SetComponentDisposition(mOutputCol, bSetErrorDisposition, DTSRowDisposition.RD_RedirectRow)
            Else
                ' Any other non-zero value falls back to failing the component.
                SetComponentDisposition(mOutputCol, bSetErrorDisposition, DTSRowDisposition.RD_FailComponent)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This is the method that sets Component Disposition for ErrorDisposition
    ''' </summary>
    ''' <param name="mOutputCol"></param>   
    ''' <param name="bSetErrorDisposition"></param>
    ''' <param name="mDisposition"></param>
    ''' <remarks></remarks>
    Private Sub SetComponentDisposition(ByVal mOutputCol As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100, ByVal bSetErrorDisposition As Boolean, ByVal mDisposition As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition)
        ' Applies to every column of the output rather than to a chosen one, so a later call with
        ' another value overrides all of them.
        For Each col As IDTSOutputColumn100 In mOutputCol.OutputColumnCollection
            If bSetErrorDisposition Then
                col.ErrorRowDisposition = mDisposition
            Else
                col.TruncationRowDisposition = mDisposition
            End If
        Next
    End Sub

    ''' <summary>
    ''' This is the method that performs the save operation for the expressions
    ''' </summary>
    ''' <param name="mTaskHost"></param>
    ''' <param name="exprColList"></param>
    ''' <param name="variableColList"></param>
    ''' <remarks></remarks>
    Private Sub SaveForExpressionTask(ByVal mTaskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal exprColList As List(Of ExpressionColumn), ByVal variableColList As List(Of ExpressionFieldInfo))
        'Serialize
        SortExpressionList(exprColList)
        ' The list was sorted in place just before this, so the serialized VariableColumns value
        ' and the list handed to the task are both in SortOrder. The task receives the same list
        ' instance that the caller passed in.
        SharedMethods.SetValue(mTaskHost, "VariableColumns", SerializeVariableColumnsToXml(exprColList))
        ' InnerObject must be the ExpressionTask type; for any other inner object, CType throws.
        CType(mTaskHost.InnerObject, ZENMEFEN.TaskFactory.ExpressionTask.ExpressionTask).ExpressionColumns = exprColList
    End Sub

    ''' <summary>
    ''' Returns the next temporary lineage id
    ''' </summary>
    Private Function GetNextLineageId() As Integer
        ' Ids are unique only within the running process; this method does not persist them.
        _lineageCounter = _lineageCounter + 1
        Return _lineageCounter
    End Function

    ''' <summary>
    ''' Builds the expression field info of a grid column
    ''' </summary>
    ''' <param name="gridCol"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetExpInfoFromOutputCol(ByVal gridCol As ExpressionColumn) As ExpressionFieldInfo
        ' Reuses the row's existing ExpressionInfo when there is one, so the returned object is
        ' the one stored on the row. Later engine results written to it, such as the entry point
        ' and the used lists, are therefore visible through gridCol.ExpressionInfo. A new info is
        ' attached to the row when none exists.
        Dim fieldInfo As ExpressionFieldInfo = gridCol.ExpressionInfo
        If fieldInfo Is Nothing Then
            fieldInfo = New ExpressionFieldInfo()
            gridCol.ExpressionInfo = fieldInfo
        End If

        If gridCol.SSISColumn Is Nothing Then
            gridCol.ExpressionInfo.LineageID = GetNextLineageId()
        End If

        ' Every call overwrites these fields from the grid row, so the row's current settings win
        ' over whatever the info held before.
        fieldInfo.IsVariableColumn = gridCol.IsVarColumnAction()
        fieldInfo.Expression = gridCol.Expression
        fieldInfo.Name = gridCol.Name
        fieldInfo.LineageID = gridCol.LineageID
        fieldInfo.ISDatatype = gridCol.DataType
        fieldInfo.Length = gridCol.Length
        fieldInfo.Precision = gridCol.Precision
        fieldInfo.Scale = gridCol.Scale
        fieldInfo.IsOutput = gridCol.IsOutput
        fieldInfo.SortOrder = Convert.ToInt32(gridCol.SortOrder)

        ' In task mode there is no buffer: BufferIndex is -1 and SortOrder becomes the lineage id,
        ' so SortOrder 3 gives LineageID 3. New variable rows in the task are marked as having no
        ' return value.
        If gridCol.ExpressionMode = ExpressionMode.ExpressionTask Then
            fieldInfo.BufferIndex = -1
            fieldInfo.LineageID = Convert.ToInt32(gridCol.SortOrder)
            fieldInfo.IsDataFlowExpr = False
            If gridCol.ColumnAction = ColumnActionType.New_VariableColumn Then
                fieldInfo.NoReturnValue = True
            End If
        Else
            ' All other modes produce data-flow expressions.
            fieldInfo.IsDataFlowExpr = True
        End If

        Return fieldInfo
    End Function

    ''' <summary>
    ''' Converts a list of expression columns to a list of expression field infos
    ''' </summary>
    ''' <param name="exprColList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ConvertExpressionColumnListToFieldList(ByVal exprColList As List(Of ExpressionColumn)) As List(Of ExpressionFieldInfo)
        ' Produces one info per row in list order; as a side effect, each row also gets its
        ' ExpressionInfo set or refreshed.
        Dim result As New List(Of ExpressionFieldInfo)
        For Each col As ExpressionColumn In exprColList
            result.Add(GetExpInfoFromOutputCol(col))
        Next
        Return result
    End Function

    ''' <summary>
    ''' This is the method that creates and initializes lists
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mVariables"></param>
    ''' <param name="mConnections"></param>
    ''' <param name="inputCols"></param>
    ''' <param name="inputVars"></param>
    ''' <param name="inputConns"></param>
    ''' <param name="gridColumns">Optional: Pass in the grid columns when adding new columns</param>
    ''' <remarks></remarks>
    Public Sub PopulatesInputInfo(ByVal mMetaData As IDTSComponentMetaData100, ByVal mVariables As Variables, ByVal mConnections As List(Of ConnectionManager), ByRef inputCols As List(Of ExpressionFieldInfo), ByRef inputVars As List(Of ExpressionFieldInfo), ByRef inputConns As List(Of ExpressionFieldInfo), ByRef inputVarColumns As List(Of ExpressionFieldInfo), Optional ByVal gridColumns As List(Of ExpressionColumn) = Nothing)

        ' Create new lists
        If inputCols Is Nothing Then
            ' ByRef lists are created when missing, so callers can pass Nothing and get filled
            ' lists back.
            inputCols = New List(Of ExpressionFieldInfo)
        End If

        If inputVars Is Nothing Then
            inputVars = New List(Of ExpressionFieldInfo)
        End If

        If inputConns Is Nothing Then
            inputConns = New List(Of ExpressionFieldInfo)
        End If


        'Clear old lists

        inputCols.Clear()
        ' Existing lists are emptied rather than replaced, so callers holding references see the
        ' new contents; the populators below only append.
        inputVars.Clear()
        inputConns.Clear()

        ' Upstream columns are added first, and variable-column entries are appended after them to
        ' the same list.
        PopulatesInputInfo_AllInputPorts(mMetaData, inputCols)

        ' A Nothing inputVarColumns selects the metadata path, which also assigns a new list back
        ' to the caller. A given list instead replaces any variable-column entries already in
        ' inputCols.
        If inputVarColumns Is Nothing Then
            'Read serialized version, or if adding new columns read from inputCols
            PopulatesInputInfo_VariableColumns_FromMetaData(mMetaData, inputCols, inputVarColumns, gridColumns)
        Else
            'just add from list
            PopulatesInputInfo_VariableColumns_FromUserList(mMetaData, inputCols, inputVarColumns)
        End If

        ' Passing Nothing for variables or connections leaves the matching list empty.
        PopulatesInputInfo_Variables(mVariables, inputVars)
        PopulatesInputInfo_Connections(mConnections, inputConns)

    End Sub

    ''' <summary>
    ''' In ExpressionTask mode, only rows whose action is an existing or new variable column count
    ''' as row expressions; in every other mode, all rows do.
    ''' </summary>
    Public Function IsRowExpression(ByVal mode As ExpressionMode, row As ExpressionColumn) As Boolean
        If mode = ExpressionMode.ExpressionTask Then
            If row.ColumnAction = ColumnActionType.Existing_VariableColumn OrElse row.ColumnAction = ColumnActionType.New_VariableColumn Then
                Return True
            Else
                Return False
            End If
        End If

        Return True
    End Function

    Public Sub PopulatesInputInfo_VariableColumns_FromUserList(ByVal mMetaData As IDTSComponentMetaData100, ByRef inputCols As List(Of ExpressionFieldInfo), ByRef userInputVarColumns As List(Of ExpressionFieldInfo))
        ' Does nothing when no user list is given. Otherwise the variable entries in the input
        ' list are swapped for the user's list, and upstream columns are left untouched.
        If userInputVarColumns IsNot Nothing Then
            'First remove all varialbe colums from  inputCols
            For i = inputCols.Count - 1 To 0 Step -1
                ' Walks backwards so that RemoveAt never shifts an unvisited item into an index
                ' already passed; for example, removing index 2 of 4 still leaves indexes 1 and 0
                ' to visit.
                Dim item As ExpressionFieldInfo = inputCols(i)
                If item.IsVariableColumn Then
                    inputCols.RemoveAt(i)
                End If
            Next

            'then add
            For Each item In userInputVarColumns
                ' The user's info objects are added as they are, so later changes to them are also
                ' seen through inputCols.
                inputCols.Add(item)
            Next
        End If
    End Sub

    Public Function SerializeVariableColumnsToXml(ByVal list As List(Of ExpressionColumn)) As String
        ' The inverse of DeSerializeVariableColumnsFromXml; both go through the SharedMethods list
        ' serialization of ExpressionColumn.
        Return SharedMethods.SerializeListObject(Of ExpressionColumn)(list)
    End Function

    Public Function DeSerializeVariableColumnsFromXml(xml As String, ByVal mode As ExpressionMode) As List(Of ExpressionColumn)
        ' Null or empty text yields Nothing rather than an empty list, so callers must check for
        ' Nothing.
        If String.IsNullOrEmpty(xml) = True Then Return Nothing

        Dim result As List(Of ExpressionColumn) = SharedMethods.DeserializeListObject(Of ExpressionColumn)(xml)
        ' Only expression-task rows get their mode restored and a fresh ExpressionFieldInfo with
        ' BufferIndex -1 and LineageID taken from SortOrder, mirroring GetExpInfoFromOutputCol.
        ' Rows in other modes are returned as deserialized.
        If mode > 0 AndAlso mode = ExpressionMode.ExpressionTask Then
            Dim i As Integer
            For Each col As ExpressionColumn In result
                col.ExpressionMode = mode
                col.ExpressionInfo = New ExpressionFieldInfo()
                col.ExpressionInfo.BufferIndex = -1
                col.ExpressionInfo.LineageID = CType(col.SortOrder, Integer)
                i = i + 1
            Next
        End If
        Return result
    End Function

    Public Function DeSerializeVariableColumns(mMetaData As IDTSComponentMetaData100) As List(Of ExpressionColumn)
        ' Reads the VariableColumns custom property, with empty text as the default when the
        ' property is absent.
        Dim xml As String = SharedMethods.GetComponentPropertyValueSafe(mMetaData, "VariableColumns", String.Empty).ToString()
        If xml Is Nothing OrElse String.IsNullOrEmpty(xml) Then
            Return Nothing
        Else
            ' Passes DerivedColumn, so rows read from component metadata skip the task-specific
            ' setup.
            Return DeSerializeVariableColumnsFromXml(xml, ExpressionMode.DerivedColumn)
        End If
    End Function

    Public Sub PopulatesInputInfo_VariableColumns_FromMetaData(ByVal mMetaData As IDTSComponentMetaData100, ByRef inputAllPorts As List(Of ExpressionFieldInfo), ByRef inputVarColumns As List(Of ExpressionFieldInfo), ByVal gridColumns As List(Of ExpressionColumn))
        ' Also does nothing when the caller has already supplied inputVarColumns, because all work
        ' sits inside the Nothing check below.
        If mMetaData Is Nothing Then Exit Sub

        Dim col As ExpressionColumn
        Dim varCol As ExpressionColumn
        Dim varColumnList As List(Of ExpressionColumn) = Nothing
        Dim fieldInfo As ExpressionFieldInfo
        Dim i As Integer
        Dim lineageId As Integer

        If inputVarColumns Is Nothing Then
            inputVarColumns = New List(Of ExpressionFieldInfo)

            ' Stored variable columns come from the serialized property that UpdateVariableColumns
            ' writes.
            varColumnList = DeSerializeVariableColumns(mMetaData)

            ' When nothing is stored, variable rows are taken from the grid instead. With no grid
            ' either, the method exits and leaves inputVarColumns as a new empty list.
            If varColumnList Is Nothing OrElse varColumnList.Count = 0 Then
                If gridColumns Is Nothing Then Exit Sub

                'Copy from Grid Cols
                varColumnList = New List(Of ExpressionColumn)

                For Each varCol In gridColumns
                    col = varCol
                    If col.IsVarColumnAction Then
                        varColumnList.Add(col)
                    End If
                Next
            End If

            For Each varCol In varColumnList
                col = varCol
                i = i + 1

                ' Variable columns get synthetic negative lineage ids by position: the first gets
                ' -100, the second -200, the third -300. ValidateForInvalidLineageID skips ids
                ' starting with "-", so these are never reported as missing upstream columns.
                lineageId = -100 * i

                'Important: Make sure ExpressionWithBufferIndex is set correctly so we don't need to do replace again.

                fieldInfo = New ExpressionFieldInfo(col.Name, _
                                                    lineageId, _
                                                    col.DataType, _
                                                    col.Length, _
                                                    col.Precision, _
                                                    col.Scale, _
                                                    col.Expression)

                ' UpdateVariableColumns sets ExpressionWithPlaceHolders on each row before
                ' serializing, so the stored form is reused here as the buffer-index expression.
                fieldInfo.ExpressionWithBufferIndex = col.ExpressionWithPlaceHolders
                fieldInfo.CodePage = col.CodePage
                fieldInfo.IsVariableColumn = True
                fieldInfo.SortOrder = Convert.ToInt32(col.SortOrder)
                fieldInfo.GroupBy = col.GroupBy

                ' The same info object goes into both lists, so a change made through one list is
                ' seen in the other.
                inputAllPorts.Add(fieldInfo)
                inputVarColumns.Add(fieldInfo)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This is the method that populates the input column information
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="cols"></param>
    ''' <remarks></remarks>
    Private Sub PopulatesInputInfo_AllInputPorts(ByVal mMetaData As IDTSComponentMetaData100, ByRef cols As List(Of ExpressionFieldInfo))
        ' Only input 0 is read.
        If mMetaData Is Nothing Then Exit Sub
        Dim inputCol As IDTSInputColumn100
        Dim inList As IDTSInputCollection100 = mMetaData.InputCollection
        Dim mInput As IDTSInput100 = inList(0)
        ' The virtual input lists every upstream column whether or not this component selected it,
        ' so every one of them becomes a field info.
        Dim mVirtualInput As IDTSVirtualInput100 = mInput.GetVirtualInput()
        ' Create a dictionary of column names whose lineage IDs are
        ' downstream from us.
        Dim leftColumnNames As New Dictionary(Of Integer, String)
        For Each inputCol In mInput.InputColumnCollection
            Try
                ' Maps each lineage id to this component's own input column name. That name
                ' differs from the upstream name when a replace action has renamed the column in
                ' UpdateExistingColumns. Dictionary.Add throws on a repeated lineage id, and the
                ' catch keeps the first name.
                leftColumnNames.Add(inputCol.LineageID, inputCol.Name)
            Catch ex As Exception
                ' Sometimes downstream components do not update
                ' correctly, so we could be pointing to older objects.
            End Try
        Next inputCol

        For Each vCol As IDTSVirtualInputColumn100 In mVirtualInput.VirtualInputColumnCollection
            Dim ss As String = vCol.Name
            ' The local input column name wins over the upstream virtual name when both exist for
            ' the same lineage id.
            If leftColumnNames.ContainsKey(vCol.LineageID) Then
                ss = leftColumnNames(vCol.LineageID)
            End If
            ' The expression text is empty; BufferIndex and the variable flag are left at their
            ' defaults.
            Dim pi As New ExpressionFieldInfo(ss, vCol.LineageID, vCol.DataType, vCol.Length, vCol.Precision, vCol.Scale, "")
            pi.CodePage = vCol.CodePage
            ' SourceComponent is kept so that ValidateVariableColNameOnGrid can name where a
            ' clashing upstream column came from.
            pi.SourceComponent = vCol.SourceComponent


            cols.Add(pi)
        Next vCol
    End Sub

    ''' <summary>
    ''' This is the method the populates the connection information
    ''' </summary>
    ''' <param name="conns"></param>
    ''' <param name="inputConns"></param>
    ''' <remarks></remarks>
    Public Sub PopulatesInputInfo_Connections(ByVal conns As List(Of ConnectionManager), ByRef inputConns As List(Of ExpressionFieldInfo))
        ' Create connection field info within the sub.  Do not populate it
        ' with any values.
        Dim pc As ExpressionFieldInfo
        ' Populate the connections
        If Not conns Is Nothing Then
            ' Each connection manager becomes a DT_WSTR field with the fixed lineage id -3 and
            ' fixed sizes. The list is only appended to, so PopulatesInputInfo clears it first.
            For Each cmgr As ConnectionManager In conns
                pc = New ExpressionFieldInfo(cmgr.Name, -3, ZENMEFEN.ExpressionEngine.Enums.SSISDataType.DT_WSTR, 4000, 19, 4, "")
                inputConns.Add(pc)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This is the method the populates the variable information
    ''' </summary>
    ''' <param name="mVariables"></param>
    ''' <param name="inputVars"></param>
    ''' <remarks></remarks>
    Public Sub PopulatesInputInfo_Variables(ByVal mVariables As Variables, ByRef inputVars As List(Of ExpressionFieldInfo))
        ' Variables are keyed by QualifiedName and get the fixed lineage id -1. Each carries its
        ' current Value as TestValue for test evaluation.
        If Not mVariables Is Nothing Then
            Dim pv As ExpressionFieldInfo
            Dim v As Variable
            Dim vt As ZENMEFEN.ExpressionEngine.Enums.SSISDataType
            ' Create the variable strings and values for the expression parser.
            ' We always want these in the expression, so there is no reason to
            ' look for ones in the expression.
            For Each v In mVariables
                ' ParserUtil converts the variable's managed type code to the engine's buffer
                ' type.
                vt = ParserUtil.ConvertManagedDataTypeToSSISBufferDataType(v.DataType)
                pv = New ExpressionFieldInfo(v.QualifiedName, -1, vt, 4000, 19, 4, "")
                Try
                    ' Reading Value can throw, and a variable is added only after its value has
                    ' been read.
                    pv.TestValue = v.Value
                    inputVars.Add(pv)
                Catch ex As Exception
                    ' Two known failures skip the variable: a DtsRuntimeException with the listed
                    ' error code, or any other exception whose message carries the listed hex
                    ' code. Everything else is rethrown and stops population.
                    If ex.GetType() Is GetType(DtsRuntimeException) Then
                        If CType(ex, Microsoft.SqlServer.Dts.Runtime.DtsRuntimeException).ErrorCode = -1073647599 Then
                            '-1073647599 variable ID namely "X" cannot be found. Caused partly by too many variables defined in package level or event handler.
                            Continue For
                        Else
                            Throw
                        End If
                    Else
                        If ex.Message.Contains("0xC0017011") Then
                            Continue For
                        Else
                            Throw
                        End If
                    End If
                End Try

            Next
        End If
    End Sub

    ''' <summary>
    ''' This is the method that saves the variable columns of the dataflow component
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mDesignTimeComponent"></param>
    ''' <param name="exprColList"></param>
    ''' <param name="inColList"></param>
    ''' <param name="inVarList"></param>
    ''' <param name="inConnList"></param>
    ''' <remarks></remarks>
    Private Sub UpdateVariableColumns(ByVal mMetaData As IDTSComponentMetaData100, _
                                      ByVal mDesignTimeComponent As CManagedComponentWrapper, _
                                      ByVal exprColList As List(Of ExpressionColumn), _
                                      ByVal inColList As List(Of ExpressionFieldInfo), _
                                      ByVal inVarList As List(Of ExpressionFieldInfo), _
                                      ByVal inConnList As List(Of ExpressionFieldInfo))

        Dim mProperties As IDTSCustomPropertyCollection100 = mMetaData.CustomPropertyCollection
        ' Only variable-column rows are collected. The property is rewritten in full on every
        ' save, so a row removed from the grid also drops out of the property.
        Dim newExpressionColumnList As New List(Of ExpressionColumn)
        For Each col As ExpressionColumn In exprColList
            If col.IsVarColumnAction() Then
                ' True asks SaveExpression for test buffer indexes in place of placeholders. The
                ' result is stored on the row before serializing, so the saved copy carries it.
                Dim sExpr As String = SaveExpression(col, inColList, inVarList, inConnList, True)
                col.ExpressionWithPlaceHolders = sExpr
                newExpressionColumnList.Add(col)
            End If
        Next
        ' Overwrites the VariableColumns property that DeSerializeVariableColumns reads back; an
        ' empty list still replaces the old value.
        SharedMethods.SetCustomPropertySafe("VariableColumns", SerializeVariableColumnsToXml(newExpressionColumnList), mProperties, False)
    End Sub


   

    ''' <summary>
    ''' This is the method that fixes other properties of existing columns
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mDesignTimeComponent"></param>
    ''' <param name="exprColList"></param>
    ''' <param name="inColList">List of input columns </param>
    ''' <param name="inVarList">List of input variables </param>
    ''' <param name="inConnList">List of input connections</param>
    ''' <remarks></remarks>
    Private Sub UpdateExistingColumns(ByVal mMetaData As IDTSComponentMetaData100, _
                                      ByVal mDesignTimeComponent As CManagedComponentWrapper, _
                                      ByVal exprColList As List(Of ExpressionColumn), _
                                      ByVal inColList As List(Of ExpressionFieldInfo), _
                                      ByVal inVarList As List(Of ExpressionFieldInfo), _
                                      ByVal inConnList As List(Of ExpressionFieldInfo))

        For Each col As ExpressionColumn In exprColList
            ' For replace rows, ColumnAction holds the lineage id of the upstream column being
            ' replaced.
            If col.IsReplaceColumnAction Then
                Dim mProperties As IDTSCustomPropertyCollection100
                'Existing column
                Dim existingCol As IDTSInputColumn100
                Dim isnew = False
                Try
                    ' GetInputColumnByLineageID throws when the column is not selected yet. The
                    ' catch then selects it read-write, which creates the input column.
                    existingCol = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(col.ColumnAction)
                Catch ex As Exception
                    existingCol = mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, SharedMethods.GetVirtualInput(mMetaData), col.ColumnAction, DTSUsageType.UT_READWRITE)
                End Try

                mProperties = existingCol.CustomPropertyCollection
                ' Renames the input column to the grid name; PopulatesInputInfo_AllInputPorts
                ' later prefers this name over the upstream one.
                existingCol.Name = col.Name
                existingCol.Description = col.Description
                col.SSISColumn = existingCol
                ' A column with no custom properties has never been saved as a replace column, so
                ' SaveExpression is asked for test buffer indexes. For example, the first save of
                ' a replace row passes True and a later re-save passes False.
                isnew = mProperties.Count = 0
                ' FriendlyExpression keeps the user's text, while Expression holds the converted
                ' placeholder form.
                SharedMethods.SetCustomPropertySafe("FriendlyExpression", col.Expression, mProperties, False)
                Dim sExpr As String = SaveExpression(col, inColList, inVarList, inConnList, isnew)
                SharedMethods.SetCustomPropertySafe("Expression", sExpr, mProperties, True)
                SharedMethods.SetCustomPropertySafe("LastError", col.ErrorText, mProperties, False)
                SharedMethods.SetCustomPropertySafe("EvaluationOrder", col.SortOrder, mProperties, False)
                col.ExpressionWithPlaceHolders = sExpr

                ' Marks the column read-write on every save, whether it was found above or just
                ' created.
                mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, SharedMethods.GetVirtualInput(mMetaData), existingCol.LineageID, DTSUsageType.UT_READWRITE)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This is the method that adds any additional columns
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mDesignTimeComponent"></param>
    ''' <param name="exprColList"></param>
    ''' <param name="inColList">List of input columns </param>
    ''' <param name="inVarList">List of input variables </param>
    ''' <param name="inConnList">List of input connections</param>
    ''' <remarks></remarks>
    Private Sub SaveAdditionalColumns(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal exprColList As List(Of ExpressionColumn), ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVarList As List(Of ExpressionFieldInfo), ByVal inConnList As List(Of ExpressionFieldInfo))
        ' Indexes the current output-0 columns by exact, case-sensitive name, so a grid row reuses
        ' a column only when the names match exactly.
        Dim oldCollectionNameList As New Hashtable
        For Each col As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
            oldCollectionNameList.Add(col.Name, col)
        Next

        'First look for added columns and update information
        For Each col As ExpressionColumn In exprColList
            ' Only new-column rows are handled here; replace rows and variable rows are saved by
            ' the other two methods.
            If col.IsNewColumnAction Then 'Added
                Dim mColProperties As IDTSCustomPropertyCollection100
                Dim mcol As IDTSOutputColumn100
                If oldCollectionNameList.ContainsKey(col.Name) Then
                    'Found a column in the collection matched to the name
                    mcol = mMetaData.OutputCollection(0).OutputColumnCollection(col.Name)
                Else
                    'Did not find a column in the collection matched to the name so create one
                    mcol = mMetaData.OutputCollection(0).OutputColumnCollection.New
                    ' Registering the new column means that a second row with the same name reuses
                    ' it instead of creating another.
                    oldCollectionNameList.Add(col.Name, mcol)
                End If

                mColProperties = mcol.CustomPropertyCollection
                ' All custom properties are dropped before rewriting, so settings removed from the
                ' row do not linger, such as IsGroupBy after the row stops grouping.
                mColProperties.RemoveAll()
                mcol.Name = col.Name
                mcol.Description = col.Description

                col.SSISColumn = mcol

                ' Data type settings come from the row and are applied before the expression is
                ' saved.
                SetOutputColumnProperties(col, mcol)

                SharedMethods.SetCustomPropertySafe("FriendlyExpression", SharedMethods.NullToEmpty(col.Expression), mColProperties, False)
                ' Normalizes a Nothing expression to empty text on the row, so the converter and
                ' the serialized form never receive Nothing.
                col.Expression = SharedMethods.NullToEmpty(col.Expression)

                ' False keeps placeholders in the saved expression rather than test buffer
                ' indexes.
                Dim outExpression As String = SaveExpression(col, inColList, inVarList, inConnList, False)
                col.ExpressionWithPlaceHolders = SharedMethods.NullToEmpty(outExpression)
                SharedMethods.SetCustomPropertySafe("Expression", SharedMethods.NullToEmpty(outExpression), mColProperties, True)
                SharedMethods.SetCustomPropertySafe("LastError", SharedMethods.NullToEmpty(col.ErrorText), mColProperties, False)
                SharedMethods.SetCustomPropertySafe("EvaluationOrder", col.SortOrder, mColProperties, False)

                ' IsGroupBy is written only for aggregator rows that group. Since the properties
                ' were cleared above, a missing property means the column does not group.
                If col.ExpressionMode = ExpressionMode.Aggregator Then
                    If col.GroupBy Then
                        SharedMethods.SetCustomPropertySafe("IsGroupBy", col.GroupBy, mColProperties, False)
                    End If
                End If

            End If
        Next
    End Sub


    ''' <summary>
    ''' Sort the Expression Field Info by Sort Order
    ''' </summary>
    ''' <param name="expFldInfoList"> List to sort</param>
    ''' <remarks></remarks>
    Public Sub SortExpressionFieldinfos(ByVal expFldInfoList As List(Of ExpressionFieldInfo))
        'Sort by sort order
        expFldInfoList.Sort(AddressOf CompareExpFldInfo)
    End Sub

    ''' <summary>
    ''' Sort the List of expression column
    ''' </summary>
    ''' <param name="expColList"></param>
    ''' <remarks></remarks>
    Public Sub SortExpressionList(ByVal expColList As List(Of ExpressionColumn))
        ' Sorts in place by ascending SortOrder. List.Sort is not stable, so rows with equal
        ' SortOrder may change their relative order.
        expColList.Sort(AddressOf CompareExpColSortOrder)
    End Sub

    ''' <summary>
    ''' Sort the dictionary of expression column
    ''' </summary>
    ''' <param name="dictExprCols"></param>
    ''' <remarks></remarks>
    Public Sub SortExpressionDictionary(ByVal dictExprCols As Dictionary(Of String, ExpressionColumn))
        ' A dictionary cannot be sorted directly, so its pairs are copied out, sorted by the
        ' value's SortOrder, and re-added after Clear. The keys come from the same dictionary, so
        ' Add never meets a duplicate.
        Dim dictList As List(Of KeyValuePair(Of String, ExpressionColumn)) = ToList(dictExprCols)
        dictList.Sort(AddressOf CompareExpColKvpSortOrder)
        dictExprCols.Clear()
        For Each exprCol In dictList
            dictExprCols.Add(exprCol.Key, exprCol.Value)
        Next

    End Sub

    ''' <summary>
    ''' Convert a dictionary to list
    ''' </summary>
    ''' <typeparam name="TKey"></typeparam>
    ''' <typeparam name="TValue"></typeparam>
    ''' <param name="dict"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ToList(Of TKey, TValue)(ByVal dict As Dictionary(Of TKey, TValue)) As List(Of KeyValuePair(Of TKey, TValue))
        ' Copies the pairs in the dictionary's enumeration order.
        Dim result As New List(Of KeyValuePair(Of TKey, TValue))
        For Each pair In dict
            result.Add(pair)
        Next
        Return result
    End Function

    Private Function CompareExpFldInfo(ByVal fieldInfo1 As ExpressionFieldInfo, ByVal fieldInfo2 As ExpressionFieldInfo) As Integer
        ' Orders by ascending SortOrder, so 1 comes before 2 and 2 before 5.
        Return fieldInfo1.SortOrder.CompareTo(fieldInfo2.SortOrder)
    End Function

    Private Function CompareExpColSortOrder(ByVal expCol1 As ExpressionColumn, ByVal expCol2 As ExpressionColumn) As Integer
        Return expCol1.SortOrder.CompareTo(expCol2.SortOrder)
    End Function


    Private Function CompareExpColKvpSortOrder(ByVal expKvp1 As KeyValuePair(Of String, ExpressionColumn), ByVal expKvp2 As KeyValuePair(Of String, ExpressionColumn)) As Integer
        Return expKvp1.Value.SortOrder.CompareTo(expKvp2.Value.SortOrder)
    End Function


    ''' <summary>
    ''' This is the method which sets the output column properties
    ''' </summary>
    ''' <param name="ec"></param>
    ''' <param name="mcol"></param>
    ''' <remarks></remarks>
    Private Sub SetOutputColumnProperties(ByVal ec As ExpressionColumn, ByVal mcol As IDTSOutputColumn100)
        ' Each SSIS type needs its own mix of length, precision, scale and code page, and values a
        ' type does not use are passed as 0. For example, a DT_STR row of length 50 with code page
        ' 1252 calls SetDataTypeProperties(DT_STR, 50, 0, 0, 1252), and a DT_NUMERIC(18,4) row
        ' calls (DT_NUMERIC, 0, 18, 4, 0).
        Select Case ec.DataType
            Case Enums.DataTypeEnum.DT_BYTES
                mcol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES, ec.Length, 0, 0, 0)
            Case Enums.DataTypeEnum.DT_STR
                mcol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, ec.Length, 0, 0, ec.CodePage)
            Case Enums.DataTypeEnum.DT_WSTR
                mcol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, ec.Length, 0, 0, 0)
            Case Enums.DataTypeEnum.DT_TEXT
                mcol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT, 0, 0, 0, ec.CodePage)
            Case Enums.DataTypeEnum.DT_NUMERIC
                mcol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC, 0, ec.Precision, ec.Scale, 0)
            Case Enums.DataTypeEnum.DT_DECIMAL
                ' DT_DECIMAL takes scale only; the row's precision is not passed.
                mcol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL, 0, 0, ec.Scale, 0)
            Case Enums.DataTypeEnum.DT_DBDATE 'No Scale
                ' Here and below, the engine enum is cast to the SSIS DataType by numeric value,
                ' so the members of the two enums must share numbers.
                mcol.SetDataTypeProperties(CType(ec.DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType), 0, 0, 0, 0)
            Case Enums.DataTypeEnum.DT_DATE, Enums.DataTypeEnum.DT_DBTIMESTAMP, Enums.DataTypeEnum.DT_DBTIME2, Enums.DataTypeEnum.DT_DBTIMESTAMP2, Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
                ' These date and time types get the row's scale.
                mcol.SetDataTypeProperties(CType(ec.DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType), 0, 0, ec.Scale, 0)
            Case Else
                ' All remaining types get no length, precision, scale or code page.
                mcol.SetDataTypeProperties(CType(ec.DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType), 0, 0, 0, 0)
        End Select

    End Sub


    ''' <summary>
    ''' This is the method that removes unused input columns
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mDesignTimeComponent"></param>
    ''' <param name="gridoutputColumns"></param>
    ''' <remarks></remarks>
    Private Sub DeleteUnusedInputColumns(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn))

        ' Collects the lineage ids of rows that have a positive ColumnAction and are bound to an
        ' input column, such as the replace rows that UpdateExistingColumns binds. These columns
        ' stay read-write.
        Dim oldinpIDList As New Hashtable
        For Each expressionColumn As ExpressionColumn In gridoutputColumns
            If expressionColumn.ColumnAction > 0 AndAlso expressionColumn.SSISColumn IsNot Nothing AndAlso TypeOf (expressionColumn.SSISColumn) Is Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 Then
                Dim col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 = DirectCast(expressionColumn.SSISColumn, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100)
                oldinpIDList.Add(col.LineageID, Nothing)
            End If
        Next
        Dim inputCollection As IDTSInput100 = mMetaData.InputCollection(0)

        Dim deletedList As New List(Of IDTSInputColumn100)

        Dim vInput As IDTSVirtualInput100 = inputCollection.GetVirtualInput()
        ' First selects every upstream column read-only, so that each one exists as an input
        ' column for the loop below to decide on.
        For Each avcol As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
            Dim mCol As IDTSInputColumn100 = mDesignTimeComponent.SetUsageType(inputCollection.ID, vInput, avcol.LineageID, DTSUsageType.UT_READONLY)
        Next avcol

        For Each mCol As IDTSInputColumn100 In inputCollection.InputColumnCollection
            Try
                ' Replace targets become read-write. Other columns lose their custom properties;
                ' they stay read-only if any expression still references them, and otherwise they
                ' are queued for removal.
                If oldinpIDList.ContainsKey(mCol.LineageID) Then 'Exist
                    mDesignTimeComponent.SetUsageType(inputCollection.ID, inputCollection.GetVirtualInput(), mCol.LineageID, DTSUsageType.UT_READWRITE)
                Else
                    mCol.CustomPropertyCollection.RemoveAll()
                    ' Relies on each row's placeholder text from the save step, which is why
                    ' pruning runs after saving.
                    If IsColumnUsedInAnyExpression(mCol, gridoutputColumns) Then
                        mDesignTimeComponent.SetUsageType(inputCollection.ID, inputCollection.GetVirtualInput(), mCol.LineageID, DTSUsageType.UT_READONLY)
                    Else
                        deletedList.Add(mCol)
                    End If
                End If
            Catch ex2 As Exception

            End Try
        Next mCol
        'Fix when the error column is not cache, but other component use them.. (Aggregator group by use them in error, output column)
        If deletedList.Count > 0 Then
            ' Usage is set to ignored only after the loop, so the input column collection is not
            ' changed while it is being enumerated.
            For Each mcol As IDTSInputColumn100 In deletedList
                mDesignTimeComponent.SetUsageType(inputCollection.ID, inputCollection.GetVirtualInput(), mcol.LineageID, DTSUsageType.UT_IGNORED)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This is the method that removes unused output columns
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mDesignTimeComponent"></param>
    ''' <param name="gridoutputColumns"></param>
    ''' <remarks></remarks>
    Private Sub DeleteUnusedOutputColumns(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn))
        ' An output column survives only if it has an Expression custom property and its name
        ' equals some new-column row's name, ignoring case. Every other output column is removed.
        Dim mOutputColumnCollection As IDTSOutputColumnCollection100 = mMetaData.OutputCollection(0).OutputColumnCollection
        Dim idListRemove As New List(Of Integer)
        For Each mCol As IDTSOutputColumn100 In mOutputColumnCollection
            Dim found As Boolean = False
            For Each gridCol As ExpressionColumn In gridoutputColumns
                If gridCol.IsNewColumnAction Then
                    Try
                        ' Only the exception matters here: a column without an Expression property
                        ' jumps to the catch before the name comparison and so counts as not
                        ' found.
                        Dim prop As IDTSCustomProperty100 = mCol.CustomPropertyCollection("Expression")
                        If mCol.Name.ToLower = gridCol.Name.ToLower Then
                            found = True
                            Exit For
                        End If
                    Catch generatedExceptionName As Exception
                    End Try
                End If
            Next gridCol
            If Not found Then idListRemove.Add(mCol.ID)
        Next mCol

        ' Removing by ID after the scan keeps the enumerated collection unchanged.
        For Each inpID As Integer In idListRemove
            mMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(inpID)
        Next

    End Sub


    ''' <summary>
    ''' Return true if the column is used in any expression within the grid 
    ''' </summary>
    ''' <param name="isCol"></param>
    ''' <param name="exprColList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsColumnUsedInAnyExpression(ByVal isCol As IDTSInputColumn100, ByVal exprColList As List(Of ExpressionColumn)) As Boolean
        ' Two placeholder forms count as a use: one by lineage id and one by lowercase name. For a
        ' column with lineage 42 named Amount, the searches are for "||#42%>>" and "<<%amount||",
        ' and the name form is compared against lowercased text.
        Dim strMatch1 As String = "" + "||" & "#" & isCol.LineageID & "%>>"
        Dim strMatch2 As String = "<<%" & isCol.Name.ToLower & "||"

        For Each expCol As ExpressionColumn In exprColList
            ' When the row has an ExpressionInfo, its placeholder text is searched; otherwise the
            ' row's own ExpressionWithPlaceHolders is.
            If expCol.ExpressionInfo IsNot Nothing Then
                If expCol.ExpressionInfo.ExpressionWithPlaceholders.Contains(strMatch1) = False Then
                    If expCol.ExpressionInfo.ExpressionWithPlaceholders.ToLower.Contains(strMatch2) = False Then
                        Continue For
                    End If
                End If
                ' The first matching row ends the search.
                Return True
            Else
                If expCol.ExpressionWithPlaceHolders.Contains(strMatch1) OrElse expCol.ExpressionWithPlaceHolders.ToLower.Contains(strMatch2) Then
                    Return True
                End If
            End If
            
        Next

        ' No row matched, which includes the case of an empty list.
        Return False
    End Function

#Region "Save for specific component"


    ''' <summary>
    ''' This is the method that removes unused runtime connections 
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="mDesignTimeComponent"></param>
    ''' <param name="gridoutputColumns"></param>
    ''' <param name="designtimeConnections"></param>
    ''' <remarks></remarks>
    Private Sub DeleteUnusedRuntimeConnections(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal designtimeConnections As Connections)
        ' Without package connections nothing is rebuilt, and the existing runtime connections are
        ' kept.
        If designtimeConnections Is Nothing Then Exit Sub

        ' Runtime connections are rebuilt from scratch on each save, so only connections that are
        ' still referenced survive.
        mMetaData.RuntimeConnectionCollection.RemoveAll()

        'create a hash table of connections which stores connection name and connection object
        Dim allSSISConns As New Hashtable
        Dim conenum As ConnectionEnumerator = designtimeConnections.GetEnumerator()
        While conenum.MoveNext()
            Dim conn As ConnectionManager = conenum.Current()
            ' Names are uppercased so that later lookups ignore case.
            allSSISConns.Add(conn.Name.ToUpper(), conn)
        End While


        'Find the list of used connections in the expression
        Dim usedListRuntimeConns As New Hashtable
        Dim connName As String
        For Each ec As ExpressionColumn In gridoutputColumns
            If ec.ExpressionInfo Is Nothing = False Then
                ' Prefers the resolved UsedConnections list, and falls back to the raw connection
                ' tokens only when that list is missing or empty.
                If ec.ExpressionInfo.UsedConnections Is Nothing = False AndAlso ec.ExpressionInfo.UsedConnections.Count > 0 Then
                    For Each conFieldInfo As ExpressionFieldInfo In ec.ExpressionInfo.UsedConnections
                        connName = conFieldInfo.Name.ToUpper()
                        ' Strips "@", "[" and "]" from both ends; for example, "@[MyConn]" is
                        ' uppercased to "@[MYCONN]" and becomes "MYCONN".
                        connName = connName.Trim("@[]".ToCharArray)
                        If usedListRuntimeConns.ContainsKey(connName) = False Then usedListRuntimeConns.Add(connName, Nothing)
                    Next
                ElseIf ec.ExpressionInfo.TokensConnections Is Nothing = False AndAlso ec.ExpressionInfo.TokensConnections.Count > 0 Then
                    For Each token As Token In ec.ExpressionInfo.TokensConnections.Values
                        connName = token.RawString.ToUpper()
                        connName = connName.Trim("@[]".ToCharArray)
                        If usedListRuntimeConns.ContainsKey(connName) = False Then usedListRuntimeConns.Add(connName, Nothing)
                    Next
                End If
            End If
        Next

        ' Starts at 0, so runtime connections are named Connection0, Connection1 and so on, in the
        ' Hashtable's key order rather than the order of the expressions.
        Dim newConnID As Integer


        'Loop through list of used connections and add them to runtime connection collection in the component
        For Each connNameString As String In usedListRuntimeConns.Keys
            ' Referenced names with no matching package connection are skipped without notice.
            If allSSISConns.ContainsKey(connNameString) Then

                'Add new connection to rtConnList
                Dim currentconn As ConnectionManager = CType(allSSISConns(connNameString), ConnectionManager)
                Dim newconn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSRuntimeConnection100 = mMetaData.RuntimeConnectionCollection.New()
                newconn.Name = "Connection" & newConnID
                newConnID += 1
                newconn.Description = ""
                ' SharedMethods ties the package connection to the new runtime connection name.
                SharedMethods.SaveConnectionManager(currentconn, newconn.Name, mMetaData)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This is the method that saves expression for the conditional split
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="gridoutputColumns"></param>
    ''' <param name="inColList"></param>
    ''' <param name="inVarList"></param>
    ''' <param name="inConnList"></param>
    ''' <remarks></remarks>
    Private Sub SaveForConditionalSplit(ByVal mMetaData As IDTSComponentMetaData100, _
                                        ByVal mDesignTimeComponent As CManagedComponentWrapper, _
                                        ByVal gridoutputColumns As List(Of ExpressionColumn), _
                                        ByVal inColList As List(Of ExpressionFieldInfo), _
                                        ByVal inVarList As List(Of ExpressionFieldInfo), _
                                        ByVal inConnList As List(Of ExpressionFieldInfo))

        ' Holds the names of non-default outputs kept by this save; the deletion pass at the end
        ' removes any other output.
        Dim listoldoutput As New List(Of String)
        For Each col As ExpressionColumn In gridoutputColumns
            Dim mcol As IDTSOutput100 = Nothing
            ' The default row takes output 0 and marks it with IsDefaultOutput, which also shields
            ' it from the deletion pass. No expression properties are written for it.
            If col.IsDefault Then
                'Default output 
                mcol = mMetaData.OutputCollection(0)
                mcol.Name = col.Name
                SharedMethods.SetCustomProperty(mcol.CustomPropertyCollection, "IsDefaultOutput", True)
                ' New and default outputs are synchronous to input 0 and share exclusion group 1,
                ' so each incoming row goes to a single output of the group.
                mcol.SynchronousInputID = mMetaData.InputCollection(0).ID
                mcol.ExclusionGroup = 1
            Else
                'Additional output
                For Each mOutCol As IDTSOutput100 In mMetaData.OutputCollection
                    ' Outputs are matched by exact, case-sensitive name, so a renamed row creates
                    ' a new output and the old one is deleted below.
                    If mOutCol.Name = col.Name Then
                        mcol = mOutCol
                        Exit For
                    End If
                Next
                If mcol Is Nothing Then
                    mcol = mMetaData.OutputCollection.New
                    mcol.Name = col.Name
                    mcol.SynchronousInputID = mMetaData.InputCollection(0).ID
                    mcol.ExclusionGroup = 1
                End If
                mcol.Description = col.Description
                listoldoutput.Add(mcol.Name)
                ' The property's value is then replaced by the converted placeholder form from
                ' SaveExpression, which keeps placeholders.
                Dim p As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "Expression", "The expression used to evaluate the output", col.Expression, String.Empty, True, True)
                p.Value = SaveExpression(col, inColList, inVarList, inConnList, False)
                'the friendly expression does not need to be serialziedd.
                p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "FriendlyExpression", "The expression used to evaluate the output", col.Expression, "", True, False)
                p.Value = col.Expression
                p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "LastError", "Last Error Text", col.ErrorText, "", True, False)
                p.Value = col.ErrorText
                p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "EvaluationOrder", "Evaluation Order", col.SortOrder, "", True, False)
                p.Value = col.SortOrder
                ' The ExpressionColumn property ends up holding the row object itself.
                p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "ExpressionColumn", "The expression object", col.ExpressionInfo, "", True, False)
                p.Value = col
            End If
        Next

        'Delete Old output
        Dim listDel As New List(Of Integer)
        ' Outputs without IsDefaultOutput are removed unless they were kept above or are error
        ' outputs. The IDs are gathered first and removed afterwards, so the collection does not
        ' change during enumeration.
        For Each oldOutput As IDTSOutput100 In mMetaData.OutputCollection
            'check the custom property 
            Dim mprop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(oldOutput.CustomPropertyCollection, "IsDefaultOutput")
            If mprop Is Nothing Then
                'We do not delete error out
                If listoldoutput.Contains(oldOutput.Name) = False AndAlso oldOutput.IsErrorOut = False Then
                    listDel.Add(oldOutput.ID)
                End If
            End If

        Next
        For Each oldId As Integer In listDel
            mMetaData.OutputCollection.RemoveObjectByID(oldId)
        Next
    End Sub

    ''' <summary>
    ''' This is the method that saves expression for the filter rows
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <param name="gridoutputColumns"></param>
    ''' <param name="inColList"></param>
    ''' <param name="inVarList"></param>
    ''' <param name="inConnList"></param>
    ''' <remarks></remarks>
    Private Sub SaveForFilterRows(ByVal mMetaData As IDTSComponentMetaData100, _
                                  ByVal mDesignTimeComponent As CManagedComponentWrapper, _
                                  ByVal gridoutputColumns As List(Of ExpressionColumn), _
                                  ByVal inColList As List(Of ExpressionFieldInfo), _
                                  ByVal inVarList As List(Of ExpressionFieldInfo), _
                                  ByVal inConnList As List(Of ExpressionFieldInfo))
        ' Requires at least one row. Only the first row is saved, and it is written onto output 0.
        Dim col As ExpressionColumn = gridoutputColumns(0)
        Dim mcol As IDTSOutput100 = mMetaData.OutputCollection(0)
        Dim p As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "Expression", "The expression used to evaluate the output", col.Expression, String.Empty, True, True)
        ' Stores the converted form with placeholders kept, as the conditional split does.
        p.Value = SaveExpression(col, inColList, inVarList, inConnList, False)
        'the friendly expression does not need to be serialziedd.
        p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "FriendlyExpression", "The expression used to evaluate the output", col.Expression, "", True, False)
        p.Value = col.Expression
        p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "LastError", "Last Error Text", col.ErrorText, "", True, False)
        p.Value = col.ErrorText
        mcol.Description = col.Description
        p = SharedMethods.CreateCustomPropertyInCollection(mcol.CustomPropertyCollection, "ExpressionColumn", "The expression object", col.ExpressionInfo, "", True, False)
        p.Value = col
    End Sub

    Private Function SaveExpression(ByVal exprCol As ExpressionColumn, ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVarList As List(Of ExpressionFieldInfo), ByVal inConnList As List(Of ExpressionFieldInfo), ByVal bNewColumn As Boolean) As String
        ' Assign the parser options.
        Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser()
        Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter()
        Dim t = parser.Tokenizer
        ' Parse errors do not throw and the converter does not stop on error, so a bad expression
        ' still yields output text. Problems surface later, through validation.
        t.Options.ThrowExceptionOnParseError = False
        'Format output expression of the converter.
        converter.Options.StringConcatNullYeildsString = True
        converter.Options.StopOnError = False

        'I want to get an output expression replace placeholder with buffer index or variable name, not replace placeholder with fake value.
        If bNewColumn Then
            ' Set only for first-time saves, meaning variable rows and replace columns that have
            ' no properties yet; otherwise placeholders stay in the output.
            converter.Options.ReplacePlaceHoldersWithTestBufferIndex = True
        End If

        ' Set the lists of variables, columns, and connections that the parser
        ' uses to write the data types and literal values in the expression.
        converter.InputPorts = inColList
        ' The converter resolves names in the expression against these three lists.
        converter.InputVariables = inVarList
        converter.InputConnections = inConnList

        ' Create an expression object.
        Dim expr As New ZENMEFEN.ExpressionEngine.ExpressionFieldInfo(exprCol.Name, exprCol.LineageID, exprCol.DataType, exprCol.Length, exprCol.Precision, exprCol.Scale, exprCol.Expression)

        ' The ConvertSyntax return value is not used; the result is read from expr, which the
        ' converter fills in.
        Dim output As String

        'Pass the information and get the expression updated with placeholders.
        output = converter.ConvertSyntax(parser, expr, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifPowerCenter, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifSSIS)

        ' Assign the formatted expression to the grid column.
        If Not exprCol Is Nothing Then
            ' The row's ExpressionInfo is replaced by this fresh object.
            ' DeleteUnusedRuntimeConnections and IsColumnUsedInAnyExpression read it afterwards.
            exprCol.ExpressionInfo = expr
        End If
        ' Returns the placeholder form, which every save path stores either as the Expression
        ' property or on the row.
        Return expr.ExpressionWithPlaceholders

    End Function

#End Region

#Region "Compile and Validate Expression"
    ''' <summary>
    ''' Create the assembly, under the cover, the class is compiled to assembly and stored with the
    ''' the Properties column.
    ''' </summary>
    ''' <param name="exprColList">Input Column list</param>
    ''' <param name="errors">Errors messages</param>
    ''' <param name="testMode">Run under test mode or not.  </param>
    ''' <param name="variableDisp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function GenerateExpressionAssembly(ByVal exprColList As List(Of ExpressionColumn),
                                               ByVal errors As System.Collections.ArrayList,
                                               ByVal testMode As Boolean,
                                               ByVal variableDisp As Microsoft.SqlServer.Dts.Runtime.VariableDispenser,
                                               ByVal connections As Connections,
                                               Optional showDetailedErrors As Boolean = False) As ZENMEFEN.ExpressionEngine.AsmGen

        '1. Going through the column, see if any column is set to aggregation or if get
        '   expression is set.
        '2. Convert all the syntax
        '3. Place all the expression into a list and pass to  Compile-It
        '4. Call the test method and return the result.
        '   If result has error then throw back the expression
        Dim hasAggr As Boolean = False
        Dim isdataflow As Boolean = True

        ' Both flags come from the first row alone, because the loop ends after its first pass. A
        ' task row clears isdataflow, and an aggregator row sets hasAggr.
        For Each ec As ExpressionColumn In exprColList
            If ec.ExpressionMode = ExpressionMode.ExpressionTask Then
                'Return the value of the variable or connection
                isdataflow = False

            End If

            If ec.ExpressionMode = ExpressionMode.Aggregator Then
                hasAggr = True
                Exit For
            End If
            Exit For
        Next

        'Get Expression

        Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser()
        ' Unlike ValidateExpressions, the source language here is fixed by the argument and the
        ' converter keeps its default options.
        Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter()
        Dim fldList As New List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
        Dim listFunctions As New List(Of ZENMEFEN.ExpressionEngine.Token)


        'Perform all test case on it

        For Each ec As ExpressionColumn In exprColList
            'Create an expression object.
            Dim eFieldInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(ec)

            Dim output As String = converter.ConvertSyntax(parser, eFieldInfo, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifPowerCenter, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifSSIS)

            Dim usedColumns As List(Of ExpressionFieldInfo) = Nothing
            Dim usedVariables As List(Of ExpressionFieldInfo) = Nothing
            Dim usedConnections As List(Of ExpressionFieldInfo) = Nothing

            ' Turns placeholders into buffer-index form for execution. Whatever the call leaves in
            ' the three locals is stored on the info for later lookups, such as connection
            ' pruning.
            eFieldInfo.ExpressionWithBufferIndex = ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(eFieldInfo.ExpressionWithPlaceholders, usedColumns, usedVariables, usedConnections, True, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifSSIS, testMode, converter, Nothing, eFieldInfo.IsDataFlowExpr)

            eFieldInfo.UsedColumns = usedColumns
            eFieldInfo.UsedVariables = usedVariables
            eFieldInfo.UsedConnections = usedConnections

            ' Functions used by all rows are accumulated, so one assembly can hold them all.
            listFunctions.AddRange(converter.GetUsedFunctions())


            'Add to loop for additional processing
            fldList.Add(eFieldInfo)
        Next

        ' All rows compile into a single assembly, using the default date format and the SSIS
        ' version from SharedMethods.
        Dim building As New ZENMEFEN.ExpressionEngine.AsmGen(fldList, listFunctions, GetDefaultExpressionEngineDateFormat(), testMode, SharedMethods.SSISVersion)
        ' BlobConverter is shared engine state, so setting it here affects every later evaluation
        ' that converts blob columns.
        EngineHelper.BlobConverter = AddressOf BlobColumnToString
        building.ShowSimpleErrors = Not showDetailedErrors
        building.IsDebugMode = SharedMethods.IsRunningInDesignMode()
        building.IsDataFlowExpression = isdataflow
        building.SupportAggregation = hasAggr

        ' Errors go into the caller's list, and any error returns the builder without an instance
        ' or delegates.
        building.CreateAssembly(testMode, errors, Nothing)

        ' see if any errors were raised by the engine.
        If errors.Count > 0 Then Return building

        'Instantiate the object
        Dim c As Object = building.ClassInstance

        ' The generated class receives the variable dispenser and connections through reflection,
        ' because its type is known only at run time.
        Dim res As Object = c.GetType.InvokeMember("SetVariablesAndConns", _
                                                                System.Reflection.BindingFlags.InvokeMethod, _
                                                                Nothing, c, New Object() {variableDisp, connections})

        ' Task-mode assemblies also run OnTaskInit once, before any delegate is made.
        If isdataflow = False Then
            Dim resInit As Object = c.GetType.InvokeMember("OnTaskInit", _
                                                                    System.Reflection.BindingFlags.InvokeMethod, _
                                                                    Nothing, c, Nothing)

        End If

        'Create the delegate
        For Each ec As ExpressionColumn In exprColList
            ' Each row's delegate binds to the single class instance at the row's
            ' FunctionEntryPoint. GetExpInfoFromOutputCol placed eFieldInfo on the row, so the
            ' engine's entry point is found on ec.ExpressionInfo. Data-flow rows use
            ' ExpressionMethodSignature; task rows use the no-argument signature.
            If isdataflow = True Then
                ec.MethodDelegate = CType([Delegate].CreateDelegate(GetType(ExpressionMethodSignature), c, ec.ExpressionInfo.FunctionEntryPoint), ExpressionMethodSignature)

            Else
                ec.MethodDelegateNoArgs = CType([Delegate].CreateDelegate(GetType(GlobalDeclare.ExpressionMethodSignatureNoArgs), c, ec.ExpressionInfo.FunctionEntryPoint), GlobalDeclare.ExpressionMethodSignatureNoArgs)

            End If
        Next

        Return building

    End Function


    ''' <summary>
    ''' Blob Column convert function
    ''' </summary>
    ''' <param name="column"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BlobColumnToString(ByVal column As Object) As String
        Dim ssisBlobColumn As Microsoft.SqlServer.Dts.Pipeline.BlobColumn = CType(column, Microsoft.SqlServer.Dts.Pipeline.BlobColumn)
        ' Null or DBNull input gives empty text.
        If ssisBlobColumn Is Nothing OrElse CObj(ssisBlobColumn) Is DBNull.Value Then Return String.Empty

        ' Reads the whole blob from offset 0; a length above Integer.MaxValue makes
        ' Convert.ToInt32 throw.
        Dim count As Integer = Convert.ToInt32(ssisBlobColumn.Length)
        Dim bBytes As Byte() = ssisBlobColumn.GetBlobData(0, count)
        Select Case ssisBlobColumn.ColumnInfo.DataType
            ' DT_NTEXT decodes with Encoding.Unicode and DT_TEXT with its column code page. Any
            ' other blob becomes a hex string.
            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT
                Return System.Text.Encoding.Unicode.GetString(bBytes)
            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT
                Return System.Text.Encoding.GetEncoding(ssisBlobColumn.ColumnInfo.CodePage).GetString(bBytes)
            Case Else
                Return ZENMEFEN.ExpressionEngine.EngineHelper.ByteArrayToHexString(bBytes, False)
        End Select
    End Function

    ''' <summary>
    ''' Validate ExpressionColumn for invalid variable name or connection manager name.
    ''' </summary>    
    ''' <param name="exprCol"></param>
    ''' <param name="varCollection"></param>
    ''' <param name="sErr"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidateExpressionColumnForBadConnectionAndVariable(ByVal exprCol As ExpressionColumn, ByVal varCollection As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal connMgrCollection As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal mEvents As Object, ByRef sErr As String) As Boolean

        Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser()
        Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter()
        ' Reuses or attaches the row's ExpressionInfo, so the token tables filled in below stay on
        ' the row.
        Dim eFieldInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(exprCol)
        ' Tokens are left in place, so TokensVariables and TokensConnections hold names exactly as
        ' written.
        converter.Options.ReplaceTokensWithPlaceHolders = False 'Do not replace token 
        converter.ConvertSyntax(parser, eFieldInfo, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifPowerCenter, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifSSIS)

        'Validate variables
        Dim sMsg As String
        ' Tracks names already reported, so each missing name fires one error even when it is used
        ' many times. The table is cleared between the variable pass and the connection pass.
        Dim error404 As New Hashtable
        If varCollection IsNot Nothing Then
            For Each vt As Token In eFieldInfo.TokensVariables.Values
                ' Variable tokens are looked up by their raw text, with no trimming.
                If varCollection.Contains(vt.RawString) = False Then
                    If Not error404.ContainsKey(vt.RawString) Then
                        sMsg = String.Format("Variable [{0}] not found in the Variable collection.", vt.RawString)
                        FireError(mEvents, "ExpressionTask", sMsg)
                        sErr &= sMsg & vbCrLf
                        error404.Add(vt.RawString, "")
                    End If
                End If
            Next
        End If

        error404.Clear()

        If connMgrCollection IsNot Nothing Then
            For Each ct As Token In eFieldInfo.TokensConnections.Values
                ' Connection tokens are trimmed of "@", "[" and "]" before lookup; for example,
                ' "@[Src]" is checked as "Src" and, if missing, reported as "Connection [Src] not
                ' found in the Connection collection."
                Dim cName = ct.RawString.Trim("@[]".ToCharArray)
                If connMgrCollection.Contains(cName) = False Then
                    If Not error404.ContainsKey(cName) Then
                        sMsg = String.Format("Connection [{0}] not found in the Connection collection.", cName)
                        FireError(mEvents, "ExpressionTask", sMsg)
                        sErr &= sMsg & vbCrLf
                        error404.Add(cName, "")
                    End If
                End If
            Next
        End If

        ' sErr is ByRef and only ever appended to, so text already passed in also makes the result
        ' False.
        If String.IsNullOrEmpty(sErr) = False Then sErr = sErr.Trim()
        If String.IsNullOrEmpty(sErr) = True Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary> Call Events.Error with the appropriot source and variant-datatype-message
    ''' </summary>
    ''' <param name="events">  </param>
    ''' <param name="src">Source, use enumrated constants whre possible. Can be NULL or empty.</param>
    ''' <param name="msg">Message to log </param> 
    ''' <remarks></remarks>
    Public Sub FireError(ByVal events As Object, ByVal src As String, ByVal msg As String)
        ' Dispatches by runtime type: package events, pipeline metadata, or the console when
        ' neither matches, which includes Nothing.
        If TypeOf (events) Is Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents Then
            Dim component As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents = CType(events, Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)
            ' The returned flag is not used.
            Dim success As Boolean = component.FireError(0, src, msg, "", 0)
        ElseIf TypeOf (events) Is Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 Then
            Dim component As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100 = CType(events, Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)
            Dim cancel As Boolean = False
            ' cancel is passed by reference and not read afterwards.
            component.FireError(0, src, msg, "", 0, cancel)
        Else
            System.Console.WriteLine(msg)
        End If
    End Sub

    ''' <summary>
    ''' This is the method that performs validation of the expression
    ''' </summary>
    ''' <param name="sWarnings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValidateExpressions(ByVal exprMode As ExpressionMode,
                                        ByVal allGridColumns As List(Of ExpressionColumn),
                                        ByVal exprColsToValidate As List(Of ExpressionColumn),
                                        ByVal forceValidate As Boolean,
                                        ByVal performCompileTest As Boolean,
                                        ByVal performExecuteTest As Boolean,
                                        ByVal individualCompiletest As Boolean,
                                        ByRef resultValOrErr As Object,
                                        ByRef sWarnings As String,
                                        ByRef sCompileMessage As String,
                                        ByVal inColList As List(Of ExpressionFieldInfo),
                                        ByVal inVarList As List(Of ExpressionFieldInfo),
                                        ByVal inConnList As List(Of ExpressionFieldInfo),
                                        ByVal testMode As Boolean, ByVal filterText As String, ByVal testArg As TestingArg, ByVal connectionList As Connections,
                                        Optional ByVal useFriendlyExprForValidate As Boolean = True, Optional ByVal showDetailedErrors As Boolean = False,
                                        Optional validateLineageID As Boolean = False) As Boolean

        '6. Perform compile test
        '7. Perform execute test, or show the compile error return
        Dim building As ZENMEFEN.ExpressionEngine.AsmGen = Nothing
        ' Starts as True; each check below can only clear it, and the final return reports it.
        Dim validateSuccessFlg As Boolean = True
        Try

            Dim colList As New List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)

            Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser()
            Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter()
            Dim errorsList As New System.Collections.ArrayList()

            ''Make sure we have required column before performing validation for each collection
            ValidateForDuplicateName(allGridColumns, exprColsToValidate, inColList, validateSuccessFlg)
            ' Only derived columns share the buffer with the upstream columns (aggregator and split
            ' outputs may reuse their names), and only the editor's rows carry their column action;
            ' rows read back from metadata (validateLineageID) would show replaced columns as clashes.
            If exprMode = ExpressionMode.DerivedColumn AndAlso Not validateLineageID AndAlso allGridColumns IsNot Nothing AndAlso inColList IsNot Nothing Then
                ValidateVariableColNameOnGrid(allGridColumns, validateSuccessFlg, inColList)
            End If
            ' Name problems stop validation before any conversion or compile work is done.
            If validateSuccessFlg = False Then Return False

            ' Lineage checks apply only to rows read back from metadata. A failure returns one
            ' general message, while the details go to the failing row's ErrorText.
            If validateLineageID Then
                ValidateForInvalidLineageID(allGridColumns, exprColsToValidate, inColList, validateSuccessFlg)
                If validateSuccessFlg = False Then
                    sCompileMessage = "One or more column names are invalid or you're using a function without ()"
                    Return False
                End If
            End If

            ' Assign the parser options.
            converter.Options.ReplacePlaceHoldersWithTestBufferIndex = True
            ' During conversion, test buffer indexes replace placeholders and identifiers are
            ' checked against the input lists.
            converter.Options.ValidateIdentifiers = True 'This is for validation purpose.

            If Not testArg Is Nothing Then
                If testArg.SetTestSourceLanguage Then
                    ' A test argument can switch the source language that
                    ' ValidateIndividualExpressionColumn passes to ConvertSyntax.
                    converter.SourceLanguage = testArg.SourceLanguage
                End If
            End If

            ' Set the lists of variables, columns, and connections that the parser
            ' uses to write the data types and literal values in the expression.
            converter.InputPorts = inColList
            converter.InputVariables = inVarList
            converter.InputConnections = inConnList

            'Process Expression per column

            Dim listFunctions As New List(Of ZENMEFEN.ExpressionEngine.Token)
            'Perform all test case on it

            For Each ec As ExpressionColumn In exprColsToValidate
                ' When a filter is given, rows whose expression does not contain it are skipped;
                ' the comparison ignores case, so the filter "Len" matches "LEN(Name)".
                If String.IsNullOrEmpty(filterText) OrElse ec.Expression.ToLower.Contains(filterText.ToLower()) Then
                    ' Unless validation is forced, only rows that are invalid or dirty are
                    ' revalidated. Clean, valid rows keep their state and are not added to
                    ' colList, so a batch compile covers only the revalidated rows.
                    If forceValidate OrElse Not ec.IsValid OrElse ec.IsDirty Then
                        If String.IsNullOrEmpty(ec.Expression) Then
                            ec.IsValid = False
                            ec.ErrorText = "Expression cannot be blank"
                            validateSuccessFlg = False
                            Continue For
                        End If
                        Dim isValIDate As Boolean = True
                        If exprMode <> ExpressionMode.ExpressionTask Then
                            ' Type, length, precision and scale are checked only for data-flow
                            ' rows.
                            ValidateExpressionColumnSetting(isValIDate, ec)
                            If isValIDate = False Then
                                validateSuccessFlg = False
                                Continue For
                            End If
                        End If

                        'eFieldInfo
                        Dim eFieldInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(ec)
                        Dim executeIndividualCompileTest As Boolean = individualCompiletest

                        '------ Get RowExpression
                        If ec.ExpressionMode = ExpressionMode.ExpressionTask Then
                            ' Task rows use SortOrder as the lineage id and have no buffer, as in
                            ' GetExpInfoFromOutputCol.
                            eFieldInfo.LineageID = CType(ec.SortOrder, Integer)
                            eFieldInfo.BufferIndex = -1

                        End If

                        ' Conversion errors are recorded on the row and in sCompileMessage, and
                        ' the row is then skipped.
                        If ValidateIndividualExpressionColumn(listFunctions, executeIndividualCompileTest, colList, sCompileMessage, parser, converter, validateSuccessFlg, ec, eFieldInfo, executeIndividualCompileTest, testMode, useFriendlyExprForValidate) = False Then
                            Continue For
                        End If


                        'Perform Individual Compile test
                        If performCompileTest Then
                            If individualCompiletest Then
                                If Not testArg Is Nothing Then
                                    testArg.CompileStart = Now
                                End If
                                ' Individual mode builds one assembly per row. The previous
                                ' assembly is disposed first, and the last one is disposed in
                                ' Finally.
                                If Not building Is Nothing Then building.Dispose()
                                errorsList.Clear()
                                building = GetAssemblyForExpressionValidation(exprMode, colList, errorsList, validateSuccessFlg, listFunctions, ec, allGridColumns, showDetailedErrors)

                                If Not testArg Is Nothing Then
                                    testArg.CompileEnd = Now
                                End If
                                ' Only the first compile error is shown on the row.
                                If errorsList.Count > 0 Then
                                    ec.IsValid = False
                                    ec.ErrorText = errorsList.Item(0).ToString()
                                    validateSuccessFlg = False
                                    Continue For
                                End If
                            End If

                        End If

                        'Perform execute
                        If (performCompileTest AndAlso individualCompiletest) Then
                            If performExecuteTest Then
                                ' Execute tests run against the row's own assembly right after it
                                ' compiles.
                                ValidateIndividualExpressionColumnForExecuteTest(errorsList, building, ec, eFieldInfo, resultValOrErr, Nothing, Nothing, testArg, connectionList, showDetailedErrors)
                            End If
                        End If


                        ' Rows are marked valid here only when no compile was requested or they
                        ' were compiled individually. With a batch compile, they wait for the
                        ' combined result below.
                        If performCompileTest = False OrElse (performCompileTest AndAlso individualCompiletest = True) Then
                            ec.IsValid = True
                            ec.ErrorText = ""
                            ec.IsDirty = False
                        End If

                    End If
                End If
            Next


            'Compile all expressions together
            If validateSuccessFlg AndAlso individualCompiletest = False Then
                If performCompileTest Then
                    errorsList.Clear()
                    building = GetAssemblyForExpressionValidation(exprMode, colList, errorsList, validateSuccessFlg, listFunctions, Nothing, allGridColumns, showDetailedErrors)
                    If performExecuteTest Then
                        If errorsList.Count = 0 Then
                            If Not testArg Is Nothing Then
                                testArg.CompileCheckOK = True
                            End If
                            Dim resultList As New ArrayList
                            For Each newInColumn As ExpressionColumn In exprColsToValidate
                                Dim testResult As Boolean = True
                                ' Rows with DisableExpressionTest are not executed and count as
                                ' passed.
                                If newInColumn.DisableExpressionTest = False Then
                                    resultList.Clear()
                                    ValidateIndividualExpressionColumnForExecuteTest(resultList, building, newInColumn, newInColumn.ExpressionInfo, resultValOrErr, Nothing, testResult, testArg, connectionList, showDetailedErrors)
                                End If
                                If testResult = False Then
                                    validateSuccessFlg = False
                                Else
                                    ' The result is reset after each passing row, so a failure's
                                    ' message survives only if no passing row follows it.
                                    resultValOrErr = Nothing
                                End If
                            Next
                            If Not testArg Is Nothing Then
                                testArg.ExecutionCheckOK = True
                            End If
                        End If
                    End If

                    ' Compile errors fail the whole run, with one message listing all of them.
                    If errorsList.Count > 0 Then
                        If Not testArg Is Nothing Then
                            testArg.CompileCheckOK = False
                        End If
                        sCompileMessage = "Failed to compile one or more expression(s). " & ErrMsgFromList(errorsList)
                        Return False
                    Else
                        If Not testArg Is Nothing Then
                            testArg.CompileCheckOK = True
                        End If
                        Dim ec As ExpressionColumn
                        ' A successful compile marks every row in the validation list valid,
                        ' including rows skipped by the filter or left clean above.
                        For Each ec In exprColsToValidate
                            ec.IsValid = True
                            ec.ErrorText = ""
                            ec.IsDirty = False
                        Next
                        ' Execute failures can still make the result False even though the rows
                        ' were marked valid.
                        Return validateSuccessFlg
                    End If
                End If
            End If

            sCompileMessage = sCompileMessage.Trim()
            Return validateSuccessFlg
        Catch ex As Exception
            ' Any exception becomes the compile message and a False result.
            sCompileMessage = ex.Message
            Return False
        Finally
            ' Disposes the last assembly built, in either mode.
            If Not building Is Nothing Then building.Dispose()
        End Try

    End Function

    Private Function ValidateIndividualExpressionColumnForExecuteTest(ByVal sErrors As System.Collections.ArrayList, assembly As AsmGen, ByVal ec As ExpressionColumn, ByVal eFieldInfo As ExpressionFieldInfo, ByRef possibleResultVal As Object, ByRef sWarnings As String, ByRef ExecuteTest As Boolean, testArg As TestingArg, currentConnection As Connections, Optional showDetailedErrors As Boolean = False) As Object

        ' Before TestExpression runs, SetVariablesAndConns gives the instance Nothing for
        ' variables and the caller's connections.
        Dim errList As New System.Collections.ArrayList
        Dim possibleResultValOrErr As String = ""

        '----Perform Execute or Get compile.  Set to execute
        Dim res As Object = assembly.ClassInstance.GetType().InvokeMember("SetVariablesAndConns", System.Reflection.BindingFlags.InvokeMethod, Nothing, assembly.ClassInstance, New Object() {Nothing, currentConnection})

        assembly.ShowSimpleErrors = Not showDetailedErrors
        ' TestExpression fills sErrors and errList, and both lists feed the warning text.
        Dim result As Object = assembly.TestExpression(eFieldInfo, sErrors, errList, testArg)

        ' Messages from both lists are joined one per line; with no messages, the row's
        ' WarningText is cleared.
        If errList.Count > 0 OrElse sErrors.Count > 0 Then
            possibleResultValOrErr = ErrMsgFromList(sErrors)
            possibleResultValOrErr &= ErrMsgFromList(errList)
            If Not String.IsNullOrEmpty(possibleResultValOrErr) Then
                ec.WarningText = possibleResultValOrErr
                sWarnings = possibleResultValOrErr
            Else
                ec.WarningText = ""
            End If
        Else
            ec.WarningText = ""
        End If

        'Validate and run test here.
        If result Is Nothing Then
            ' A Nothing result with errors fails the test, while a Nothing result without errors
            ' reports "<NULL>". An empty string reports "<BLANK>", and any other result is
            ' returned as it is.
            If sErrors.Count > 0 Then
                possibleResultVal = "Test Failed with the following error(s) or warning(s). " & vbCrLf & possibleResultValOrErr
                ExecuteTest = False
            Else
                possibleResultVal = "<NULL>"
            End If
        Else
            If TypeOf (result) Is String AndAlso String.IsNullOrEmpty(Convert.ToString(result)) = True Then
                possibleResultVal = "<BLANK>"
            Else
                possibleResultVal = result
            End If
        End If

        ' When an assert is enabled, it receives the raw result and the message text; its outcome
        ' is not used here.
        If Not ec.AssertInfo Is Nothing Then
            If ec.AssertInfo.Enabled = True Then
                ec.AssertInfo.Result = result
                If Not String.IsNullOrEmpty(possibleResultValOrErr) Then
                    ec.AssertInfo.Message = possibleResultValOrErr & " "
                Else
                    ec.AssertInfo.Message = String.Empty
                End If

                Dim bAssert As Boolean = ec.AssertInfo.Assert()

            End If
        End If

        Return possibleResultVal

    End Function

    Private Function GetAssemblyForExpressionValidation(ByVal exprMode As ExpressionMode, ByVal listExpressionField As List(Of ExpressionFieldInfo),
                                                        ByVal list As System.Collections.ArrayList,
                                                        ByRef validateSuccessFlg As Boolean,
                                                        ByVal listFunctions As List(Of Token),
                                                        ByVal ec As ExpressionColumn,
                                                        ByVal allGridColumns As List(Of ExpressionColumn),
                                                        Optional showDetailedErrors As Boolean = False) As ZENMEFEN.ExpressionEngine.AsmGen
        ' Sorts the caller's list in place by SortOrder before building, so the assembly sees the
        ' rows in evaluation order.
        SortExpressionFieldinfos(listExpressionField)

        ' True builds the assembly in test mode.
        Dim building As New ZENMEFEN.ExpressionEngine.AsmGen(listExpressionField, listFunctions, GetDefaultExpressionEngineDateFormat(), True, SharedMethods.SSISVersion)
        EngineHelper.BlobConverter = AddressOf BlobColumnToString

        Dim sErr As String = ""
        ' Aggregation is supported only for Aggregator, and every mode except the expression task
        ' builds a data-flow expression.
        building.SupportAggregation = exprMode = ExpressionMode.Aggregator
        building.IsDataFlowExpression = Not exprMode = ExpressionMode.ExpressionTask
        building.ShowSimpleErrors = Not showDetailedErrors

        Dim expFieldInfo As ExpressionFieldInfo = Nothing
        ' A row narrows compilation to its own field info, which is individual mode; Nothing
        ' builds the whole list, which is batch mode.
        If ec IsNot Nothing Then
            Select Case exprMode
                Case ExpressionMode.ExpressionTask
                    expFieldInfo = ec.ExpressionInfo
                Case Else
                    expFieldInfo = ec.ExpressionInfo
            End Select
        End If
        building.CreateAssembly(True, list, expFieldInfo)
        ' Errors mark the row invalid, with all messages joined, and clear the success flag.
        If Not list Is Nothing AndAlso list.Count > 0 Then
            sErr = ErrMsgFromList(list)
            If Not String.IsNullOrEmpty(sErr) Then
                If ec IsNot Nothing Then
                    ec.IsValid = False
                    ec.ErrorText = sErr
                End If
                validateSuccessFlg = False
            End If
        End If

        Return building

    End Function

    Private Function ValidateIndividualExpressionColumn(ByRef fullfunctionList As List(Of ZENMEFEN.ExpressionEngine.Token),
                                                        ByVal bIndividualExprColumnTest As Boolean,
                                                        ByRef colList As List(Of ExpressionFieldInfo),
                                                        ByRef sCompileMessage As String,
                                                        ByVal parser As ZENMEFEN.ExpressionEngine.ExpressionParser,
                                                        ByVal converter As ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter,
                                                        ByRef validateSuccessFlg As Boolean,
                                                        ByVal ec As ExpressionColumn,
                                                        ByVal eFieldInfo As ExpressionFieldInfo,
                                                        ByVal bIndividualColumTest As Boolean,
                                                        ByVal bTestMode As Boolean,
                                                        Optional ByVal useFriendlyExprForValidate As Boolean = True) As Boolean
        'Get expression cannot be blank
        'Compile

        Dim success As Boolean = True
        Dim output As String
        'also, let the parser know whether to include friendly expressions in the
        'validation.
        converter.Options.UseFriendlyExpressionForValidation = useFriendlyExprForValidate
        ' Converts from the converter's current source language, which ValidateExpressions may
        ' have set from the test argument.
        output = converter.ConvertSyntax(parser, eFieldInfo, converter.SourceLanguage, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.ifSSIS)
        'Assign the formatted expression to the grid column.
        ec.ExpressionWithPlaceHolders = eFieldInfo.ExpressionNew
        ' Converter errors are joined into the row's ErrorText and appended to sCompileMessage as
        ' "Name: errors".
        If converter.Errors.Count > 0 Then
            Dim errStr As String = ""
            errStr = ErrMsgFromList(converter.Errors)
            If Not String.IsNullOrEmpty(errStr) Then
                ec.IsValid = False
                ec.ErrorText = errStr
                sCompileMessage &= ec.Name & ": " & errStr & ControlChars.NewLine
                validateSuccessFlg = False
                success = False
            End If
        End If
        If success Then
            ' In individual mode, colList restarts with this row and the function list is replaced
            ' by this row's functions. In batch mode and in recursive calls, the functions are
            ' appended instead.
            If bIndividualExprColumnTest Then
                colList.Clear()
                fullfunctionList = converter.GetUsedFunctions()
            Else
                Dim listFunctions = converter.GetUsedFunctions()
                For Each item In listFunctions
                    fullfunctionList.Add(item)
                Next
            End If
            ' The row's info is added so that the assembly compiles it.
            colList.Add(eFieldInfo)

            ' For individual tests, variable columns used by the expression are validated and
            ' added too, because the single-row assembly must contain them. The recursive call
            ' passes False, so colList is not cleared again.
            If bIndividualColumTest Then
                If Not eFieldInfo.UsedColumns Is Nothing AndAlso eFieldInfo.UsedColumns.Count > 0 Then
                    For Each column As ExpressionFieldInfo In eFieldInfo.UsedColumns
                        If column.IsVariableColumn Then
                            ' A variable column that refers to its own name is skipped; the names
                            ' are matched ignoring case.
                            If eFieldInfo.IsVariableColumn AndAlso column.Name.ToLower = eFieldInfo.Name.ToLower() Then Continue For

                            If ValidateIndividualExpressionColumn(fullfunctionList, False, colList, sCompileMessage, parser, converter, validateSuccessFlg, ec, column, bIndividualColumTest, bTestMode, useFriendlyExprForValidate) = False Then
                                'Not continunning with the next record because one fails.
                                success = False
                                ' One failing dependency fails this row and stops checking the
                                ' rest.
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return success

    End Function

#End Region

#Region "BLL Validation"

    Public Sub ValidateForDuplicateName(ByVal gridColsMasterList As List(Of ExpressionColumn), ByVal colsToValidate As List(Of ExpressionColumn), ByVal inColList As List(Of ExpressionFieldInfo), ByRef suceessFlag As Boolean)

        Dim exprCol As ExpressionColumn = Nothing
        ' The first row's mode decides: lists whose first row is an expression-task row skip the
        ' name check and succeed.
        If colsToValidate.Count > 0 Then exprCol = colsToValidate(0)

        If Not exprCol Is Nothing Then
            If exprCol.ExpressionMode = ExpressionMode.ExpressionTask Then
                suceessFlag = True
                Exit Sub
            End If
        End If


        ' All other lists are checked for duplicate names within the grid.
        ValidateColumNameInUpstream(gridColsMasterList, colsToValidate, suceessFlag)
    End Sub

    ''' <summary>
    ''' Make sure that all lineage IDs used in the expressions exist upstream.
    ''' </summary>
    ''' <param name="gridColsMasterList">Complete list of columns in the grid (including columns even if it's going to be deleted)</param>
    ''' <param name="colsToValidate"></param>
    ''' <param name="inColList"></param>
    ''' <param name="suceessFlag"></param>
    ''' <remarks></remarks>
    Public Sub ValidateForInvalidLineageID(ByVal gridColsMasterList As List(Of ExpressionColumn), ByVal colsToValidate As List(Of ExpressionColumn), ByVal inColList As List(Of ExpressionFieldInfo), ByRef suceessFlag As Boolean)

        Dim exprCol As ExpressionColumn = Nothing
        If colsToValidate Is Nothing = False Then
            If colsToValidate.Count > 0 Then exprCol = colsToValidate(0)
        End If


        ' As in ValidateForDuplicateName, lists whose first row is an expression-task row pass
        ' without checking.
        If Not exprCol Is Nothing Then
            If exprCol.ExpressionMode = ExpressionMode.ExpressionTask Then
                suceessFlag = True
                Exit Sub
            End If
        End If

        suceessFlag = True

        If gridColsMasterList Is Nothing = False Then

            Dim i As Integer
            Dim ec As ExpressionColumn

            ' Holds upstream lineage ids greater than zero only; the catch ignores duplicates, so
            ' the first info is kept.
            Dim df As New Dictionary(Of Integer, ExpressionFieldInfo)

            'Add all the in columns.
            For Each f As ExpressionFieldInfo In inColList
                Try
                    If f.LineageID > 0 Then
                        df.Add(f.LineageID, f)
                    End If
                Catch ex As Exception

                End Try
            Next

            ' Matches placeholders that open with "<<%", carry a name, a separator and an id, and
            ' close with "%>>". Group 1 is the name, and group 2 is the id: either a prefix
            ' character followed by digits, or a braced run of hex digits and hyphens.
            Dim regex As New System.Text.RegularExpressions.Regex("<<%(.*?)\x7c\x7c(((\x23|\-)\d*)|(\{[a-f0-9\-]*\}))%>>", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
            Dim bEvaluateLinageID = False
            ' Rows are scanned from last to first, and the scan stops at the first row with an
            ' unknown id, so at most one row is marked.
            For i = gridColsMasterList.Count - 1 To 0 Step -1
                ec = gridColsMasterList(i)

                Dim matches As System.Text.RegularExpressions.MatchCollection = regex.Matches(ec.ExpressionWithPlaceHolders)
                Dim name As String = String.Empty
                Dim lineageIDstring = String.Empty
                Dim lineageidOnly As String = String.Empty
                If matches IsNot Nothing AndAlso matches.Count > 0 Then
                    For Each m As System.Text.RegularExpressions.Match In matches
                        lineageIDstring = m.Groups(2).Value
                        ' Removes "#", "{" and "}" from the ends, so "#57" becomes "57" and a
                        ' braced token becomes its inner text, which then fails the integer parse.
                        lineageidOnly = lineageIDstring.Trim(("#{}").ToCharArray())

                        'This check should be applied to output only not on derived column.
                        'eg. <<getvariable...#-100 is allow
                        Dim parsedLineageId As Integer
                        ' An id counts as missing when it is 0, is not an integer, or is not among
                        ' the upstream ids. For example, "<<%Amount||#57%>>" with no upstream
                        ' column 57 marks the row with Column Name [Amount] and LineageID [57].
                        If lineageidOnly = "0" OrElse Integer.TryParse(lineageidOnly, parsedLineageId) = False OrElse df.ContainsKey(parsedLineageId) = False Then
                            'this ignores -100 linages

                            If Not lineageIDstring.StartsWith("-") Then ' Ignore any lineage for variable column  
                                ' Reached only for ids that do not start with "-", so
                                ' variable-column ids such as -100 never fail; the name is kept
                                ' for the message.
                                name = m.Groups(1).Value

                                'eg <<DBType. Is invalid and ignored here
                                Dim bIsDBTypeString As Boolean = False
                                Try
                                    ' Placeholders whose name contains "dbtype." are not treated
                                    ' as column references.
                                    If name.ToLower.Contains("dbtype.") Then
                                        bIsDBTypeString = True
                                    End If
                                Catch ex As Exception
                                    bIsDBTypeString = False
                                End Try

                                If bIsDBTypeString = False Then
                                    bEvaluateLinageID = True
                                    Exit For
                                End If
                            End If
                        End If


                    Next

                End If

                ' The row is marked invalid and dirty, so it is revalidated next time, and the
                ' scan ends.
                If bEvaluateLinageID Then
                    ec.ErrorText = String.Format("Column Name [{0}] with LineageID [{1}] not found in upstream. To fix this error Open transform UI -> Click validate and if no errors listed then click OK to save expressions.", name, lineageidOnly)
                    ec.IsValid = False
                    ec.IsDirty = True
                    suceessFlag = False
                    Exit For
                End If

            Next i
            If bEvaluateLinageID Then
                suceessFlag = False
            End If

        End If


    End Sub

    ''' <summary>
    ''' Validates a collection of gridColumns for setting. 
    ''' </summary>
    ''' <param name="suceessFlag"></param>
    ''' <param name="ec"></param>
    ''' <remarks></remarks>
    ''' <example>
    ''' Check for decimal column and column name. Ex DECIMAL(38,40) is invalid. Also checking for empty column name.
    ''' </example>
    Private Sub ValidateExpressionColumnSetting(ByRef suceessFlag As Boolean, ByVal ec As ExpressionColumn)
        'we should check to see if scale is valid.
        If ec.DataType = Enums.DataTypeEnum.DT_DBTIME2 OrElse ec.DataType = Enums.DataTypeEnum.DT_DBTIMESTAMP2 OrElse ec.DataType = Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET Then
            Dim Precisionscale As Boolean = False
            ' DT_DBTIME2, DT_DBTIMESTAMP2 and DT_DBTIMESTAMPOFFSET accept scale 0 to 7, so a scale
            ' of 8 fails.
            If ec.Scale < 0 OrElse ec.Scale > 7 Then
                ec.ErrorText = "Scale must be between 0 and 7"
                Precisionscale = True
            End If

            If Precisionscale = True Then
                ec.IsValid = False
                suceessFlag = False
            End If

        End If
        'make sure the scale is less than the precision and the precision does not exceed 28
        If ec.DataType = Enums.DataTypeEnum.DT_NUMERIC OrElse ec.DataType = Enums.DataTypeEnum.DT_DECIMAL Then
            Dim Precisionscale As Boolean = False
            ' For DT_NUMERIC, precision must be 1 to 38 and scale at most the precision, so
            ' NUMERIC(10,12) gives "Scale must be between 0 and 10". For DT_DECIMAL, only scale 0
            ' to 28 is checked. Only the first failing rule sets ErrorText.
            If ec.DataType = Enums.DataTypeEnum.DT_NUMERIC AndAlso (ec.Precision <= 0 OrElse ec.Precision > 38) Then
                ec.ErrorText = "Precision must be between 1 and 38"
                Precisionscale = True
            ElseIf ec.DataType = Enums.DataTypeEnum.DT_NUMERIC AndAlso ec.Scale > ec.Precision Then
                ec.ErrorText = "Scale must be between 0 and " & ec.Precision
                Precisionscale = True
            ElseIf ec.DataType = Enums.DataTypeEnum.DT_DECIMAL AndAlso (ec.Scale < 0 OrElse ec.Scale > 28) Then
                ec.ErrorText = "Scale must be between 0 and 28"
                Precisionscale = True
            End If

            If Precisionscale = True Then
                ec.IsValid = False
                suceessFlag = False
            End If
        End If

        'Make sure length is valid
        If ec.DataType = Enums.DataTypeEnum.DT_STR OrElse ec.DataType = Enums.DataTypeEnum.DT_WSTR OrElse ec.DataType = Enums.DataTypeEnum.DT_BYTES Then
            Dim bIsLenghtError = False
            ' DT_STR and DT_BYTES allow length 1 to 8000, and DT_WSTR allows 1 to 4000. A DT_STR
            ' with a valid length still fails when its code page is 0.
            If (ec.DataType = Enums.DataTypeEnum.DT_STR OrElse ec.DataType = Enums.DataTypeEnum.DT_BYTES) AndAlso (ec.Length <= 0 OrElse ec.Length > 8000) Then
                ec.ErrorText = "The length must be between 1 and 8000"
                bIsLenghtError = True
            ElseIf ec.DataType = Enums.DataTypeEnum.DT_WSTR AndAlso (ec.Length <= 0 OrElse ec.Length > 4000) Then
                ec.ErrorText = "The length must be between 1 and 4000"
                bIsLenghtError = True
            ElseIf ec.DataType = Enums.DataTypeEnum.DT_STR AndAlso ec.CodePage = 0 Then
                ec.ErrorText = "CodePage is invalid. Default is 1252."
                bIsLenghtError = True
            End If

            If bIsLenghtError = True Then
                ' The flag is only ever cleared here, so callers must start it as True.
                ec.IsValid = False
                suceessFlag = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates for duplicate colun name within the grid.
    ''' </summary>
    ''' <param name="gridColsMasterList"></param>
    ''' <param name="colsToValidate"></param>
    ''' <param name="suceessFlag"></param>
    ''' <remarks></remarks>
    Private Sub ValidateColumNameInUpstream(ByVal gridColsMasterList As List(Of ExpressionColumn), ByVal colsToValidate As List(Of ExpressionColumn), ByRef suceessFlag As Boolean)

        ' Starts as True, and any duplicate clears it.
        suceessFlag = True
        If gridColsMasterList Is Nothing = False Then

            Dim i As Integer
            Dim targetCol As ExpressionColumn
            Dim duplicateColList As New Hashtable
            For Each targetCol In colsToValidate
                ' The first task-mode row ends the whole check and leaves the flag True.
                If targetCol.ExpressionMode = ExpressionMode.ExpressionTask Then
                    Exit Sub
                End If

                ' Once a name has been flagged, later targets with the same name are skipped and
                ' keep their earlier state.
                If duplicateColList.ContainsKey(targetCol.Name.ToLower()) = False Then
                    Dim ec As ExpressionColumn
                    For i = gridColsMasterList.Count - 1 To 0 Step -1
                        ec = gridColsMasterList(i)
                        ' Rows are told apart by SortOrder, so a row never matches itself. Two
                        ' rows with the same name, compared ignoring case, and different SortOrder
                        ' values are duplicates.
                        If ec.SortOrder <> targetCol.SortOrder AndAlso ec.Name.ToLower() = targetCol.Name.ToLower() Then
                            targetCol.ErrorText = "Duplicate column name [" & targetCol.Name & "]."
                            targetCol.IsValid = False
                            targetCol.IsDirty = True
                            suceessFlag = False
                            duplicateColList.Add(targetCol.Name.ToLower(), "")
                            Exit For
                        End If

                        ' A stale duplicate error is cleared while the scan passes rows that do
                        ' not match. If a duplicate is met later in the scan, the error is set
                        ' again, so the final state shows whether any duplicate exists.
                        If String.IsNullOrEmpty(targetCol.ErrorText) = False AndAlso targetCol.ErrorText.StartsWith(ERR_DUPLICATE_COL) Then
                            targetCol.ErrorText = ""
                            targetCol.IsValid = True
                            targetCol.IsDirty = False
                        End If
                    Next

                End If

            Next

        End If

    End Sub


    ''' <summary>
    ''' Validates for the same column name in upstream of the grid
    ''' </summary>
    ''' <param name="gridColsMasterList"></param>
    ''' <param name="suceessFlag"></param>
    ''' <param name="inColList"></param>
    ''' <remarks></remarks>
    Private Sub ValidateVariableColNameOnGrid(ByVal gridColsMasterList As List(Of ExpressionColumn), ByRef suceessFlag As Boolean, ByVal inColList As List(Of ExpressionFieldInfo))

        'Make sure variable column name do not match with the col in grid. 
        Dim inColDict As New Dictionary(Of String, ExpressionFieldInfo)
        ' Only upstream non-variable columns can clash, and the first info for each lowercase name
        ' is kept.
        For Each fi As ExpressionFieldInfo In inColList

            'Only variable column are allowed to override.
            If fi.IsVariableColumn = False Then
                If inColDict.ContainsKey(fi.Name.ToLower()) = False Then
                    inColDict.Add(fi.Name.ToLower(), fi)
                End If
            End If
        Next


        For Each ec As ExpressionColumn In gridColsMasterList
            If ec.ExpressionMode = ExpressionMode.ExpressionTask Then
                ' A task-mode row ends the check.
                Exit Sub
            End If
            ' Row names are trimmed and lowercased before lookup. A clash also needs a different
            ' lineage id, so a row carrying the upstream column's own lineage id does not clash.
            If inColDict.ContainsKey(ec.Name.Trim.ToLower) Then
                If ec.LineageID <> inColDict(ec.Name.Trim.ToLower).LineageID Then
                    Dim actionName As String = String.Empty
                    'action name 
                    If ec.IsVarColumnAction() Then
                        actionName = "VariableColumn"
                    ElseIf ec.IsReplaceColumnAction() Then
                        actionName = "ReplaceColumn"
                    ElseIf ec.IsNewColumnAction() Then
                        actionName = "OutputColumn"
                    End If

                    'Special Case for Replace Column: 
                    'If there are two replace column being replced to the same output column 
                    'Example Replace Column(C1) = BinaryString, Replace Column (C1) = BinaryString
                    'Then it will throw error if you compare with variable column list.
                    'So we need to check if the replace column is compared with itself which it should not.
                    If ec.IsReplaceColumnAction Then
                        ' A replace row whose name is unique in the grid may keep its upstream
                        ' name; it is flagged only when another grid row uses the same name.
                        Dim bFound = False
                        For Each gridCol In gridColsMasterList
                            If gridCol.Equals(ec) = False AndAlso ec.Name.ToLower() = gridCol.Name.ToLower() Then
                                bFound = True
                                Exit For
                            End If
                        Next
                        If bFound = False Then
                            Continue For
                        End If
                    End If
                    ' The message names the upstream SourceComponent and the row's action, such as
                    ' OutputColumn for a new column.
                    ec.ErrorText = "Duplicate column name [" & ec.Name & "] found in upstream. Upstream column originated from [" & inColDict(ec.Name.Trim.ToLower).SourceComponent & "] using same name as [" & ec.Name & "]. Please use different name for [" & actionName & "] action."
                    ec.IsValid = False
                    ec.IsDirty = True
                    suceessFlag = False
                End If
            End If
        Next



    End Sub

    Public Function GetDefaultExpressionEngineDateFormat() As String
        ' Passes through the engine's default date format, which is also used when building
        ' assemblies here.
        Return ZENMEFEN.ExpressionEngine.AsmGen.GetDefaultExpressionEngineDateFormat()
    End Function

    Public Function ErrMsgFromList(ByVal errList As System.Collections.ArrayList) As String
        If errList Is Nothing Then
            ' Nothing in gives Nothing out, and an empty list gives empty text.
            Return Nothing
        End If
        Dim sTmp As String = ""
        For Each s As String In errList
            ' Each message ends with a newline, so the joined text keeps one message per line.
            sTmp &= s & ControlChars.NewLine
        Next
        Return sTmp
    End Function

#End Region

End Module
