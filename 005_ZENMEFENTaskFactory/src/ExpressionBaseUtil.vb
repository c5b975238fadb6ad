Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.ExpressionEngine
Imports Microsoft.SqlServer.Dts.Pipeline
Imports ZENMEFEN.TaskFactory.ExpressionTask
''' <summary>
''' Module members are shared by every caller, including the lastRowIndex counter below.
''' </summary>
Public Module ExpressionBaseUtil
    ''' <summary>
    ''' Prefix of every duplicate-name message built in this module;
    ''' ValidateForDuplicateNameWithInGrid tests ErrorText with StartsWith against it to recognise a
    ''' message it wrote earlier.
    ''' </summary>
    Public Const ERR_DUPLICATE_COL As String = "Duplicate column name"
#Region "Save Expression Info From grid To MetaData or TaskHost"    
    ''' <summary>
    ''' Saves grid rows into the component in a fixed order: input lists, custom properties,
    ''' mode-specific writers, runtime connections, then pruning. The writers replace each row's
    ''' ExpressionInfo and placeholder text, so pruning must come after them to see current
    ''' references.
    ''' </summary>
    Public Sub SaveExpressionColumns(ByVal mTaskHost As TaskHost, ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal expMode As ExpressionMode, ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVarList As List(Of ExpressionFieldInfo), ByVal inConnList As List(Of ExpressionFieldInfo), ByVal removeUnusedCols As Boolean, ByVal custProps As Hashtable, Optional ByVal designtimeConnections As Connections = Nothing)

        ' The lists are passed ByRef below, so PopulatesInputInfo can create them; variables and
        ' connections come in as Nothing, so inVarList and inConnList end up as empty lists, and
        ' variable columns are rebuilt from metadata or from the grid's variable-action rows.
        If inColList Is Nothing Then
            PopulatesInputInfo(mMetaData, Nothing, Nothing, inColList, inVarList, inConnList, Nothing, gridoutputColumns)
        End If

        ' ExpressionTask mode has no data-flow metadata to write to, so custom properties are
        ' skipped there. Every other key is stored as a custom property, and for Aggregator and
        ' DerivedColumn the two option keys (spelled as the code expects, "TurncationOption") also
        ' push a row disposition onto the columns of the first output.
        If custProps IsNot Nothing AndAlso expMode <> ExpressionMode.ExpressionTask Then
            Dim ie As IDictionaryEnumerator = custProps.GetEnumerator()
            Do While ie.MoveNext()
                Dim de As DictionaryEntry = ie.Current
                If expMode = ExpressionMode.Aggregator OrElse expMode = ExpressionMode.DerivedColumn Then
                    If de.Key.ToString() = "TurncationOption" Then
                        SetTruncateOrErrorOption(mMetaData.OutputCollection(0), CType(de.Value, Enums.ErrorAndTruncationOption), False)
                    ElseIf de.Key.ToString() = "ErrorOption" Then
                        SetTruncateOrErrorOption(mMetaData.OutputCollection(0), CType(de.Value, Enums.ErrorAndTruncationOption), True)
                    End If
                End If
                SharedMethods.SetCustomPropertySafe(de.Key.ToString(), de.Value, mMetaData.CustomPropertyCollection, False)
            Loop
        End If

        ' ConditionalSplit and FilterRows store expressions on outputs, ExpressionTask stores them
        ' on the task, and any other mode stores them on columns. Runtime connections are rebuilt
        ' for every mode except ExpressionTask.
        If expMode = ExpressionMode.ConditionalSplit Then
            SaveConditionalSplitOutputs(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            CreateRuntimeConnectionsForExpressions(mMetaData, mDesignTimeComponent, gridoutputColumns, designtimeConnections)
        ElseIf expMode = ExpressionMode.FilterRows Then
            SaveFilterOutput(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            CreateRuntimeConnectionsForExpressions(mMetaData, mDesignTimeComponent, gridoutputColumns, designtimeConnections)
        ElseIf expMode = ExpressionMode.ExpressionTask Then
            SaveExpressionTaskColumns(mTaskHost, gridoutputColumns, inVarList)
        Else
            ' New-column rows are written before replace rows and variable rows; each writer only
            ' acts on rows whose action flag matches, so one grid list is passed to all three.
            SaveColumnsWithNewAction(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            SaveColumnsWithReplaceAction(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            SaveColumnsWithVariableAction(mMetaData, mDesignTimeComponent, gridoutputColumns, inColList, inVarList, inConnList)
            CreateRuntimeConnectionsForExpressions(mMetaData, mDesignTimeComponent, gridoutputColumns, designtimeConnections)
        End If

        ' Pruning needs the design-time wrapper to change usage types, so it is skipped when none
        ' is supplied; ReinitializeMetaData then refreshes the component after the columns have
        ' changed.
        If removeUnusedCols AndAlso mDesignTimeComponent IsNot Nothing Then
            RemoveInvalidInputColumns(mMetaData, mDesignTimeComponent, gridoutputColumns)
            RemoveInvalidOutputColumns(mMetaData, mDesignTimeComponent, gridoutputColumns)

            mDesignTimeComponent.ReinitializeMetaData()
        End If
    End Sub

    ''' <summary>
    ''' Maps the engine's error/truncation option onto an SSIS row disposition and applies it to
    ''' every column of the given output; setforError chooses between ErrorRowDisposition and
    ''' TruncationRowDisposition.
    ''' </summary>
    Private Sub SetTruncateOrErrorOption(ByVal output As IDTSOutput100, ByVal errorOrTruncateOption As Enums.ErrorAndTruncationOption, ByVal setforError As Boolean)
        Select Case errorOrTruncateOption
            ' A zero option leaves the existing dispositions untouched.
            Case 0
            Case ZENMEFEN.ExpressionEngine.Enums.ErrorAndTruncationOption.Fail_Component
                Call SetTruncateOrErrorRowDisposition(output, setforError, DTSRowDisposition.RD_FailComponent)
            Case ZENMEFEN.ExpressionEngine.Enums.ErrorAndTruncationOption.Ignore_And_Output_NULL
                Call SetTruncateOrErrorRowDisposition(output, setforError, DTSRowDisposition.RD_IgnoreFailure)
            ' Outputting truncated data only makes sense for truncation, so when called for the
            ' error setting the method returns and leaves error dispositions as they were.
            Case ZENMEFEN.ExpressionEngine.Enums.ErrorAndTruncationOption.Output_Truncated_Data
                If setforError Then Return
                Call SetTruncateOrErrorRowDisposition(output, setforError, DTSRowDisposition.RD_IgnoreFailure)
            Case ZENMEFEN.ExpressionEngine.Enums.ErrorAndTruncationOption.Redirect_Row_to_Error_Output
                Call SetTruncateOrErrorRowDisposition(output, setforError, DTSRowDisposition.RD_RedirectRow)
            ' Any unrecognised option falls back to failing the component.
            Case Else
                Call SetTruncateOrErrorRowDisposition(output, setforError, DTSRowDisposition.RD_FailComponent)
        End Select
    End Sub

    ''' <summary>
    ''' Writes one disposition to all output columns of the output; columns added later do not
    ''' receive it until this runs again.
    ''' </summary>
    Private Sub SetTruncateOrErrorRowDisposition(ByVal output As IDTSOutput100, ByVal setforError As Boolean, ByVal rowdisposition As Wrapper.DTSRowDisposition)
        For Each col As IDTSOutputColumn100 In output.OutputColumnCollection
            If setforError Then
                col.ErrorRowDisposition = rowdisposition
            Else
                col.TruncationRowDisposition = rowdisposition
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorting first makes both the serialized "VariableColumns" value and the task's
    ''' ExpressionColumns list follow evaluation order (SortOrder ascending). The task host's
    ''' InnerObject must be the ExpressionTask type for the assignment to succeed.
    ''' </summary>
    Private Sub SaveExpressionTaskColumns(ByVal mTaskHost As TaskHost, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal inVarList As List(Of ExpressionFieldInfo))
        SortExpressionList(gridoutputColumns)
        SharedMethods.SetValue(mTaskHost, "VariableColumns", SerializeVariableColumnsToXml(gridoutputColumns))
        Dim task As ZENMEFEN.TaskFactory.ExpressionTask.ExpressionTask = mTaskHost.InnerObject
        task.ExpressionColumns = gridoutputColumns
    End Sub

    ''' <summary>
    ''' Joins messages with a CRLF after each one, for example {"a","b"} gives "a" CRLF "b" CRLF; an
    ''' empty list gives an empty string and a Nothing list gives Nothing, which callers test with
    ''' String.IsNullOrEmpty.
    ''' </summary>
    Public Function ErrMsgFromList(ByVal errList As System.Collections.ArrayList) As String
        If errList Is Nothing Then Return Nothing
        Dim errMsg As String = ""
        Dim str As String
        For Each str In errList
            errMsg = errMsg & str & vbCrLf
        Next
        Return errMsg
    End Function

    ''' <summary>
    ''' Returns the next value of the module-wide counter, starting at 1 for the first call.
    ''' </summary>
    Private Function GetUniqueIndex() As Int32
        lastRowIndex += 1
        Return lastRowIndex
    End Function

    ''' <summary>
    ''' Starts at 0 and is never reset in this module, so indexes keep rising across every grid and
    ''' every call.
    ''' </summary>
    Private lastRowIndex As Int32

    ''' <summary>
    ''' Copies grid row values into the row's ExpressionFieldInfo, creating and attaching one if the
    ''' row has none. Because the same object stays on gridCol.ExpressionInfo, anything the engine
    ''' later writes into it (entry point, used columns, placeholders) is visible through the row.
    ''' </summary>
    Public Function GetExpInfoFromOutputCol(ByVal gridCol As ExpressionColumn) As ExpressionFieldInfo
        Dim expInfo As ExpressionFieldInfo = gridCol.ExpressionInfo
        If expInfo Is Nothing Then
            expInfo = New ExpressionFieldInfo
            gridCol.ExpressionInfo = expInfo
        End If
        ' The counter advances here for rows not yet bound to an SSIS column; the LineageID copy a
        ' few lines below then sets the info's ID from the row.
        If gridCol.SSISColumn Is Nothing Then
            gridCol.ExpressionInfo.LineageID = GetUniqueIndex()
        End If

        expInfo.IsVariableColumn = gridCol.IsVarColumnAction
        expInfo.Expression = gridCol.Expression
        expInfo.Name = gridCol.Name
        expInfo.LineageID = gridCol.LineageID
        expInfo.ISDatatype = gridCol.DataType
        expInfo.Length = gridCol.Length
        expInfo.Precision = gridCol.Precision
        expInfo.Scale = gridCol.Scale

        expInfo.IsOutput = gridCol.IsOutput
        expInfo.SortOrder = Convert.ToInt32(gridCol.SortOrder)

        ' Task expressions do not read a pipeline buffer, so BufferIndex is -1 and the row's
        ' SortOrder serves as its identifier; variable-output rows in a task are flagged as
        ' returning no value.
        If gridCol.ExpressionMode = ExpressionMode.ExpressionTask Then
            expInfo.BufferIndex = -1
            expInfo.LineageID = Convert.ToInt32(gridCol.SortOrder)
            expInfo.IsDataFlowExpr = False
            If gridCol.ColumnAction = ColumnAction.VariableColumnOutput Then
                expInfo.NoReturnValue = True
            End If
        Else
            expInfo.IsDataFlowExpr = True
        End If

        Return expInfo
    End Function

    ''' <summary>
    ''' One field info per row, in list order; each is the same object attached to its row, so
    ''' changes to the returned items show up on the rows.
    ''' </summary>
    Public Function ConvertExpressionColumnListToFieldList(ByVal exprColList As List(Of ExpressionColumn)) As List(Of ExpressionFieldInfo)
        Dim fldInfoList As New List(Of ExpressionFieldInfo)
        For Each exprCol In exprColList
            Dim exprInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(exprCol)
            fldInfoList.Add(exprInfo)
        Next
        Return fldInfoList
    End Function

    ''' <summary>
    ''' Builds and instantiates the runtime assembly for the rows and binds a delegate on each row.
    ''' On compile errors the assembly is returned at once, before any delegate is bound, so callers
    ''' must check errors before invoking row delegates.
    ''' </summary>
    Public Function GenerateExpressionAssembly(ByVal exprColList As List(Of ExpressionColumn), ByVal errors As System.Collections.ArrayList, ByVal testMode As Boolean, ByVal variableDisp As VariableDispenser, ByVal connections As Connections, Optional ByVal showDetailedErrors As Boolean = False) As AsmGen
        Dim isDataFlowExpressions As Boolean = True
        Dim hasAggExpr As Boolean
        ' Only the first row is inspected (the loop always exits after one pass), so the first
        ' row's mode decides task-versus-data-flow and aggregation for the whole list; an empty
        ' list keeps data-flow mode without aggregation.
        For Each col As ExpressionColumn In exprColList
            If col.ExpressionMode = ExpressionMode.ExpressionTask Then
                isDataFlowExpressions = False
            End If
            If col.ExpressionMode = ExpressionMode.Aggregator Then
                hasAggExpr = True
            End If
            Exit For
        Next

        Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser
        Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter

        Dim expColList As New List(Of ZENMEFEN.ExpressionEngine.ExpressionFieldInfo)
        Dim functionList As New List(Of ZENMEFEN.ExpressionEngine.Token)
        ' For each row: convert the PowerCenter-style text to SSIS syntax, turn placeholders into
        ' buffer-index references while collecting the columns, variables and connections it uses,
        ' and gather the engine functions it needs so the assembly includes all of them.
        For Each col In exprColList
            Dim expInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(col)
            converter.ConvertSyntax(parser, expInfo, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.PowerCenter, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.SSIS)
            Dim usedCols As List(Of ExpressionFieldInfo) = Nothing
            Dim usedvars As List(Of ExpressionFieldInfo) = Nothing
            Dim usedConns As List(Of ExpressionFieldInfo) = Nothing
            expInfo.ExpressionWithBufferIndex = PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(expInfo.ExpressionWithPlaceHolders, usedCols, usedvars, usedConns, True, Enums.enumExpressionLanguage.SSIS, testMode, converter, Nothing, expInfo.IsDataFlowExpr)
            expInfo.UsedColumns = usedCols
            expInfo.UsedVariables = usedvars
            expInfo.UsedConnections = usedConns
            functionList.AddRange(converter.GetUsedFunctions())
            expColList.Add(expInfo)
        Next

        Dim asm As New ZENMEFEN.ExpressionEngine.AsmGen(expColList, functionList, GetDefaultExpressionEngineDateFormat, testMode, SharedMethods.SSISVersion)
        ' Hands the engine BlobColumnToString so generated code can turn blob columns into
        ' strings.
        EngineHelper.BlobConverter = AddressOf BlobColumnToString
        asm.ShowSimpleErrors = Not showDetailedErrors
        asm.IsDebugMode = SharedMethods.IsRunningInDesignMode
        asm.IsDataFlowExpression = isDataFlowExpressions
        asm.SupportAggregation = hasAggExpr
        asm.CreateAssembly(testMode, errors, Nothing)
        If errors.Count > 0 Then
            Return asm
        End If

        Dim clsObj As Object = asm.ClassInstance
        ' The generated class is reached by reflection, so its member names are fixed strings;
        ' SetVariablesAndConns must run before any expression is evaluated so variables and
        ' connections resolve.
        clsObj.GetType().InvokeMember("SetVariablesAndConns", Reflection.BindingFlags.InvokeMethod, Nothing, clsObj, New Object() {variableDisp, connections})

        ' Task expressions get an extra OnTaskInit call before use; data-flow expressions do not.
        If Not isDataFlowExpressions Then
            clsObj.GetType().InvokeMember("OnTaskInit", Reflection.BindingFlags.InvokeMethod, Nothing, clsObj, Nothing)
        End If

        ' Each row's FunctionEntryPoint was set on its shared ExpressionInfo during assembly
        ' creation, and names the generated method bound here; data-flow rows get the
        ' buffer-taking signature and task rows the no-argument one.
        For Each col In exprColList
            If isDataFlowExpressions Then
                col.MethodDelegate = CType([Delegate].CreateDelegate(GetType(ExpressionMethodSignature), clsObj, col.ExpressionInfo.FunctionEntryPoint), ExpressionMethodSignature)
            Else
                col.MethodDelegateNoArgs = CType([Delegate].CreateDelegate(GetType(ZENMEFEN.ExpressionEngine.GlobalDeclare.ExpressionMethodSignatureNoArgs), clsObj, col.ExpressionInfo.FunctionEntryPoint), ZENMEFEN.ExpressionEngine.GlobalDeclare.ExpressionMethodSignatureNoArgs)
            End If
        Next
        Return asm
    End Function

    ''' <summary>
    ''' Rebuilds the caller's input lists in place: the three lists are created if Nothing and
    ''' always cleared, then filled in this order: upstream virtual columns, variable columns,
    ''' package variables, connections. Variable columns are appended to inputCols, so they follow
    ''' the upstream columns.
    ''' </summary>
    Public Sub PopulatesInputInfo(ByVal mMetaData As IDTSComponentMetaData100, ByVal mVariables As Variables, ByVal mConnections As List(Of ConnectionManager), ByRef inputCols As List(Of ExpressionFieldInfo), ByRef inputVars As List(Of ExpressionFieldInfo), ByRef inputConns As List(Of ExpressionFieldInfo), ByRef inputVarColumns As List(Of ExpressionFieldInfo), Optional ByVal gridColumns As List(Of ExpressionColumn) = Nothing)

        If inputCols Is Nothing Then inputCols = New List(Of ExpressionFieldInfo)
        If inputVars Is Nothing Then inputVars = New List(Of ExpressionFieldInfo)
        If inputConns Is Nothing Then inputConns = New List(Of ExpressionFieldInfo)

        inputCols.Clear()
        inputVars.Clear()
        inputConns.Clear()

        PopulatesInputInfo_VirtualCols(mMetaData, inputCols)
        ' A Nothing inputVarColumns means "load from metadata or grid"; a supplied list replaces
        ' whatever variable columns inputCols already holds.
        If inputVarColumns Is Nothing Then
            PopulatesInputInfo_VariableColumns_FromMetaData(mMetaData, inputCols, inputVarColumns, gridColumns)
        Else
            PopulatesInputInfo_VariableColumns_FromUserList(mMetaData, inputCols, inputVarColumns)
        End If
        PopulatesInputInfo_Variables(mVariables, inputVars)
        PopulatesInputInfo_Connections(mConnections, inputConns)
    End Sub

    ''' <summary>
    ''' Outside ExpressionTask mode every row counts as an expression row; in task mode only
    ''' new-output and variable-output actions do.
    ''' </summary>
    Public Function IsRowExpression(ByVal mode As ExpressionMode, ByVal row As ExpressionColumn) As Boolean
        If mode = ExpressionMode.ExpressionTask Then
            If row.ColumnAction = ColumnAction.NewColumnOutput OrElse row.ColumnAction = ColumnAction.VariableColumnOutput Then
                Return True
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Replaces the variable columns in inputCols with the user list; a Nothing user list leaves
    ''' inputCols unchanged. Removal runs backwards so RemoveAt does not shift indexes still to be
    ''' visited, and user entries are appended after the remaining upstream columns.
    ''' </summary>
    Public Sub PopulatesInputInfo_VariableColumns_FromUserList(ByVal mMetaData As IDTSComponentMetaData100, ByRef inputCols As List(Of ExpressionFieldInfo), ByRef userInputVarColumns As List(Of ExpressionFieldInfo))
        If userInputVarColumns IsNot Nothing Then
            Dim i As Int32
            For i = inputCols.Count - 1 To 0 Step -1
                If inputCols(i).IsVariableColumn Then
                    inputCols.RemoveAt(i)
                End If
            Next
            For Each col As ExpressionFieldInfo In userInputVarColumns
                inputCols.Add(col)
            Next
        End If
    End Sub

    Public Function SerializeVariableColumnsToXml(ByVal list As List(Of ExpressionColumn)) As String
        Return SharedMethods.SerializeListObject(Of ExpressionColumn)(list)
    End Function

    ''' <summary>
    ''' Returns Nothing for a null or empty string, otherwise the deserialized rows.
    ''' </summary>
    Public Function DeSerializeVariableColumnsFromXml(ByVal xml As String, ByVal mode As ExpressionMode) As List(Of ExpressionColumn)
        If String.IsNullOrEmpty(xml) Then Return Nothing
        Dim list As List(Of ExpressionColumn) = SharedMethods.DeserializeListObject(Of ExpressionColumn)(xml)
        ' The reset block runs only in ExpressionTask mode, and only if that mode compares above
        ' DerivedColumn; it clears each row's ExpressionInfo and, as in GetExpInfoFromOutputCol,
        ' uses BufferIndex -1 and SortOrder as the ID.
        If mode > ExpressionMode.DerivedColumn AndAlso mode = ExpressionMode.ExpressionTask Then
            Dim sort As Int32 = 0
            For Each col As ExpressionColumn In list
                col.ExpressionMode = mode
                col.ExpressionInfo = New ExpressionFieldInfo
                col.ExpressionInfo.BufferIndex = -1
                col.ExpressionInfo.LineageID = Convert.ToInt32(col.SortOrder)
                sort += 1
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' Reads the "VariableColumns" component property (empty when absent) and decodes it with
    ''' DerivedColumn mode, so the task-only reset above does not run.
    ''' </summary>
    Public Function DeSerializeVariableColumns(ByVal mMetaData As IDTSComponentMetaData100) As List(Of ExpressionColumn)
        Dim xml As String = SharedMethods.GetComponentPropertyValueSafe(mMetaData, "VariableColumns", String.Empty).ToString
        If xml Is Nothing OrElse String.IsNullOrEmpty(xml) Then
            Return Nothing
        End If
        Return DeSerializeVariableColumnsFromXml(xml, ExpressionMode.DerivedColumn)
    End Function

    ''' <summary>
    ''' Fills inputVarColumns only when it arrives as Nothing and metadata exists. It prefers the
    ''' serialized "VariableColumns" property and falls back to the grid's variable-action rows; if
    ''' neither is available, inputVarColumns is left as a new empty list.
    ''' </summary>
    Public Sub PopulatesInputInfo_VariableColumns_FromMetaData(ByVal mMetaData As IDTSComponentMetaData100, ByRef inputAllPorts As List(Of ExpressionFieldInfo), ByRef inputVarColumns As List(Of ExpressionFieldInfo), ByVal gridColumns As List(Of ExpressionColumn))
        Dim i As Int32

        If mMetaData IsNot Nothing Then
            Dim gridColumnList As List(Of ExpressionColumn) = Nothing
            If inputVarColumns Is Nothing Then
                inputVarColumns = New List(Of ExpressionFieldInfo)
                gridColumnList = DeSerializeVariableColumns(mMetaData)
                If gridColumnList Is Nothing OrElse gridColumnList.Count = 0 Then
                    If gridColumns Is Nothing Then Exit Sub
                    gridColumnList = New List(Of ExpressionColumn)
                    For Each col In gridColumns
                        If col.IsVarColumnAction Then gridColumnList.Add(col)
                    Next
                End If

                For Each gridCol As ExpressionColumn In gridColumnList
                    i += 1
                    ' Variable columns get synthetic negative lineage IDs, -100 for the first,
                    ' -200 for the second and so on, so they never collide with real upstream IDs,
                    ' which ValidateForInvalidLineageID only accepts when positive and skips when
                    ' the ID starts with "-".
                    Dim inCol As New ExpressionFieldInfo(gridCol.Name, -100 * i, gridCol.DataType, gridCol.Length, gridCol.Precision, gridCol.Scale, gridCol.Expression)
                    ' The saved placeholder form is reused as the buffer-index text so dependent
                    ' expressions can reference this column's expression.
                    inCol.ExpressionWithBufferIndex = gridCol.ExpressionWithPlaceHolders
                    inCol.CodePage = gridCol.CodePage
                    inCol.IsVariableColumn = True
                    inCol.SortOrder = Convert.ToInt32(gridCol.SortOrder)
                    inCol.GroupBy = gridCol.GroupBy
                    ' The same object goes into both lists, so later changes through one list show
                    ' in the other.
                    inputAllPorts.Add(inCol)
                    inputVarColumns.Add(inCol)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns every upstream virtual column of the first input into a field info, using the name of
    ''' the matching selected input column when there is one, so a column renamed in this component
    ''' is offered under its new name.
    ''' </summary>
    Private Sub PopulatesInputInfo_VirtualCols(ByVal mMetaData As IDTSComponentMetaData100, ByRef inputCols As List(Of ExpressionFieldInfo))
        If mMetaData IsNot Nothing Then
            Dim input As IDTSInput100 = mMetaData.InputCollection(0)
            Dim virtInput As IDTSVirtualInput100 = input.GetVirtualInput

            Dim colDictionary As New Dictionary(Of Int32, String) 'Int32, Name
            For Each col As IDTSInputColumn100 In input.InputColumnCollection
                ' A duplicate lineage ID makes Dictionary.Add throw; the first name is kept and
                ' the rest are ignored.
                Try
                    colDictionary.Add(col.LineageID, col.Name)
                Catch ex As Exception

                End Try
            Next

            For Each vcol As IDTSVirtualInputColumn100 In virtInput.VirtualInputColumnCollection
                Dim colName As String = vcol.Name
                If colDictionary.ContainsKey(vcol.LineageID) Then
                    colName = colDictionary(vcol.LineageID)
                End If
                Dim inCol As New ExpressionFieldInfo(colName, vcol.LineageID, vcol.DataType, vcol.Length, vcol.Precision, vcol.Scale, "")
                inCol.CodePage = vcol.CodePage
                inCol.SourceComponent = vcol.SourceComponent
                inputCols.Add(inCol)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each connection manager becomes a string field with ID -3, length 4000, precision 19 and
    ''' scale 4, so expressions can reference it by name; a Nothing list adds nothing.
    ''' </summary>
    Public Sub PopulatesInputInfo_Connections(ByVal conns As List(Of ConnectionManager), ByRef inputConns As List(Of ExpressionFieldInfo))
        If conns IsNot Nothing Then
            Dim inCol As ExpressionFieldInfo
            For Each cn As ConnectionManager In conns
                inCol = New ExpressionFieldInfo(cn.Name, -3, Enums.SSISDataType.DT_STRING, 4000, 19, 4, "")
                inputConns.Add(inCol)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each package variable becomes a field with ID -1, its type converted from the variable's
    ''' managed type, and its current value kept as the test value used when expressions are
    ''' executed in testing.
    ''' </summary>
    Public Sub PopulatesInputInfo_Variables(ByVal mVariables As Variables, ByRef inputVars As List(Of ExpressionFieldInfo))
        If mVariables IsNot Nothing Then
            Dim inCol As ExpressionFieldInfo
            Dim varEnum As VariableEnumerator = mVariables.GetEnumerator()
            While varEnum.MoveNext()
                Dim var As Microsoft.SqlServer.Dts.Runtime.Variable = varEnum.Current
                Dim type As Enums.SSISDataType = ParserUtil.ConvertManagedDataTypeToSSISBufferDataType(var.DataType)
                inCol = New ExpressionFieldInfo(var.QualifiedName, -1, type, 4000, 19, 4, "")
                ' Reading Value can throw; a variable failing with the specific error code checked
                ' here (as a DtsRuntimeException code, or in another exception's message) is left
                ' out of the list, and any other failure propagates.
                Try
                    inCol.TestValue = var.Value
                    inputVars.Add(inCol)

                Catch ex As Exception
                    If ex.GetType Is GetType(DtsRuntimeException) Then
                        If CType(ex, DtsRuntimeException).ErrorCode = &HC0017011 Then
                            Continue While
                        End If
                    Else
                        If ex.Message.Contains("0xC0017011") Then
                            Continue While
                        End If
                    End If
                    Throw
                End Try
            End While
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the whole "VariableColumns" property from the current variable-action rows, so rows
    ''' deleted in the grid disappear and an empty list is still written. Placeholders are computed
    ''' in test mode, with test buffer indexes, before serialization.
    ''' </summary>
    Private Sub SaveColumnsWithVariableAction(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal _inColList As List(Of ExpressionFieldInfo), ByVal _inVarList As List(Of ExpressionFieldInfo), ByVal _inConnList As List(Of ExpressionFieldInfo))

        'Save all the variables columns in the MetaData custom properties 
        Dim customProps As IDTSCustomPropertyCollection100 = mMetaData.CustomPropertyCollection
        Dim lst As New List(Of ExpressionColumn)
        For Each col In gridoutputColumns
            If col.IsVarColumnAction Then
                Dim newexp As String = GetExpressionWithPlaceHolders(col, _inColList, _inVarList, _inConnList, True)
                col.ExpressionWithPlaceHolders = newexp

                lst.Add(col)
            End If
        Next

        SharedMethods.SetCustomPropertySafe("VariableColumns", SerializeVariableColumnsToXml(lst), customProps, False)
    End Sub

    ''' <summary>
    ''' For replace rows, ColumnAction holds the lineage ID of the upstream column being
    ''' overwritten.
    ''' </summary>
    Private Sub SaveColumnsWithReplaceAction(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal _inColList As List(Of ExpressionFieldInfo), ByVal _inVarList As List(Of ExpressionFieldInfo), ByVal _inConnList As List(Of ExpressionFieldInfo))

        For Each col As ExpressionColumn In gridoutputColumns
            If col.IsReplaceColumnAction Then

                Dim mInputColumn As IDTSInputColumn100

                ' If the column is not yet selected as an input column the lookup throws, and
                ' SetUsageType selects it as read-write, returning the new input column.
                Try
                    mInputColumn = mMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(col.ColumnAction)
                Catch ex As Exception
                    mInputColumn = _
                        mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, _
                        SharedMethods.GetVirtualInput(mMetaData), col.ColumnAction, _
                        DTSUsageType.UT_READWRITE)
                End Try

                Dim customProps As IDTSCustomPropertyCollection100 = mInputColumn.CustomPropertyCollection
                mInputColumn.Name = col.Name
                mInputColumn.Description = col.Description

                col.SSISColumn = mInputColumn

                'Save the standard custom properties for SSIS
                Dim addprops As Boolean = customProps.Count = 0
                SharedMethods.SetCustomPropertySafe("FriendlyExpression", col.Expression, customProps, False)

                Dim newexp As String = GetExpressionWithPlaceHolders(col, _inColList, _inVarList, _inConnList, addprops)
                SharedMethods.SetCustomPropertySafe("Expression", newexp, customProps, True)

                SharedMethods.SetCustomPropertySafe("LastError", col.ErrorText, customProps, False)

                SharedMethods.SetCustomPropertySafe("EvaluationOrder", col.SortOrder, customProps, False)

                col.ExpressionWithPlaceHolders = newexp

                ' Read-write usage is applied again after the properties are written, also for
                ' columns that were already selected.
                mDesignTimeComponent.SetUsageType(mMetaData.InputCollection(0).ID, SharedMethods.GetVirtualInput(mMetaData), mInputColumn.LineageID, DTSUsageType.UT_READWRITE)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Writes new-column rows to the first output, reusing an output column with the same name
    ''' (exact, case-sensitive match) or creating one. Hashtable.Add throws if the first output
    ''' already holds two columns with one name.
    ''' </summary>
    Private Sub SaveColumnsWithNewAction(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal _inColList As List(Of ExpressionFieldInfo), ByVal _inVarList As List(Of ExpressionFieldInfo), ByVal _inConnList As List(Of ExpressionFieldInfo))

        Dim outputColumnsHT As New Hashtable
        For Each column As IDTSOutputColumn100 In mMetaData.OutputCollection(0).OutputColumnCollection
            outputColumnsHT.Add(column.Name, column)
        Next

        For Each col In gridoutputColumns
            If col.IsNewColumnAction Then
                Dim mOutputColumn As IDTSOutputColumn100
                If outputColumnsHT.ContainsKey(col.Name) Then
                    mOutputColumn = mMetaData.OutputCollection(0).OutputColumnCollection(col.Name)
                Else
                    mOutputColumn = mMetaData.OutputCollection(0).OutputColumnCollection.New
                    outputColumnsHT.Add(col.Name, mOutputColumn)
                End If
                Dim customProps As IDTSCustomPropertyCollection100 = mOutputColumn.CustomPropertyCollection
                ' All custom properties are removed and rewritten, so a property written earlier
                ' but no longer applicable (such as IsGroupBy after group-by is turned off) does
                ' not linger.
                customProps.RemoveAll()

                mOutputColumn.Name = col.Name
                mOutputColumn.Description = col.Description
                col.SSISColumn = mOutputColumn
                SetOutputColDataType(col, mOutputColumn)

                SharedMethods.SetCustomPropertySafe("FriendlyExpression", SharedMethods.NullToEmpty(col.Expression), customProps, False)

                ' NullToEmpty keeps Nothing out of the stored properties and out of the row
                ' itself, so later string checks on the expression do not see Nothing.
                col.Expression = SharedMethods.NullToEmpty(col.Expression)
                Dim newexp As String = GetExpressionWithPlaceHolders(col, _inColList, _inVarList, _inConnList, False)
                col.ExpressionWithPlaceHolders = SharedMethods.NullToEmpty(newexp)

                SharedMethods.SetCustomPropertySafe("Expression", SharedMethods.NullToEmpty(newexp), customProps, True)
                SharedMethods.SetCustomPropertySafe("LastError", SharedMethods.NullToEmpty(col.ErrorText), customProps, False)
                SharedMethods.SetCustomPropertySafe("EvaluationOrder", col.SortOrder, customProps, False)
                ' IsGroupBy is written only for Aggregator rows marked group-by; its absence means
                ' "not group-by".
                If col.ExpressionMode = ExpressionMode.Aggregator AndAlso col.GroupBy Then
                    SharedMethods.SetCustomPropertySafe("IsGroupBy", col.GroupBy, customProps, False)
                End If
            End If
        Next

    End Sub

#End Region

#Region "Collections sorting"
    ''' <summary>
    ''' Each sort orders ascending by SortOrder; List.Sort is not stable, so items with equal
    ''' SortOrder may come out in any relative order.
    ''' </summary>
    Public Sub SortExpressionFieldinfos(ByVal expFldInfoList As List(Of ExpressionFieldInfo))
        expFldInfoList.Sort(AddressOf CompareExpressionFieldInfoListSortOrder)
    End Sub

    Public Sub SortExpressionList(ByVal expColList As List(Of ExpressionColumn))
        expColList.Sort(AddressOf CompareExpressionListSortOrder)
    End Sub

    ''' <summary>
    ''' The dictionary is emptied and refilled from the sorted pairs, so the same entries are
    ''' re-added in SortOrder order.
    ''' </summary>
    Public Sub SortExpressionDictionary(ByVal dictExprCols As Dictionary(Of String, ExpressionColumn))
        Dim expColList As List(Of KeyValuePair(Of String, ExpressionColumn)) = ConvertExpressionDictionaryToList(dictExprCols)
        expColList.Sort(AddressOf CompareExpressionDictSortOrder)
        dictExprCols.Clear()
        For Each kvp As KeyValuePair(Of String, ExpressionColumn) In expColList
            dictExprCols.Add(kvp.Key, kvp.Value)
        Next
    End Sub

    Private Function ConvertExpressionDictionaryToList(Of Key, Value)(ByVal dictionary As Dictionary(Of Key, Value)) As List(Of KeyValuePair(Of Key, Value))
        Dim lst As New List(Of KeyValuePair(Of Key, Value))
        For Each kvp As KeyValuePair(Of Key, Value) In dictionary
            lst.Add(kvp)
        Next
        Return lst
    End Function

    Private Function CompareExpressionFieldInfoListSortOrder(ByVal a As ExpressionFieldInfo, ByVal b As ExpressionFieldInfo) As Int32
        Return a.SortOrder.CompareTo(b.SortOrder)
    End Function
    Private Function CompareExpressionListSortOrder(ByVal a As ExpressionColumn, ByVal b As ExpressionColumn) As Int32
        Return a.SortOrder.CompareTo(b.SortOrder)
    End Function
    Private Function CompareExpressionDictSortOrder(ByVal a As KeyValuePair(Of String, ExpressionColumn), ByVal b As KeyValuePair(Of String, ExpressionColumn)) As Int32
        Return a.Value.SortOrder.CompareTo(b.Value.SortOrder)
    End Function
#End Region

#Region "DataType Set Method"
    ''' <summary>
    ''' Passes to SetDataTypeProperties only the attributes each SSIS type accepts (length,
    ''' precision, scale, code page), zeroes for the rest. For example DT_STR with length 50 and
    ''' code page 1252 sets length and code page; DT_WSTR sets only length.
    ''' </summary>
    Private Sub SetOutputColDataType(ByVal gridoutColumn As ExpressionColumn, ByVal ssisOutputColumn As IDTSOutputColumn100)

        Select Case gridoutColumn.DataType
            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_STR
                ssisOutputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, gridoutColumn.Length, 0, 0, gridoutColumn.CodePage)
            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_WSTR
                ssisOutputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, gridoutColumn.Length, 0, 0, 0)
            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_NUMERIC
                ssisOutputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC, 0, gridoutColumn.Precision, gridoutColumn.Scale, 0)
            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DECIMAL
                ' DT_DECIMAL takes scale only; precision is sent as 0.
                ssisOutputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL, 0, 0, gridoutColumn.Scale, 0)

            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIMESTAMP2, _
                 ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIME2, _
                 ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET, _
                 ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIMESTAMP _
                 , ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DATE
                ' The CType cast carries the engine enum value across unchanged, so for these
                ' date/time types it must equal the SSIS DataType value; scale is passed through.
                ssisOutputColumn.SetDataTypeProperties(CType(gridoutColumn.DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType), 0, 0, gridoutColumn.Scale, 0)
            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_TEXT
                ssisOutputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT, 0, 0, 0, gridoutColumn.CodePage)
            Case ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_BYTES
                ssisOutputColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES, gridoutColumn.Length, 0, 0, 0)
            Case Else
                ' Other types are passed with no length, precision, scale or code page.
                ssisOutputColumn.SetDataTypeProperties(gridoutColumn.DataType, 0, 0, 0, 0)
        End Select
    End Sub
#End Region

#Region "Remove Invalid Columns"
    ''' <summary>
    ''' Reselects upstream columns so that only those still needed stay in the input. Replace rows
    ''' bound to an input column keep read-write; columns only referenced by some expression
    ''' placeholder are made read-only; all others are set to ignored.
    ''' </summary>
    Private Sub RemoveInvalidInputColumns(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal exprColList As List(Of ExpressionColumn))

        'load used columns
        Dim usedCols As New Hashtable
        For Each col As ExpressionColumn In exprColList
            ' Only replace rows (positive ColumnAction) already bound to an input column count as
            ' "used"; Hashtable.Add throws if two such rows share a lineage ID.
            If col.ColumnAction > 0 AndAlso col.SSISColumn IsNot Nothing AndAlso TypeOf col.SSISColumn Is IDTSInputColumn100 Then
                Dim inputCol As IDTSInputColumn100 = CType(col.SSISColumn, IDTSInputColumn100)
                usedCols.Add(inputCol.LineageID, Nothing)
            End If
        Next

        Dim input As IDTSInput100 = mMetaData.InputCollection(0)
        Dim removeColList As New List(Of IDTSInputColumn100)
        Dim virtInput As IDTSVirtualInput100 = input.GetVirtualInput
        ' Every virtual column is first selected read-only, so the input collection below holds
        ' all upstream columns before the narrowing pass.
        For Each vCol As IDTSVirtualInputColumn100 In virtInput.VirtualInputColumnCollection
            mDesignTimeComponent.SetUsageType(input.ID, virtInput, vCol.LineageID, DTSUsageType.UT_READONLY)
        Next

        For Each col As IDTSInputColumn100 In input.InputColumnCollection
            Try

                If usedCols.ContainsKey(col.LineageID) Then
                    mDesignTimeComponent.SetUsageType(input.ID, input.GetVirtualInput(), col.LineageID, DTSUsageType.UT_READWRITE)
                Else
                    ' Columns no longer replaced lose their custom properties, such as a stored
                    ' Expression, before being kept read-only or dropped.
                    col.CustomPropertyCollection.RemoveAll()
                    If IsColumnUsedInAnyExpression(col, exprColList) Then
                        mDesignTimeComponent.SetUsageType(input.ID, input.GetVirtualInput(), col.LineageID, DTSUsageType.UT_READONLY)
                    Else
                        removeColList.Add(col)
                    End If
                End If
            Catch ex As Exception

            End Try

        Next
        ' Ignoring columns is deferred until after the loop, since setting UT_IGNORED removes the
        ' column from the collection being enumerated.
        If removeColList.Count > 0 Then
            For Each col In removeColList
                mDesignTimeComponent.SetUsageType(input.ID, input.GetVirtualInput(), col.LineageID, DTSUsageType.UT_IGNORED)
            Next
        End If

    End Sub

    ''' <summary>
    ''' An output column survives only if some new-column row has the same name, compared
    ''' case-insensitively, and the column has an "Expression" custom property; when that property
    ''' lookup throws, the column is treated as unmatched and removed.
    ''' </summary>
    Private Sub RemoveInvalidOutputColumns(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal outputColumns As List(Of ExpressionColumn))

        Dim outputCollection As IDTSOutputColumnCollection100 = mMetaData.OutputCollection(0).OutputColumnCollection
        Dim removeOPList As New List(Of Integer)

        For Each metaDataCol As IDTSOutputColumn100 In outputCollection
            Dim colExists As Boolean = False
            For Each gridCol As ExpressionColumn In outputColumns
                If gridCol.IsNewColumnAction Then
                    Try
                        Dim exprProp As IDTSCustomProperty100 = metaDataCol.CustomPropertyCollection("Expression")
                        If metaDataCol.Name.ToLower() = gridCol.Name.ToLower() Then
                            colExists = True
                            Exit For
                        End If
                    Catch ex As Exception
                    End Try

                End If
            Next

            If Not colExists Then
                removeOPList.Add(metaDataCol.ID)
            End If
        Next

        ' IDs are collected first and removed afterwards so the collection is not changed while
        ' being enumerated.
        For Each id As Int32 In removeOPList
            mMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(id)
        Next

    End Sub

    ''' <summary>
    ''' Looks for either form of a placeholder for the column: the lineage tail or the lower-cased
    ''' name head. For lineage 57 and name "Amount" it searches "||#57%&gt;&gt;" and
    ''' "&lt;&lt;%amount||".
    ''' </summary>
    Public Function IsColumnUsedInAnyExpression(ByVal isCol As IDTSInputColumn100, ByVal exprColList As List(Of ExpressionColumn)) As Boolean
        Dim lineageId As String = "||#" & isCol.LineageID & "%>>"
        Dim placeHolderName As String = "<<%" & isCol.Name.ToLower & "||"
        For Each col As ExpressionColumn In exprColList
            ' When a row has an ExpressionInfo, only its placeholder text is checked and the row's
            ' own ExpressionWithPlaceHolders is skipped, whether or not a match is found.
            If col.ExpressionInfo IsNot Nothing Then
                If col.ExpressionInfo.ExpressionWithPlaceholders.Contains(lineageId) OrElse col.ExpressionInfo.ExpressionWithPlaceholders.ToLower().Contains(placeHolderName) Then
                    Return True
                Else
                    Continue For
                End If
            End If
            If col.ExpressionWithPlaceHolders.Contains(lineageId) OrElse col.ExpressionWithPlaceHolders.ToLower().Contains(placeHolderName) Then
                Return True
            End If
        Next
        Return False
    End Function


    ''' <summary>
    ''' Rebuilds the component's runtime connections from the connections the rows' expressions use;
    ''' with no Connections object nothing is changed, and otherwise all existing runtime
    ''' connections are removed first.
    ''' </summary>
    Private Sub CreateRuntimeConnectionsForExpressions(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal connections As Connections)
        If connections IsNot Nothing Then
            mMetaData.RuntimeConnectionCollection.RemoveAll()

            Dim connMgrDic As New Hashtable
            Dim cnEnumDesign As ConnectionEnumerator = connections.GetEnumerator
            While cnEnumDesign.MoveNext
                Dim cn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = cnEnumDesign.Current
                ' Keys are upper-cased for case-insensitive lookup; two connection managers whose
                ' names differ only in case would make Add throw.
                connMgrDic.Add(cn.Name.ToUpper(), cn)
            End While

            Dim connMapper As New Hashtable
            Dim cnName As String
            For Each col In gridoutputColumns
                If col.ExpressionInfo IsNot Nothing Then
                    If col.ExpressionInfo.UsedConnections IsNot Nothing AndAlso col.ExpressionInfo.UsedConnections.Count > 0 Then

                        For Each o As ExpressionFieldInfo In col.ExpressionInfo.UsedConnections
                            ' Names are normalised by upper-casing and trimming '@', '[' and ']'
                            ' from both ends, for example "@[MyConn]" becomes "MYCONN", so they
                            ' match the keys above. Used connections from conversion take priority
                            ' over raw connection tokens.
                            cnName = o.Name.ToUpper
                            cnName = cnName.Trim("@[]".ToCharArray)
                            If Not connMapper.ContainsKey(cnName) Then
                                connMapper.Add(cnName, Nothing)
                            End If

                        Next
                    ElseIf col.ExpressionInfo.TokensConnections IsNot Nothing AndAlso col.ExpressionInfo.TokensConnections.Count > 0 Then
                        For Each token As ZENMEFEN.ExpressionEngine.Token In col.ExpressionInfo.TokensConnections.Values
                            cnName = token.RawString.ToUpper
                            cnName = cnName.Trim("@[]".ToCharArray)
                            If Not connMapper.ContainsKey(cnName) Then
                                connMapper.Add(cnName, Nothing)
                            End If
                        Next
                    End If
                End If
            Next

            Dim cnt As Int32
            ' Each referenced name that matches a package connection gets a runtime connection
            ' named "Connection0", "Connection1" and so on, numbered in Hashtable key order; names
            ' with no matching connection manager are skipped.
            For Each key As String In connMapper.Keys
                If connMgrDic.ContainsKey(key) Then
                    Dim cn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = CType(connMgrDic(key), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                    Dim newcn As IDTSRuntimeConnection100 = mMetaData.RuntimeConnectionCollection.New()
                    newcn.Name = "Connection" & cnt
                    cnt += 1
                    newcn.Description = ""
                    SharedMethods.SaveConnectionManager(cn, newcn.Name, mMetaData)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The default row takes over the first output; every other row gets an output found by exact
    ''' name or newly created. All outputs share the first input as synchronous input and exclusion
    ''' group 1, so each row is sent to one of them.
    ''' </summary>
    Private Sub SaveConditionalSplitOutputs(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal _inColList As List(Of ExpressionFieldInfo), ByVal _inVarList As List(Of ExpressionFieldInfo), ByVal _inConnList As List(Of ExpressionFieldInfo))

        Dim usedColNames As New List(Of String)

        For Each col In gridoutputColumns
            Dim outputObj As IDTSOutput100 = Nothing
            ' The default output is marked with IsDefaultOutput; its name is not added to
            ' usedColNames, and that marker is what keeps it from removal below.
            If col.IsDefault Then
                outputObj = mMetaData.OutputCollection(0)
                outputObj.Name = col.Name

                SharedMethods.SetCustomProperty(outputObj.CustomPropertyCollection, "IsDefaultOutput", True)
                outputObj.SynchronousInputID = mMetaData.InputCollection(0).ID
                outputObj.ExclusionGroup = 1
            Else

                For Each out As IDTSOutput100 In mMetaData.OutputCollection
                    If out.Name = col.Name Then
                        outputObj = out
                        Exit For
                    End If
                Next

                If outputObj Is Nothing Then
                    outputObj = mMetaData.OutputCollection.New
                    outputObj.Name = col.Name
                    outputObj.SynchronousInputID = mMetaData.InputCollection(0).ID
                    outputObj.ExclusionGroup = 1
                End If

                outputObj.Description = col.Description
                usedColNames.Add(outputObj.Name)
                Dim custProp As IDTSCustomPropertyCollection100 = outputObj.CustomPropertyCollection

                ' The property is created if missing (using the friendly text as its initial
                ' value) and then set to the placeholder form; the remaining properties store the
                ' friendly text, last error, evaluation order and the row object itself.
                SharedMethods.CreateCustomPropertyInCollection(custProp, "Expression", "The expression used to evaluate the output", col.Expression, String.Empty, True, True).Value = GetExpressionWithPlaceHolders(col, _inColList, _inVarList, _inConnList, False)


                custProp = outputObj.CustomPropertyCollection
                SharedMethods.CreateCustomPropertyInCollection(custProp, "FriendlyExpression", "The expression used to evaluate the output", col.Expression, "", True, False).Value = col.Expression

                custProp = outputObj.CustomPropertyCollection
                SharedMethods.CreateCustomPropertyInCollection(custProp, "LastError", "Last Error Text", col.ErrorText, "", True, False).Value = col.ErrorText

                custProp = outputObj.CustomPropertyCollection
                SharedMethods.CreateCustomPropertyInCollection(custProp, "EvaluationOrder", "Evaluation Order", col.SortOrder, "", True, False).Value = col.SortOrder

                custProp = outputObj.CustomPropertyCollection
                SharedMethods.CreateCustomPropertyInCollection(custProp, "ExpressionColumn", "The expression object", col.ExpressionInfo, "", True, False).Value = col

            End If

        Next

        Dim removeOuts As New List(Of Int32)
        For Each out As IDTSOutput100 In mMetaData.OutputCollection
            Dim custProp As IDTSCustomPropertyCollection100 = out.CustomPropertyCollection
            ' Outputs with no IsDefaultOutput marker, no matching row name and not an error output
            ' are removed after the loop, including a first output left behind when no row is
            ' marked default.
            If SharedMethods.GetCustomPropertyInCollection(custProp, "IsDefaultOutput") Is Nothing AndAlso Not usedColNames.Contains(out.Name) AndAlso Not out.IsErrorOut Then
                removeOuts.Add(out.ID)
            End If

        Next

        For Each id As Int32 In removeOuts
            mMetaData.OutputCollection.RemoveObjectByID(id)
        Next
    End Sub

    ''' <summary>
    ''' Only the first grid row is used, so an empty list throws; its expression and details are
    ''' stored on the first output, without an EvaluationOrder property.
    ''' </summary>
    Private Sub SaveFilterOutput(ByVal mMetaData As IDTSComponentMetaData100, ByVal mDesignTimeComponent As CManagedComponentWrapper, ByVal gridoutputColumns As List(Of ExpressionColumn), ByVal _inColList As List(Of ExpressionFieldInfo), ByVal _inVarList As List(Of ExpressionFieldInfo), ByVal _inConnList As List(Of ExpressionFieldInfo))

        Dim mgridFilterInfo As ExpressionColumn = gridoutputColumns(0)
        Dim outputObj As IDTSOutput100 = mMetaData.OutputCollection(0)
        Dim custProp As IDTSCustomPropertyCollection100 = outputObj.CustomPropertyCollection

        SharedMethods.CreateCustomPropertyInCollection(custProp, "Expression", "The expression used to evaluate the output", mgridFilterInfo.Expression, String.Empty, True, True).Value = GetExpressionWithPlaceHolders(mgridFilterInfo, _inColList, _inVarList, _inConnList, False)

        custProp = outputObj.CustomPropertyCollection
        SharedMethods.CreateCustomPropertyInCollection(custProp, "FriendlyExpression", "The expression used to evaluate the output", mgridFilterInfo.Expression, "", True, False).Value = mgridFilterInfo.Expression

        custProp = outputObj.CustomPropertyCollection
        SharedMethods.CreateCustomPropertyInCollection(custProp, "LastError", "Last Error Text", mgridFilterInfo.ErrorText, "", True, False).Value = mgridFilterInfo.ErrorText

        outputObj.Description = mgridFilterInfo.Description

        custProp = outputObj.CustomPropertyCollection
        SharedMethods.CreateCustomPropertyInCollection(custProp, "ExpressionColumn", "The expression object", mgridFilterInfo.ExpressionInfo, "", True, False).Value = mgridFilterInfo

    End Sub

#End Region

    ''' <summary>
    ''' Converts a row's expression into placeholder form with a lenient parser and converter (parse
    ''' errors and conversion errors do not stop it), and replaces the row's ExpressionInfo with the
    ''' fresh info built here.
    ''' </summary>
    Private Function GetExpressionWithPlaceHolders(ByVal gridoutColumn As ZENMEFEN.TaskFactory.ExpressionColumn, ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVarList As List(Of ExpressionFieldInfo), ByVal inConnList As List(Of ExpressionFieldInfo), ByVal testmode As Boolean) As String
        Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser
        Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter
        parser.Tokenizer.Options.ThrowExceptionOnParseError = False

        converter.Options.StringConcatNullYeildsString = True
        converter.Options.StopOnError = False

        ' In test mode placeholders carry test buffer indexes instead of real ones.
        If testmode Then
            converter.Options.ReplacePlaceHoldersWithTestBufferIndex = True
        End If


        ' The converter resolves names against these lists, so they must already hold the current
        ' upstream columns, variables and connections.
        converter.InputPorts = inColList
        converter.InputVariables = inVarList
        converter.InputConnections = inConnList

        Dim expInfo As New ZENMEFEN.ExpressionEngine.ExpressionFieldInfo(gridoutColumn.Name, gridoutColumn.LineageID, gridoutColumn.DataType, gridoutColumn.Length, gridoutColumn.Precision, gridoutColumn.Scale, gridoutColumn.Expression)
        converter.ConvertSyntax(parser, expInfo, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.PowerCenter, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.SSIS)
        If gridoutColumn IsNot Nothing Then
            gridoutColumn.ExpressionInfo = expInfo
        End If

        Return expInfo.ExpressionWithPlaceholders
    End Function

    Public Function GetDefaultExpressionEngineDateFormat() As String
        Return ZENMEFEN.ExpressionEngine.AsmGen.GetDefaultExpressionEngineDateFormat()
    End Function

#Region "Validate Variable and connection"
    ''' <summary>
    ''' Checks that every variable and connection named in a row's expression exists, firing one
    ''' error per missing name and appending it to sErr. Returns True only when sErr is empty
    ''' afterwards, so text already in sErr on entry also yields False.
    ''' </summary>
    Public Function ValidateExpressionColumnForBadConnectionAndVariable(ByVal exprCol As ExpressionColumn, ByVal varCollection As VariableDispenser, ByVal connMgrCollection As Connections, ByVal mEvents As Object, ByRef sErr As String) As Boolean

        Dim parser As New ZENMEFEN.ExpressionEngine.ExpressionParser
        Dim converter As New ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter

        Dim expInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(exprCol)
        ' Tokens are kept as written rather than turned into placeholders, so their raw names can
        ' be looked up in the collections.
        converter.Options.ReplaceTokensWithPlaceHolders = False
        converter.ConvertSyntax(parser, expInfo, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.PowerCenter, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.SSIS)
        Dim err As String
        Dim ht = New Hashtable
        If varCollection IsNot Nothing Then
            For Each tok As Token In expInfo.TokensVariables.Values
                ' The hashtable keeps each missing name from being reported twice; it is cleared
                ' before the connection pass.
                If Not varCollection.Contains(tok.RawString) AndAlso Not ht.ContainsKey(tok.RawString) Then
                    err = String.Format("Variable [{0}] not found in the Variable collection.", tok.RawString)
                    FireError(mEvents, "ExpressionTask", err)
                    sErr = sErr & err & vbCrLf
                    ht.Add(tok.RawString, "")
                End If
            Next
        End If


        ht.Clear()
        If connMgrCollection IsNot Nothing Then
            For Each tok As Token In expInfo.TokensConnections.Values
                ' Connection tokens lose surrounding '@', '[' and ']' before lookup, for example
                ' "@[Src]" is checked as "Src".
                Dim connName As String = tok.RawString.Trim("@[]".ToCharArray)
                If Not connMgrCollection.Contains(connName) AndAlso Not ht.ContainsKey(connName) Then
                    err = String.Format("Connection [{0}] not found in the Connection collection.", connName)
                    FireError(mEvents, "ExpressionTask", err)
                    sErr = sErr & err & vbCrLf
                    ht.Add(connName, "")
                End If
            Next
        End If

        If Not String.IsNullOrEmpty(sErr) Then
            sErr = sErr.Trim
        End If

        If String.IsNullOrEmpty(sErr) Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Routes an error to component events, to component metadata (without cancelling), or to the
    ''' console when neither type is given.
    ''' </summary>
    Public Sub FireError(ByVal events As Object, ByVal src As String, ByVal msg As String)
        If TypeOf events Is IDTSComponentEvents Then
            CType(events, IDTSComponentEvents).FireError(0, src, msg, "", 0)
        ElseIf TypeOf events Is IDTSComponentMetaData100 Then
            DirectCast(events, IDTSComponentMetaData100).FireError(0, src, msg, "", 0, False)
        Else
            Console.WriteLine(msg)
        End If
    End Sub

#End Region

#Region "Validation and Testing"

    ''' <summary>
    ''' Validate expression grid columns.
    ''' </summary>
    ''' <param name="exprMode">Indicate the expression mode [Expression Task/Transform].</param>
    ''' <param name="allGridColumns">A list of all valid expression grid columns. This list should contains all expression columns defined 
    ''' in the Expression Task UI grid, include those columns have been validated. The expression for variable columns or replacing columns
    ''' may be used by the columns in the <paramref name="exprColsToValidate"/> parameter.</param>
    ''' <param name="exprColsToValidate">List of expression grid columns to be validated.</param>
    ''' <returns>True if all expression columns validating successfully.</returns>
    Public Function ValidateExpressions(ByVal exprMode As ExpressionMode, ByVal allGridColumns As List(Of ExpressionColumn), ByVal exprColsToValidate As List(Of ExpressionColumn), ByVal forceValidate As Boolean, ByVal performCompileTest As Boolean, ByVal performExecuteTest As Boolean, ByVal individualCompiletest As Boolean, ByRef resultValOrErr As Object, ByRef sWarnings As String, ByRef sCompileMessage As String, ByVal inColList As List(Of ExpressionFieldInfo), ByVal inVarList As List(Of ExpressionFieldInfo), ByVal inConnList As List(Of ExpressionFieldInfo), ByVal testMode As Boolean, ByVal filterText As String, ByVal testArg As ExpressionEngine.TestingArg, ByVal connectionList As Connections, Optional ByVal useFriendlyExprForValidate As Boolean = True, Optional ByVal showDetailedErrors As Boolean = False, Optional ByVal validateLineageID As Boolean = False) As Boolean

        ' Overall flow: name and lineage checks first, then per-row data-type and syntax checks,
        ' then either a compile (and optional execute) per row or one compile of all rows at the
        ' end. The assembly from the last compile is always disposed in Finally.
        Dim asmExp As AsmGen = Nothing
        Dim sucessFlag As Boolean = True
        Try
            Dim expressionparams As New List(Of ExpressionFieldInfo)
            Dim parser As New ExpressionParser
            Dim converter As New PowerCenterToSSISConverter

            Dim fileErrors As New ArrayList

            ' Sets sucessFlag, overwriting the initial True; task mode always passes.
            ValidateForDuplicateName(allGridColumns, exprColsToValidate, inColList, sucessFlag)
            ' Only derived columns share the buffer with the upstream columns (aggregator and split
            ' outputs may reuse their names), and only the editor's rows carry their column action;
            ' rows read back from metadata (validateLineageID) would show replaced columns as clashes.
            If exprMode = ExpressionMode.DerivedColumn AndAlso Not validateLineageID AndAlso inColList IsNot Nothing Then
                ValidateDuplicateColumnNameWithInVirtualInput(exprColsToValidate, sucessFlag, inColList)
            End If
            If Not sucessFlag Then Return False

            If validateLineageID Then
                ValidateForInvalidLineageID(allGridColumns, exprColsToValidate, inColList, sucessFlag)
                If Not sucessFlag Then Return False
            End If

            ' Validation always converts with test buffer indexes and checks identifiers against
            ' the lists assigned below.
            converter.Options.ReplacePlaceHoldersWithTestBufferIndex = True
            converter.Options.ValidateIdentifiers = True

            If testArg IsNot Nothing AndAlso testArg.SetTestSourceLanguage Then
                converter.SourceLanguage = testArg.SourceLanguage
            End If

            converter.InputPorts = inColList
            converter.InputVariables = inVarList
            converter.InputConnections = inConnList
            Dim funchList As New List(Of ZENMEFEN.ExpressionEngine.Token)
            For Each col In exprColsToValidate
                ' A non-empty filter skips rows whose expression text does not contain it,
                ' compared case-insensitively.
                If Not String.IsNullOrEmpty(filterText) Then
                    If Not col.Expression.ToLower.Contains(filterText.ToLower) Then Continue For
                End If

                ' Rows already valid and unchanged are skipped unless forceValidate is set.
                If forceValidate OrElse (col.IsValid = False OrElse col.IsDirty) Then

                    If String.IsNullOrEmpty(col.Expression) Then
                        col.IsValid = False
                        col.ErrorText = "Expression cannot be blank"
                        sucessFlag = False
                        Continue For
                    End If

                    Dim datatypeOK As Boolean = True
                    ' Task rows have no output column type, so data-type limits are checked only
                    ' in other modes.
                    If exprMode <> ExpressionMode.ExpressionTask Then
                        ValidateForDatatype(datatypeOK, col)
                        If Not datatypeOK Then
                            sucessFlag = False
                            Continue For
                        End If
                    End If

                    Dim expInfo As ExpressionFieldInfo = GetExpInfoFromOutputCol(col)
                    Dim currIndivCompileTest As Boolean = individualCompiletest
                    If col.ExpressionMode = ExpressionMode.ExpressionTask Then
                        expInfo.LineageID = Convert.ToInt32(col.SortOrder)
                        expInfo.BufferIndex = -1
                    End If
                    ' individualCompiletest is also passed as the recursion switch, so rows
                    ' referenced through variable columns are pulled in only when compiling rows
                    ' one at a time.
                    If DoSyntaxValidation(funchList, individualCompiletest, expressionparams, sCompileMessage, parser, converter, sucessFlag, col, expInfo, currIndivCompileTest, testMode, useFriendlyExprForValidate) Then
                        If performCompileTest Then
                            If individualCompiletest Then
                                If testArg IsNot Nothing Then
                                    testArg.CompileStart = Now
                                End If
                                ' Each row compiles into its own assembly, so the previous one is
                                ' disposed first.
                                If asmExp IsNot Nothing Then
                                    asmExp.Dispose()
                                    asmExp = Nothing
                                End If
                                fileErrors.Clear()
                                asmExp = DoCompileTest(exprMode, expressionparams, fileErrors, sucessFlag, funchList, col, allGridColumns, showDetailedErrors)
                                If testArg IsNot Nothing Then
                                    testArg.CompileEnd = Now
                                End If

                                ' Only the first compile error is kept on the row, replacing the
                                ' fuller text DoCompileTest wrote.
                                If fileErrors.Count > 0 Then
                                    col.IsValid = False
                                    col.ErrorText = fileErrors(0).ToString
                                    sucessFlag = False
                                    Continue For
                                End If
                            End If
                        End If

                        ' Execution is tested here only in one-at-a-time mode; batch mode tests
                        ' after the combined compile.
                        If performCompileTest AndAlso individualCompiletest AndAlso performExecuteTest Then
                            Dim executeOK As Boolean
                            DoExecuteExprTest(fileErrors, asmExp, col, expInfo, resultValOrErr, "", executeOK, testArg, connectionList, showDetailedErrors)
                        End If

                        ' Without a compile test, syntax success alone marks the row valid; in
                        ' batch mode rows are marked only after the combined compile succeeds.
                        If performCompileTest = False OrElse (performCompileTest AndAlso individualCompiletest) Then
                            col.IsValid = True
                            col.ErrorText = ""
                            col.IsDirty = False
                        End If

                    End If
                End If
            Next

            ' Batch mode compiles every collected expression together only if every earlier check
            ' passed.
            If sucessFlag AndAlso Not individualCompiletest Then
                If performCompileTest Then
                    fileErrors.Clear()
                    asmExp = DoCompileTest(exprMode, expressionparams, fileErrors, sucessFlag, funchList, Nothing, allGridColumns, showDetailedErrors)
                    If performExecuteTest AndAlso fileErrors.Count = 0 Then
                        If testArg IsNot Nothing Then testArg.CompileCheckOK = True
                        Dim linearTestResult As New ArrayList
                        For Each col As ExpressionColumn In exprColsToValidate
                            Dim testOK As Boolean = True
                            If Not col.DisableExpressionTest Then
                                linearTestResult.Clear()
                                ' Each row is run against the combined assembly unless its test is
                                ' disabled; a failing row clears sucessFlag, while a passing or
                                ' skipped row resets resultValOrErr to Nothing, so it keeps a
                                ' failure message only if the last row failed.
                                DoExecuteExprTest(linearTestResult, asmExp, col, col.ExpressionInfo, resultValOrErr, "", testOK, testArg, connectionList, showDetailedErrors)
                            End If
                            If Not testOK Then
                                sucessFlag = False
                            Else
                                resultValOrErr = Nothing
                            End If
                        Next
                        If testArg IsNot Nothing Then
                            testArg.ExecutionCheckOK = True
                        End If
                    End If

                    If fileErrors.Count > 0 Then 'failed at compile test
                        If testArg IsNot Nothing Then
                            testArg.CompileCheckOK = False
                        End If
                        sCompileMessage = "Failed to compile one or more expression(s). " & ErrMsgFromList(fileErrors)
                        Return False
                    Else 'successfully compiled
                        If testArg IsNot Nothing Then
                            testArg.CompileCheckOK = True
                        End If
                        ' After a successful combined compile every validated row is marked valid,
                        ' even when an execution test failed; the returned flag still reports that
                        ' failure.
                        For Each col In exprColsToValidate
                            col.IsValid = True
                            col.ErrorText = ""
                            col.IsDirty = False
                        Next
                        Return sucessFlag
                    End If
                End If
            End If

            sCompileMessage = sCompileMessage.Trim

        Catch ex As Exception
            sCompileMessage = ex.Message
            Return False
        Finally
            If asmExp IsNot Nothing Then asmExp.Dispose()
        End Try
        Return sucessFlag
    End Function

    ''' <summary>
    ''' Runs one compiled expression in test mode and turns the result into display text:
    ''' "&lt;NULL&gt;" for Nothing without errors, "&lt;BLANK&gt;" for an empty string, a failure
    ''' message when Nothing comes with errors, otherwise the raw value. suceessFlag is only ever
    ''' cleared here, so callers start it at True.
    ''' </summary>
    Private Function DoExecuteExprTest(ByVal errors As System.Collections.ArrayList, ByVal mAsm As AsmGen, ByVal gridoutColumn As ExpressionColumn, ByVal currentExpInfo As ExpressionFieldInfo, ByRef resultValOrErr As Object, ByRef warningMsg As String, ByRef suceessFlag As Boolean, ByVal testArg As ExpressionEngine.TestingArg, ByVal connectionList As Connections, Optional ByVal showDetailedError As Boolean = False) As Object

        Dim warnings As New System.Collections.ArrayList
        Dim warnStr As String = ""
        ' Variables are passed as Nothing and only connections are bound before the test run.
        mAsm.ClassInstance.GetType().InvokeMember("SetVariablesAndConns", Reflection.BindingFlags.InvokeMethod, Nothing, mAsm.ClassInstance, New Object() {Nothing, connectionList})
        mAsm.ShowSimpleErrors = Not showDetailedError

        Dim retVal As Object = mAsm.TestExpression(currentExpInfo, errors, warnings, testArg)
        If warnings.Count > 0 OrElse errors.Count > 0 Then
            ' Errors and warnings are joined into one text and stored on the row as its warning,
            ' or cleared when there are none.
            warnStr = ErrMsgFromList(errors)
            warnStr = warnStr & ErrMsgFromList(warnings)
            If Not String.IsNullOrEmpty(warnStr) Then
                gridoutColumn.WarningText = warnStr
                warningMsg = warnStr
            Else
                gridoutColumn.WarningText = ""
            End If
        Else
            gridoutColumn.WarningText = ""
        End If

        If retVal Is Nothing Then
            If errors.Count > 0 Then
                resultValOrErr = "Test Failed with the following error(s) or warning(s). " & vbCrLf & warnStr
                suceessFlag = False
            Else
                resultValOrErr = "<NULL>"
            End If

        Else
            If TypeOf retVal Is String Then
                If String.IsNullOrEmpty(Convert.ToString(retVal)) Then
                    resultValOrErr = "<BLANK>"
                Else
                    resultValOrErr = retVal
                End If
            Else
                resultValOrErr = retVal
            End If
        End If

        'Process the assert 
        If gridoutColumn.AssertInfo IsNot Nothing AndAlso gridoutColumn.AssertInfo.Enabled Then
            ' The assert receives the raw return value, not the display text, and its message is
            ' the warning text plus a space when there is any.
            gridoutColumn.AssertInfo.Result = retVal
            If Not String.IsNullOrEmpty(warnStr) Then
                gridoutColumn.AssertInfo.Message = warnStr & " "
            Else
                gridoutColumn.AssertInfo.Message = String.Empty
            End If
            gridoutColumn.AssertInfo.Assert()
        End If

        Return resultValOrErr
    End Function

    ''' <summary>
    ''' Compiles the collected expressions into a test-mode assembly, sorted first by SortOrder in
    ''' place so generated code follows evaluation order. Aggregation is enabled only in Aggregator
    ''' mode and data-flow generation in every mode but ExpressionTask. The assembly is returned
    ''' even on errors; the caller disposes it.
    ''' </summary>
    Private Function DoCompileTest(ByVal exprMode As ExpressionMode, ByVal exprList As List(Of ExpressionFieldInfo), ByVal errors As System.Collections.ArrayList, ByRef suceessFlag As Boolean, ByVal funList As List(Of Token), ByVal curGridColumn As ExpressionColumn, ByVal allGridColumns As List(Of ExpressionColumn), Optional ByVal showDetailedErrors As Boolean = False) As AsmGen
        SortExpressionFieldinfos(exprList)
        Dim asm As New ZENMEFEN.ExpressionEngine.AsmGen(exprList, funList, GetDefaultExpressionEngineDateFormat, True, SharedMethods.SSISVersion)
        EngineHelper.BlobConverter = AddressOf BlobColumnToString
        Dim err As String = ""
        asm.SupportAggregation = exprMode = ExpressionMode.Aggregator
        asm.IsDataFlowExpression = exprMode <> ExpressionMode.ExpressionTask
        asm.ShowSimpleErrors = Not showDetailedErrors

        Dim expInfo As ExpressionFieldInfo = Nothing
        ' A given row narrows the compile to its expression; Nothing compiles the whole list as
        ' one batch.
        If curGridColumn IsNot Nothing Then expInfo = curGridColumn.ExpressionInfo
        asm.CreateAssembly(True, errors, expInfo)

        If errors IsNot Nothing AndAlso errors.Count > 0 Then
            err = ErrMsgFromList(errors)
            If Not String.IsNullOrEmpty(err) Then
                If curGridColumn IsNot Nothing Then
                    curGridColumn.IsValid = False
                    curGridColumn.ErrorText = err
                End If
                suceessFlag = False
            End If
        End If
        Return asm

    End Function

    ''' <summary>
    ''' Converts one expression, records its errors on exprCol, and on success adds it and its
    ''' functions to the lists to compile. In single-row mode the lists are reset to this row first,
    ''' and variable columns it reads are validated recursively in append mode, so a row using V1,
    ''' which uses V2, yields [row, V1, V2].
    ''' </summary>
    Private Function DoSyntaxValidation(ByRef funList As List(Of Token), ByVal individualCompiletest As Boolean, ByRef exprList As List(Of ExpressionFieldInfo), ByRef sCompileMessage As String, ByVal parser As ExpressionParser, ByVal syntaxConverter As PowerCenterToSSISConverter, ByRef suceessFlag As Boolean, ByVal exprCol As ExpressionColumn, ByVal currentExpInfo As ExpressionFieldInfo, ByVal checkForVarColUsageRecursive As Boolean, ByVal testMode As Boolean, Optional ByVal useFriendlyExprForValidate As Boolean = True) As Boolean

        Dim retOK As Boolean = True

        syntaxConverter.Options.UseFriendlyExpressionForValidation = useFriendlyExprForValidate

        ' The converter's SourceLanguage is used, which ValidateExpressions may have overridden
        ' from the testing argument.
        syntaxConverter.ConvertSyntax(parser, currentExpInfo, syntaxConverter.SourceLanguage, ZENMEFEN.ExpressionEngine.Enums.enumExpressionLanguage.SSIS)

        exprCol.ExpressionWithPlaceHolders = currentExpInfo.ExpressionNew
        If syntaxConverter.Errors.Count > 0 Then
            Dim errMsg = ""

            errMsg = ErrMsgFromList(syntaxConverter.Errors)
            If Not String.IsNullOrEmpty(errMsg) Then
                exprCol.IsValid = False
                exprCol.ErrorText = errMsg
                sCompileMessage = sCompileMessage & exprCol.Name & ": " & errMsg & vbCrLf
                suceessFlag = False
                retOK = False
            End If
        End If
        If retOK Then
            ' Single-row mode starts from an empty expression list and takes this conversion's
            ' function list; append mode adds functions to the existing list.
            If individualCompiletest Then
                exprList.Clear()
                funList = syntaxConverter.GetUsedFunctions
            Else
                Dim usedFun As List(Of Token) = syntaxConverter.GetUsedFunctions
                For Each tok In usedFun
                    funList.Add(tok)
                Next
            End If
            exprList.Add(currentExpInfo)

            If checkForVarColUsageRecursive AndAlso currentExpInfo.UsedColumns IsNot Nothing AndAlso currentExpInfo.UsedColumns.Count > 0 Then
                Dim childColList As List(Of ExpressionFieldInfo) = currentExpInfo.UsedColumns
                For Each childExpInfo As ExpressionFieldInfo In childColList
                    If childExpInfo.IsVariableColumn Then
                        If Not (currentExpInfo.IsVariableColumn AndAlso childExpInfo.Name.ToLower = currentExpInfo.Name.ToLower) Then ' for the current -col just re-use test buffer index
                            ' Child errors are recorded against the same grid row, and the loop
                            ' stops at the first child that fails.
                            If Not DoSyntaxValidation(funList, False, exprList, sCompileMessage, parser, syntaxConverter, suceessFlag, exprCol, childExpInfo, checkForVarColUsageRecursive, testMode, useFriendlyExprForValidate) Then
                                retOK = False
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Return retOK
    End Function


    ''' <summary>
    ''' Marks rows whose name, compared case-insensitively, appears on another grid row; rows are
    ''' told apart by SortOrder, not by reference. For rows "Total" (SortOrder 1) and "total"
    ''' (SortOrder 2), validating either one reports a duplicate.
    ''' </summary>
    Private Sub ValidateForDuplicateNameWithInGrid(ByVal gridColsMasterList As List(Of ExpressionColumn), ByVal exprColsToValidate As List(Of ExpressionColumn), ByRef suceessFlag As Boolean)
        suceessFlag = True
        If gridColsMasterList Is Nothing Then Return
        Dim dupColCheck As New Hashtable
        For Each exprCol As ExpressionColumn In exprColsToValidate
            ' Meeting the first ExpressionTask row ends the whole check.
            If exprCol.ExpressionMode = ExpressionMode.ExpressionTask Then Return
            ' Once a name is reported, later rows with the same name are skipped.
            If dupColCheck.ContainsKey(exprCol.Name.ToLower) Then Continue For
            For i As Int32 = gridColsMasterList.Count - 1 To 0 Step -1 'we want to avoid a problem with an duplicate column using a grid loop. 
                Dim tmpExprCol As ExpressionColumn = gridColsMasterList(i)
                If tmpExprCol.SortOrder <> exprCol.SortOrder AndAlso tmpExprCol.Name.ToLower() = exprCol.Name.ToLower Then
                    exprCol.ErrorText = "Duplicate column name [" & exprCol.Name & "]."
                    exprCol.IsValid = False
                    exprCol.IsDirty = True
                    suceessFlag = False
                    dupColCheck.Add(exprCol.Name.ToLower, "")
                    Exit For
                ElseIf Not String.IsNullOrEmpty(exprCol.ErrorText) AndAlso exprCol.ErrorText.StartsWith(ERR_DUPLICATE_COL) Then
                    exprCol.ErrorText = ""
                    exprCol.IsValid = True
                    exprCol.IsDirty = False
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' Compares row names, trimmed and lower-cased, against upstream non-variable columns; a match
    ''' with a different lineage ID is a clash, except for a replace row, which is reported only
    ''' when another grid row has the same name. When upstream names repeat, the first is kept.
    ''' </summary>
    Private Sub ValidateDuplicateColumnNameWithInVirtualInput(ByVal exprColList As List(Of ExpressionColumn), ByRef suceessFlag As Boolean, ByVal inColList As List(Of ExpressionFieldInfo))
        Dim virtualInputColHT As New Dictionary(Of String, ExpressionFieldInfo)
        For Each meta As ExpressionFieldInfo In inColList
            If meta.IsVariableColumn Then Continue For
            If Not virtualInputColHT.ContainsKey(meta.Name.ToLower) Then
                virtualInputColHT.Add(meta.Name.ToLower, meta)
            End If
        Next

        For Each exprCol As ExpressionColumn In exprColList
            ' Meeting the first ExpressionTask row ends the whole check.
            If exprCol.ExpressionMode = ExpressionMode.ExpressionTask Then Return
            If virtualInputColHT.ContainsKey(exprCol.Name.Trim.ToLower) AndAlso exprCol.LineageID <> virtualInputColHT(exprCol.Name.Trim.ToLower).LineageID Then
                Dim colAction As String = String.Empty

                If exprCol.IsVarColumnAction Then
                    colAction = "VariableColumn"
                ElseIf exprCol.IsReplaceColumnAction Then
                    colAction = "ReplaceColumn"
                ElseIf exprCol.IsNewColumnAction Then
                    colAction = "OutputColumn"
                End If

                If exprCol.IsReplaceColumnAction Then
                    Dim exists As Boolean = False

                    For Each exprCol_csr As ExpressionColumn In exprColList
                        If exprCol_csr.Equals(exprCol) Then Continue For

                        If exprCol.Name.ToLower = exprCol_csr.Name.ToLower Then
                            exists = True
                            Exit For
                        End If
                    Next

                    If Not exists Then Continue For

                End If

                ' The message names the upstream source component and the row's action so the user
                ' knows which name to change.
                exprCol.ErrorText = "Duplicate column name [" & exprCol.Name & "] found in upstream. Upstream column originated from [" & virtualInputColHT(exprCol.Name.Trim.ToLower).SourceComponent & "] using same name as [" & exprCol.Name & "]. Please use different name for [" & colAction & "] action."
                exprCol.IsValid = False
                exprCol.IsDirty = True
                suceessFlag = False

            End If
        Next
    End Sub

    ''' <summary>
    ''' For each expression columns, checks all available column placeholders and return true if any placeholder used a column that does not exist in upstream (in the input columns).  
    ''' </summary>
    Public Sub ValidateForInvalidLineageID(ByVal gridColsMasterList As List(Of ExpressionColumn), ByVal colsToValidate As List(Of ExpressionColumn), ByVal inColList As List(Of ExpressionFieldInfo), ByRef suceessFlag As Boolean)
        ' The first row to validate decides task mode, where lineage IDs are not used and the
        ' check passes.
        Dim exprCol As ExpressionColumn = Nothing
        If colsToValidate IsNot Nothing AndAlso colsToValidate.Count > 0 Then
            exprCol = colsToValidate(0)
        End If
        If exprCol IsNot Nothing AndAlso exprCol.ExpressionMode = ExpressionMode.ExpressionTask Then
            suceessFlag = True
            Return
        End If
        suceessFlag = True
        If gridColsMasterList Is Nothing Then Return
        Dim tmpExprCol As ExpressionColumn
        Dim inputColHash As New Dictionary(Of Int32, ExpressionFieldInfo)
        ' Only positive upstream IDs are indexed; negative IDs of variable columns, variables and
        ' connections are left out, and duplicates are ignored.
        For Each meta As ExpressionFieldInfo In inColList
            Try
                If meta.LineageID > 0 Then
                    inputColHash.Add(meta.LineageID, meta)
                End If
            Catch ex As Exception

            End Try
        Next
        ' Group 1 captures the placeholder name and group 2 the ID part: "#" or "-" followed by
        ' digits, or a braced hex value.
        Dim regX As New Text.RegularExpressions.Regex("<<%(.*?)\x7c\x7c(((\x23|\-)\d*)|(\{[a-f0-9\-]*\}))%>>", Text.RegularExpressions.RegexOptions.Compiled Or Text.RegularExpressions.RegexOptions.IgnoreCase)
        Dim bInvalidLineageId As Boolean = False
        ' The master list is scanned backwards and stops at the first invalid placeholder, so only
        ' one row is flagged per call.
        For i As Int32 = gridColsMasterList.Count - 1 To 0 Step -1
            tmpExprCol = gridColsMasterList(i)
            Dim matches As Text.RegularExpressions.MatchCollection = regX.Matches(tmpExprCol.ExpressionWithPlaceHolders)
            Dim PlaceHolderName As String = String.Empty
            Dim LineageId As String = String.Empty
            Dim LineageIdValue As String = String.Empty
            If matches IsNot Nothing AndAlso matches.Count > 0 Then
                Dim mt As Text.RegularExpressions.Match
                For Each mt In matches
                    ' For "<<%Amount||#57%>>" group 2 is "#57" and the trimmed value is "57"; if
                    ' 57 is not an upstream ID the row is flagged with name "Amount".
                    LineageId = mt.Groups(2).Value
                    LineageIdValue = LineageId.Trim("#{}".ToCharArray)
                    ' An ID of 0, or one absent from the positive upstream IDs, counts as missing.
                    ' A non-numeric ID (braced hex, or "#" alone) counts as missing too. The
                    ' exceptions are a negative ID or a placeholder name containing "dbtype.".
                    Dim idNum As Int32
                    If LineageIdValue = "0" OrElse Not Int32.TryParse(LineageIdValue, idNum) OrElse Not inputColHash.ContainsKey(idNum) Then
                        If Not LineageId.StartsWith("-") Then
                            PlaceHolderName = mt.Groups(1).Value
                            'dont get hit by the special case <<%DBTYPE.STRING||#170%>> This is the token for the string type
                            Dim isspecialcase As Boolean = False
                            Try
                                If PlaceHolderName.ToLower.Contains("dbtype.") Then
                                    isspecialcase = True
                                End If
                            Catch ex As Exception
                                isspecialcase = False
                            End Try
                            If Not isspecialcase Then
                                bInvalidLineageId = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
            If bInvalidLineageId Then
                tmpExprCol.ErrorText = String.Format("Column Name [{0}] with LineageID [{1}] not found in upstream. To fix this error Open transform UI -> Click validate and if no errors listed then click OK to save expressions.", PlaceHolderName, LineageIdValue)
                tmpExprCol.IsValid = False
                tmpExprCol.IsDirty = True
                suceessFlag = False
                Exit For
            End If
        Next
        If bInvalidLineageId Then
            suceessFlag = False
        End If
    End Sub

    ''' <summary>
    ''' The first row to validate decides task mode, where the check always passes; otherwise the
    ''' grid-wide name check runs.
    ''' </summary>
    Public Sub ValidateForDuplicateName(ByVal gridColsMasterList As List(Of ExpressionColumn), ByVal colsToValidate As List(Of ExpressionColumn), ByVal inColList As List(Of ExpressionFieldInfo), ByRef suceessFlag As Boolean)
        Dim exprCol As ExpressionColumn = Nothing
        If colsToValidate.Count > 0 Then
            exprCol = colsToValidate(0)
        End If
        If exprCol IsNot Nothing AndAlso exprCol.ExpressionMode = ExpressionMode.ExpressionTask Then
            suceessFlag = True
            Return
        End If

        ValidateForDuplicateNameWithInGrid(gridColsMasterList, colsToValidate, suceessFlag)
        
    End Sub

    ''' <summary>
    ''' Enforces SSIS type limits: scale 0 to 7 for the newer date/time types, precision 1 to 38
    ''' with scale not above precision for DT_NUMERIC, scale 0 to 28 for DT_DECIMAL, length 1 to
    ''' 8000 for DT_STR and DT_BYTES, 1 to 4000 for DT_WSTR, and a non-zero code page for DT_STR.
    ''' suceessFlag is only cleared here, never set.
    ''' </summary>
    Private Sub ValidateForDatatype(ByRef suceessFlag As Boolean, ByVal exprCol As ExpressionColumn)
        If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIME2 OrElse exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIMESTAMP2 OrElse exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET Then
            Dim error1 As Boolean
            If exprCol.Scale < 0 OrElse exprCol.Scale > 7 Then
                exprCol.ErrorText = "Scale must be between 0 and 7"
                error1 = True
            End If
            If error1 Then
                exprCol.IsValid = False
                suceessFlag = False
            End If
        End If
        If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_NUMERIC OrElse exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DECIMAL Then
            Dim error1 As Boolean
            If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_NUMERIC Then
                If exprCol.Precision <= 0 OrElse exprCol.Precision > 38 Then
                    exprCol.ErrorText = "Precision must be between 1 and 38"
                    error1 = True
                    ' The jump skips the scale check, so a bad precision is the only message kept
                    ' for the row.
                    GoTo TheEnd
                End If
            End If
            If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_NUMERIC AndAlso exprCol.Scale > exprCol.Precision Then
                exprCol.ErrorText = "Scale must be between 0 and " & exprCol.Precision
                error1 = True
            ElseIf exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_DECIMAL Then
                If exprCol.Scale < 0 OrElse exprCol.Scale > 28 Then
                    exprCol.ErrorText = "Scale must be between 0 and 28"
                    error1 = True
                End If
            End If
TheEnd:
            If error1 Then
                exprCol.IsValid = False
                suceessFlag = False
            End If
        End If

        If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_BYTES OrElse exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_STR OrElse exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_WSTR Then
            Dim error1 As Boolean
            If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_STR OrElse exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_BYTES Then
                If exprCol.Length <= 0 OrElse exprCol.Length > 8000 Then
                    exprCol.ErrorText = "The length must be between 1 and 8000"
                    error1 = True
                    ' The jump skips the remaining checks, so an out-of-range length hides a code
                    ' page error.
                    GoTo TheEnd2
                End If
            End If

            If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_WSTR Then
                If exprCol.Length <= 0 OrElse exprCol.Length > 4000 Then
                    exprCol.ErrorText = "The length must be between 1 and 4000"
                    error1 = True
                    GoTo TheEnd2
                End If
            End If

            If exprCol.DataType = ZENMEFEN.ExpressionEngine.Enums.DataTypeEnum.DT_STR AndAlso exprCol.CodePage = 0 Then
                exprCol.ErrorText = "CodePage is invalid. Default is 1252."
                error1 = True
            End If
TheEnd2:
            If error1 Then
                exprCol.IsValid = False
                suceessFlag = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole blob at once. Convert.ToInt32 throws OverflowException for a length above
    ''' Int32.MaxValue. DT_NTEXT is decoded with Encoding.Unicode and DT_TEXT with the column's code
    ''' page; anything else comes back as hex.
    ''' </summary>
    Public Function BlobColumnToString(ByVal column As Object) As String
        ' Used as the engine's blob converter; a missing value gives an empty string.
        Dim blobCol As BlobColumn = CType(column, BlobColumn)
        If blobCol Is Nothing OrElse blobCol Is DBNull.Value Then
            Return String.Empty
        End If
        Dim lng As Int32 = Convert.ToInt32(blobCol.Length)
        ' The whole blob is read in one call starting at offset 0.
        Dim retB() As Byte = blobCol.GetBlobData(0, lng)
        Select Case blobCol.ColumnInfo.DataType
            Case Wrapper.DataType.DT_NTEXT
                Return System.Text.Encoding.Unicode.GetString(retB)
            Case Wrapper.DataType.DT_TEXT
                Return System.Text.Encoding.GetEncoding(blobCol.ColumnInfo.CodePage).GetString(retB)
            Case Else
                Return EngineHelper.ByteArrayToHexString(retB, False)
        End Select


    End Function

#End Region

End Module
