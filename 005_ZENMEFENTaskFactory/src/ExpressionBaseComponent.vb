' Hosts one SSIS data flow component whose behaviour switches on ExpressionMode between derived
' column, aggregator, conditional split and row filter. At design time and in Validate it reads
' the FriendlyExpression and Expression custom properties of outputs, output columns and input
' columns, converts them to SSIS syntax and reports stored or compile errors. In PreExecute it
' loads the component properties, rebuilds _mExprColumnsDict, compiles every expression into one
' generated class through AsmGen and binds a delegate to each column. ProcessInput then sends each
' row through the loop for the current mode, calling those delegates with the shared variable
' table. Failures pass through ProcessSkipRowOrAbort and ProcessRowDisposition, which skip,
' redirect, null, truncate or fail the row according to the error and truncation options and the
' counters reset in PreExecute.
Imports ZENMEFEN.ExpressionEngine
Imports System.Reflection
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Runtime.InteropServices
Imports Wrapper = Microsoft.SqlServer.Dts.Runtime.Wrapper

Partial Public Class ExpressionBaseComponent
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Expression entries keyed by column, output or variable name. PrepareExpressionColumns clears
    ''' and refills this dictionary, and every ProcessInput loop walks it, so two definitions with
    ''' the same name make Dictionary.Add throw while the columns are being prepared.
    ''' </summary>
    Dim _mExprColumnsDict As New Dictionary(Of String, ExpressionColumn)
    ''' <summary>
    ''' Error code handed to DirectErrorRow for ordinary expression failures. When the failure is a
    ''' COMException, its own ErrorCode replaces this value.
    ''' </summary>
    Const DtsEErrortriggeredredirection As Integer = 32233
    ''' <summary>
    ''' Variable values keyed by normalized variable name. PrepareUsedVariableList fills it, and it
    ''' is passed as the first argument to every compiled expression delegate.
    ''' </summary>
    Dim _mArrVars As Hashtable
    ''' <summary>
    ''' Declared WithEvents so that messages raised while the generated assembly is built reach the
    ''' mAsm_On* handlers below and surface as component events.
    ''' </summary>
    Private WithEvents mAsm As AsmGen
    ''' <summary>
    ''' Instance of the compiled expression class. Column delegates are bound to its methods, and
    ''' SetMeta, SetBuffInfo and CleanUpResources are invoked on it by reflection.
    ''' </summary>
    Dim mAsmClassInstance As Object
    ''' <summary>
    ''' Bound to the generated OnGroupChange method only in Aggregator mode.
    ''' CreateAggrOutputBufferRow calls it once for each output row it adds.
    ''' </summary>
    Dim mMethodDelegateOnGroupChange As GlobalDeclare.ExpressionMethodSignatureNoArgs

    ''' <summary>
    ''' GetErrorOutputInfo fills these in PreExecute and they stay -1 until then. DirectErrorRow
    ''' sends redirected rows to errorOutputId.
    ''' </summary>
    Dim errorOutputId As Integer = -1
    Dim errorOutputIndex As Integer = -1
    Dim output As IDTSOutput100
    Dim outputID As Integer
    Dim input As IDTSInput100
    ''' <summary>
    ''' Buffer column metadata by buffer index. BufferColumnLookup returns the input list in every
    ''' mode except Aggregator, which uses the output list; LoadColumnIndexMap fills whichever list
    ''' is current.
    ''' </summary>
    Dim ssisInBufferColInfoList As New Dictionary(Of Integer, DTP_BUFFCOL)
    Dim ssisOutBufferColInfoList As New Dictionary(Of Integer, DTP_BUFFCOL)

    ''' <summary>
    ''' Index of a buffer column that receives error description text. Redirected rows only get that
    ''' text when the index is greater than -1.
    ''' </summary>
    Dim _errorDescriptionColIndex As Integer = -1
    ''' <summary>
    ''' Row counter shown in warnings and errors. Only ProcessInput_ExpressionTrans increments it,
    ''' so messages raised in other modes show the zero that ResetVariables leaves.
    ''' </summary>
    Dim _rowNum As Long
    ''' <summary>
    ''' Failures in the current execution. Callers increment it before deciding what to do with the
    ''' row, and ErrorLimitReached compares it with ErrorsToSkip.
    ''' </summary>
    Dim _currentErrorCounter As Integer
    Dim _currentWarningCounter As Integer
    ''' <summary>
    ''' Output for conditional split rows that match no condition. PreExecute sets it to the first
    ''' output that carries an IsDefaultOutput property.
    ''' </summary>
    Dim mDefaultOutputID As Integer = 0
    Dim mSendRowsToAllMatchingOutputs As Boolean = False
    ''' <summary>
    ''' Truncation warnings fired by TruncateString. It rises one past MaxWarnings when the single
    ''' limit notice is posted, which stops any further truncation warning.
    ''' </summary>
    Dim _truncateWarningCount As Integer

    Private Const ROW_SKIP_MSG As String = "Row skipped because ErrorsToSkip setting is greater than 0."

    ''' <summary>
    ''' Bit flags read from ProcessingFlags. LoadProperties unpacks the three Boolean fields below
    ''' from them.
    ''' </summary>
    Private _processingOptions As ExpressionProcessingFlags
    Private _flagTruncateDecimalOnOutput As Boolean
    Private _flagRoundAtPoint5OrGreater As Boolean
    Private _flagBooleanAsZeroOrOne As Boolean
    Private _errOutput As IDTSOutput100
    ''' <summary>
    ''' Error and truncation choices. LoadProperties reads them only in Aggregator and DerivedColumn
    ''' modes, so in filter and split modes they keep their initial enum value.
    ''' </summary>
    Private _errorOption As Enums.ErrorAndTruncationOption
    Private _truncateOption As Enums.ErrorAndTruncationOption
    ''' <summary>
    ''' Warning cap. Zero or a negative value makes IsWarningAllowed return True every time; filter
    ''' and split modes never load it, so their row warnings are not capped.
    ''' </summary>
    Private _maxWarnings As Integer
    ''' <summary>
    ''' ErrorsToSkip. Zero disables skipping, and a negative value lets ErrorLimitReached report the
    ''' limit as never reached.
    ''' </summary>
    Private _maxErrorsToSkip As Integer
    ''' <summary>
    ''' When set, SetBufferValue writes numeric results as they are instead of truncating them to
    ''' the column scale.
    ''' </summary>
    Private _legacyMode As Boolean
    ''' <summary>
    ''' Read only in Aggregator mode. When set, a group change triggers CheckSortOrder.
    ''' </summary>
    Private _isInputSorted As Boolean
    Private propLoaded As Boolean

    ''' <summary>
    ''' Subclasses override this to choose the mode. Every phase of the component branches on it,
    ''' and this base returns DerivedColumn.
    ''' </summary>
    Public Overridable ReadOnly Property ExpressionMode() As ExpressionMode
        Get
            Return ZENMEFEN.TaskFactory.ExpressionMode.DerivedColumn
        End Get
    End Property

    REM this method is called at design time and also for doing pre-grading at runteim
    REM if the component is being run at runtime then it is not conneted to the pipeline and is in TestMode
    REM if the component is running at design time then it is part of the pipeline and not in TestMode
    Public ReadOnly Property TestMode() As Boolean
        Get
            ' The first assignment is True when a buffer manager exists. The next line compares
            ' that value with False and stores the comparison, so TestMode ends True exactly when
            ' BufferManager is Nothing.
            TestMode = (Not Me.BufferManager Is Nothing)
            TestMode = TestMode = False
        End Get
    End Property

    ''' <summary>
    ''' Matches a virtual input column against columnName in three ways, all ignoring case: its
    ''' identification string, its plain name, or the first double-quoted run of word characters
    ''' inside columnName. The first column that passes any test is returned.
    ''' </summary>
    Private Function FindColumn(ByVal columnCollection As IDTSVirtualInputColumnCollection100, ByVal columnName As String) As IDTSVirtualInputColumn100
        ' The pattern captures a quoted name such as "Sales Amount" inside a longer reference, and
        ' the quotes are trimmed off to form the short name. Regex.Match returns a failed Match,
        ' not Nothing, so input without quotes gives an empty short name.
        Dim nameMatch As Match = Regex.Match(columnName, "(?:\"")(\w+\s*)+(?:\"")", RegexOptions.IgnoreCase)
        Dim columnShortName As String = If(nameMatch IsNot Nothing, nameMatch.Value.Trim(""""c), String.Empty)

        Return columnCollection.OfType(Of IDTSVirtualInputColumn100)().FirstOrDefault(Function(column) _
                 String.Compare(column.IdentificationString, columnName, StringComparison.InvariantCultureIgnoreCase) = 0 _
                 OrElse _
                 String.Compare(column.Name, columnName, StringComparison.InvariantCultureIgnoreCase) = 0 _
                 OrElse _
                 String.Compare(column.Name, columnShortName, StringComparison.InvariantCultureIgnoreCase) = 0)
    End Function

    ''' <summary>
    ''' Linear scan that returns the first virtual column with this lineage ID, or Nothing.
    ''' </summary>
    Private Function FindColumn(ByVal columnCollection As IDTSVirtualInputColumnCollection100, ByVal lineageId As Integer) As IDTSVirtualInputColumn100
        For Each column As IDTSVirtualInputColumn100 In columnCollection
            If column.LineageID = lineageId Then
                Return column
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Name match over input columns; the True argument makes String.Compare ignore case. Returns
    ''' Nothing when no column matches.
    ''' </summary>
    Private Function FindColumn(ByVal columnCollection As IDTSInputColumnCollection100, ByVal columnName As String) As IDTSInputColumn100
        For Each column As IDTSInputColumn100 In columnCollection
            If String.Compare(column.Name, columnName, True) = 0 Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Lineage ID match over input columns, used first in ReinitializeMetaData because the ID
    ''' survives a rename and the name does not.
    ''' </summary>
    Private Function FindColumn(ByVal columnCollection As IDTSInputColumnCollection100, ByVal lineageId As Integer) As IDTSInputColumn100
        For Each column As IDTSInputColumn100 In columnCollection
            If column.LineageID = lineageId Then
                Return column
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Rewrites each column reference of the form ||number% in the named property as ||#number% and
    ''' sets ContainsID. For example, Amount||42% becomes Amount||#42%. Properties with any other
    ''' name are left untouched.
    ''' </summary>
    Protected Sub UpgradeCustomPropertiesForV1(ByVal props As IDTSCustomPropertyCollection100, Optional ByVal propertyName As String = "Expression")
        For Each prop As IDTSCustomProperty100 In props
            If prop.Name <> propertyName Then
                Continue For
            End If

            prop.ContainsID = True
            Dim Regex As Regex = New Regex("\|\|([0-9]+)%", RegexOptions.IgnoreCase)
            Dim mc As MatchCollection = Regex.Matches(prop.Value.ToString)
            Dim sTmp As String = prop.Value.ToString
            ' String.Replace changes every occurrence at once. A token that appears twice is fully
            ' rewritten on its first match, and the second match finds nothing left to replace.
            For Each ma As Match In mc
                sTmp = sTmp.Replace(ma.Groups(0).Value, "||#" & ma.Groups(1).Value & "%")
            Next
            prop.Value = sTmp
        Next

    End Sub

    ''' <summary>
    ''' After the base rebuild, walks the derived output columns and repairs column references that
    ''' have gone stale. When a token's lineage ID still belongs to an input column whose name has
    ''' changed, both Expression and FriendlyExpression are rewritten to use the new name.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        Me.AlwaysUseAllVirtualInputColumns = False
        MyBase.ReinitializeMetaData()

        If Me.ExpressionMode = ExpressionMode.DerivedColumn Then
            REM derived column names would have changed so upgrade column reference in FriendlyExpression
            For Each col As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

                Dim pFE As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "FriendlyExpression")
                Dim pE As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Expression")
                If pFE Is Nothing OrElse pE Is Nothing Then Continue For

                ' Captures the name and the lineage ID from tokens such as <<%Amount||42%>>. The
                ' leading < of the double bracket lies outside the match, and the tempered dot
                ' keeps the name from running past a closing %>>.
                Dim sREXPattern As String = "<%((?:(?!%>>).)*?)\|\|([0-9]+)%>>"

                Dim frgxp As New System.Text.RegularExpressions.Regex(sREXPattern)
                Dim mc As MatchCollection = frgxp.Matches(pE.Value.ToString)

                For Each m As Match In mc
                    Dim colName As String = m.Groups(1).Value
                    Dim colLineageID As Integer = Convert.ToInt32(m.Groups(2).Value)

                    ' Lookup order is input columns by lineage ID, then by name, then the virtual
                    ' input by lineage ID, then by name. Only a hit that is an IDTSInputColumn100
                    ' is acted on below, so virtual-input matches do not cause a rename.
                    Dim InputColExpr As Object = FindColumn(ComponentMetaData.InputCollection(0).InputColumnCollection, colLineageID)
                    If InputColExpr Is Nothing Then
                        InputColExpr = FindColumn(ComponentMetaData.InputCollection(0).InputColumnCollection, colName)
                    End If

                    If InputColExpr Is Nothing Then
                        InputColExpr = FindColumn(ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, colLineageID)
                    End If

                    If InputColExpr Is Nothing Then
                        InputColExpr = FindColumn(ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, colName)

                    End If
                    If InputColExpr IsNot Nothing AndAlso TypeOf InputColExpr Is IDTSInputColumn100 Then
                        Dim InColInfo As IDTSInputColumn100 = CType(InputColExpr, IDTSInputColumn100)
                        ' Renames only when the lineage ID matches but the name differs. Example:
                        ' token OldName||42 with input column 42 now called NewName turns
                        ' <<%OldName|| into <<%NewName|| in Expression, and LEN(OldName) into
                        ' LEN(NewName) in FriendlyExpression. Friendly references that are not
                        ' enclosed by a parenthesis or a comma are left unchanged.
                        If InColInfo.LineageID = colLineageID AndAlso String.Compare(InColInfo.Name, colName, True) <> 0 Then

                            REM change name in Expression and FriendlyExpression
                            pE.Value = System.Text.RegularExpressions.Regex.Replace(pE.Value.ToString, "<<%\s?" & Regex.Escape(colName) & "\s?\|\|", "<<%" & InColInfo.Name & "||", RegexOptions.IgnoreCase)
                            pFE.Value = System.Text.RegularExpressions.Regex.Replace(pFE.Value.ToString, "(\(\s?|,\s?)(" & Regex.Escape(colName) & ")\s?(\)|,)", "$1" & InColInfo.Name & "$3")
                        End If

                    End If

                Next

            Next
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the component from nothing: one input and one main output named after the mode.
    ''' When SupportErrorOut is set it also adds an error output, which becomes OutputCollection(1),
    ''' the slot LoadProperties reads back later. Ends by stamping the component version.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        Me.RemoveAllInputsOutputsAndCustomProperties()
        ' Dispositions are enabled so that columns and outputs can carry the error and truncation
        ' dispositions read in PrepareForNewColumns and ProcessRowDisposition.
        ComponentMetaData.UsesDispositions = True

        Me.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection.[New]()
        Dim sCompName As String = ""
        If ExpressionMode = ExpressionMode.Aggregator Then
            sCompName = "TF Aggregator "
        ElseIf ExpressionMode = ExpressionMode.ConditionalSplit Then
            sCompName = "TF Conditional Split "
        ElseIf ExpressionMode = ExpressionMode.FilterRows Then
            sCompName = "TF Filter "
        Else
            sCompName = "TF Derived Column "
        End If

        input.Name = sCompName & "Input"
        Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.[New]()
        output.Name = sCompName & "Output"
        ' An asynchronous output gets its own buffer through SynchronousInputID 0. A synchronous
        ' output shares the input buffer and needs a nonzero ExclusionGroup so rows can be sent to
        ' it with DirectRow, which every ProcessInput loop does.
        If Me.IsAsynchronousTransform Then
            output.SynchronousInputID = 0
            output.ExclusionGroup = 0
        Else
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1
        End If

        If SupportErrorOut Then
            output.ErrorOrTruncationOperation = "Error"
            output.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            ' The error output is bound to the same input with exclusion group 1, so
            ' DirectErrorRow can send failing rows to it instead of the main output.
            MyBase.AddErrorOutput("Error Output", input.ID, 1)
            _errOutput = MyBase.ComponentMetaData.OutputCollection(1)

            If Me.IsAsynchronousTransform Then
                _errOutput.SynchronousInputID = 0
                _errOutput.ExclusionGroup = 0
            End If
        End If
        REM set version for upgrade
        SetComponentVersion()
    End Sub

    ''' <summary>
    ''' Builds one ExpressionColumn from a variable, output or column definition and converts its
    ''' friendly expression to SSIS syntax. It records the columns, variables and connections the
    ''' expression uses, appends the ExpressionFieldInfo to exprFldInfoList for compilation, and
    ''' adds the entry to dictExprColumns under colInfo.Name. A non-variable definition that lacks
    ''' FriendlyExpression or Expression returns Nothing and adds nothing.
    ''' </summary>
    Private Function PrepareExpressionColumnList(ByVal parser As ExpressionEngine.ExpressionParser, _
    ByVal syntaxConverter As ExpressionEngine.PowerCenterToSSISConverter, _
    ByVal exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), _
    ByVal colCustomProps As IDTSCustomPropertyCollection100, _
    ByVal colInfo As ExpressionEngine.ExpressionFieldInfo, _
    ByVal dictExprColumns As Dictionary(Of String, ExpressionColumn), _
    ByVal inAllCols As List(Of ExpressionEngine.ExpressionFieldInfo), _
    ByVal inAllVars As List(Of ExpressionEngine.ExpressionFieldInfo), _
    ByVal inAllConns As List(Of ExpressionEngine.ExpressionFieldInfo)) As ExpressionColumn


        Dim sOriginalExpr As String = String.Empty
        Dim sOriginalExprWithBufColHolders As String = String.Empty

        Dim exprCol As New ExpressionColumn
        ' Variable definitions carry their expression, sort order and grouping inside colInfo.
        ' Every other definition reads them from custom properties, so only variable definitions
        ' may arrive with colCustomProps set to Nothing.
        If colInfo.IsVariableColumn Then
            sOriginalExpr = colInfo.Expression
            sOriginalExprWithBufColHolders = colInfo.ExpressionWithBufferIndex
            exprCol.SortOrder = colInfo.SortOrder
            exprCol.GroupBy = colInfo.GroupBy
        Else

            If colCustomProps.Count <= 0 Then
                Return Nothing
            End If
            ' The collection indexer throws when a property is missing, and that case is treated
            ' as "no expression here".
            Try
                sOriginalExpr = colCustomProps("FriendlyExpression").Value.ToString
                sOriginalExprWithBufColHolders = colCustomProps("Expression").Value.ToString
            Catch
                Return Nothing
            End Try
            ' EvaluationOrder becomes SortOrder, which drives SortExpressionDictionary, the
            ' negative keys for variables in PopulateBufferGroupInfo, and the Col# value shown in
            ' error messages.
            Dim pSorder As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(colCustomProps, "EvaluationOrder")
            If pSorder IsNot Nothing Then exprCol.SortOrder = Convert.ToInt32(pSorder.Value)

            ' Grouping only has meaning for the aggregator. In every other mode GroupBy keeps its
            ' initial value.
            If Me.ExpressionMode = ExpressionMode.Aggregator Then
                Dim pIsGroupBy As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(colCustomProps, "IsGroupBy")
                If pIsGroupBy IsNot Nothing Then
                    exprCol.GroupBy = Convert.ToBoolean(pIsGroupBy.Value)
                End If
            End If
        End If
        exprCol.Expression = sOriginalExpr
        exprCol.ExpressionWithPlaceHolders = sOriginalExprWithBufColHolders

        Dim syntaxConverters As ZENMEFEN.ExpressionEngine.PowerCenterToSSISConverter = syntaxConverter

        ' The shared converter is pointed at the full input, variable and connection lists before
        ' each conversion, so references in every column resolve against the same scope.
        syntaxConverters.InputPorts = inAllCols
        syntaxConverters.InputVariables = inAllVars
        syntaxConverters.InputConnections = inAllConns

        Dim exprFldInfo As New ExpressionEngine.ExpressionFieldInfo(colInfo.Name, colInfo.LineageID, colInfo.ISDatatype, colInfo.Length, colInfo.Precision, colInfo.Scale, exprCol.Expression)
        ' Validation and conversion work on the Friendly language text given in exprFldInfo, not
        ' on the stored friendly expression flag.
        syntaxConverters.Options.UseFriendlyExpressionForValidation = False

        ' Converts the friendly text into SSIS syntax. The results are read back below from
        ' exprFldInfo: ExpressionNew, Tokens and CustomFunctionFound.
        syntaxConverters.ConvertSyntax(parser, exprFldInfo, ExpressionEngine.Enums.enumExpressionLanguage.Friendly, ExpressionEngine.Enums.enumExpressionLanguage.SSIS)
        exprCol.Name = colInfo.Name
        ' ExpressionInfo is a clone of colInfo, so the property overrides in the With block below
        ' change only this entry's copy.
        exprCol.ExpressionInfo = colInfo.Clone()
        exprCol.OutputId = colInfo.OutputID
        exprCol.IsOutput = colInfo.IsOutput
        With exprCol.ExpressionInfo
            .SortOrder = exprCol.SortOrder
            .ExpressionNew = exprFldInfo.ExpressionNew
            .ExpressionWithPlaceholders = sOriginalExprWithBufColHolders
            .CodePage = colInfo.CodePage
            .ISDatatype = colInfo.ISDatatype
            .Expression = sOriginalExpr
            .IsVariableColumn = colInfo.IsVariableColumn
            .ErrorRowDisposition = colInfo.ErrorRowDisposition
            .TruncateRowDisposition = colInfo.TruncateRowDisposition
            Dim isTestMode As Boolean = Me.TestMode
            ' Only input-bound columns get a real buffer index, and only at runtime when a buffer
            ' manager exists. Variables and output conditions are marked Create_Var instead.
            If colInfo.IsVariableColumn = False AndAlso colInfo.IsOutput = False Then
                If isTestMode = False Then
                    exprCol.BufferIndex = FindBufferIndexByLineageID(colInfo.LineageID)
                End If
                .BufferIndex = exprCol.BufferIndex
            Else
                REM for runtime  exprCol.bufferindex is must because 
                REM this property is only required at runtime
                REM but for design time exprinfo.bufferindex is must because
                REM this parameter is need for converting to friendly expression.
                exprCol.ColumnAction = ColumnActions.NewColActions.Create_Var

            End If

            Dim bufferCols As List(Of ExpressionFieldInfo) = Nothing
            Dim bufferVars As List(Of ExpressionFieldInfo) = Nothing
            Dim bufferConns As List(Of ExpressionFieldInfo) = Nothing

            ' Resolves placeholders to buffer positions and reports the columns, variables and
            ' connections the expression uses. PrepareUsedVariableList later reads UsedVariables
            ' to decide which variable values to load.
            .ExpressionWithBufferIndex = PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(.ExpressionWithPlaceholders, bufferCols, bufferVars, bufferConns, True, GetSelectedLang(), isTestMode, syntaxConverter, Me, colInfo.IsDataFlowExpr)
            .UsedColumns = bufferCols
            .UsedVariables = bufferVars
            .UsedConnections = bufferConns

            .CustomFunctionFound = exprFldInfo.CustomFunctionFound
            .Tokens = exprFldInfo.Tokens
            ' exprFldInfoList is the list PrepareAssembly compiles. Each entry added here becomes
            ' one method of the generated class.
            exprFldInfoList.Add(exprCol.ExpressionInfo)
        End With

        ' Dictionary.Add throws ArgumentException for a second definition with the same name. This
        ' applies across variables, output columns and input columns alike.
        dictExprColumns.Add(colInfo.Name, exprCol)


        Return exprCol

    End Function

    ''' <summary>
    ''' Prepares task-level variable definitions. Each conversion's functions are appended to
    ''' funList, which PrepareAssembly passes to AsmGen.
    ''' </summary>
    Private Sub PrepareForVariableColumns(ByVal dictExprColumns As Dictionary(Of String, ExpressionColumn), _
     ByVal parser As ExpressionEngine.ExpressionParser, _
     ByVal syntaxConverter As ExpressionEngine.PowerCenterToSSISConverter, _
     ByVal funList As List(Of ExpressionEngine.Token), _
     ByVal exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllCols As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllVars As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllConns As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inOnlyVarCols As List(Of ExpressionEngine.ExpressionFieldInfo))


        REM First Prepare for Variables defined at the Task Level
        For Each colInfo As ExpressionEngine.ExpressionFieldInfo In inOnlyVarCols
            PrepareExpressionColumnList(parser, syntaxConverter, exprFldInfoList, Nothing, colInfo, dictExprColumns, inAllCols, inAllVars, inAllConns)

            ' The converter is queried after every single conversion, so functions from each
            ' definition end up in funList.
            funList.AddRange(syntaxConverter.GetUsedFunctions())
        Next


    End Sub


    ''' <summary>
    ''' Used in ConditionalSplit and FilterRows modes. Each non-error output except the default one
    ''' becomes a Boolean expression entry whose OutputId is the output that matching rows are sent
    ''' to.
    ''' </summary>
    Private Sub PrepareForOutputs(ByVal dictExprColumns As Dictionary(Of String, ExpressionColumn), _
     ByVal parser As ExpressionEngine.ExpressionParser, _
     ByVal syntaxConverter As ExpressionEngine.PowerCenterToSSISConverter, _
     ByVal funList As List(Of ExpressionEngine.Token), _
     ByVal exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllCols As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllVars As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllConns As List(Of ExpressionEngine.ExpressionFieldInfo))

        For Each op As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
            If op.IsErrorOut Then
                Continue For
            End If

            Dim colInfo As ExpressionEngine.ExpressionFieldInfo
            ' The default output has no condition of its own; PreExecute records its ID in
            ' mDefaultOutputID instead.
            If Not SharedMethods.GetCustomPropertyInCollection(op.CustomPropertyCollection, "IsDefaultOutput") Is Nothing Then Continue For

            ' Lineage 0 and Boolean type because the condition's value only decides routing and is
            ' never written to a buffer column.
            colInfo = New ExpressionEngine.ExpressionFieldInfo(op.Name, 0, ExpressionEngine.Enums.SSISDataType.[Boolean], 0, 0, 0, "")
            colInfo.IsOutput = True
            colInfo.OutputID = op.ID
            PrepareExpressionColumnList(parser, syntaxConverter, exprFldInfoList, op.CustomPropertyCollection, colInfo, dictExprColumns, inAllCols, inAllVars, inAllConns)

            funList.AddRange(syntaxConverter.GetUsedFunctions())

        Next

    End Sub

    ''' <summary>
    ''' Prepares the computed columns on the first output; output columns without custom properties
    ''' are skipped. Error and truncation dispositions are settled here. With
    ''' Use_Column_Disposition, a column set to RD_NotUsed inherits the output's disposition;
    ''' otherwise the component-wide option is stored on the column.
    ''' </summary>
    Private Sub PrepareForNewColumns(ByVal dictExprColumns As Dictionary(Of String, ExpressionColumn), _
     ByVal parser As ExpressionEngine.ExpressionParser, _
     ByVal syntaxConverter As ExpressionEngine.PowerCenterToSSISConverter, _
     ByVal funList As List(Of ExpressionEngine.Token), _
     ByVal exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllCols As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllVars As List(Of ExpressionEngine.ExpressionFieldInfo), _
     ByVal inAllConns As List(Of ExpressionEngine.ExpressionFieldInfo))


        Dim op As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)
        Dim outCols As IDTSOutputColumnCollection100 = op.OutputColumnCollection
        For Each op_col As IDTSOutputColumn100 In outCols
            Dim colInfo As ExpressionEngine.ExpressionFieldInfo
            If op_col.CustomPropertyCollection.Count <= 0 Then
                Continue For
            End If
            colInfo = New ExpressionEngine.ExpressionFieldInfo(op_col.Name, op_col.LineageID, op_col.DataType, op_col.Length, op_col.Precision, op_col.Scale, "")
            ' Reads the _errorOption and _truncateOption fields, so at runtime LoadProperties has
            ' to run before this, as PreExecute arranges.
            If _errorOption = Enums.ErrorAndTruncationOption.Use_Column_Disposition Then
                If op_col.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed Then
                    colInfo.ErrorRowDisposition = CInt(op.ErrorRowDisposition)
                Else
                    colInfo.ErrorRowDisposition = CInt(op_col.ErrorRowDisposition)
                End If
            Else
                colInfo.ErrorRowDisposition = CInt(_errorOption)
            End If

            If _truncateOption = Enums.ErrorAndTruncationOption.Use_Column_Disposition Then
                If op_col.TruncationRowDisposition = DTSRowDisposition.RD_NotUsed Then
                    colInfo.TruncateRowDisposition = CInt(op.TruncationRowDisposition)
                Else
                    colInfo.TruncateRowDisposition = CInt(op_col.TruncationRowDisposition)
                End If
            Else
                colInfo.TruncateRowDisposition = CInt(_truncateOption)
            End If

            PrepareExpressionColumnList(parser, syntaxConverter, exprFldInfoList, op_col.CustomPropertyCollection, colInfo, dictExprColumns, inAllCols, inAllVars, inAllConns)
            funList.AddRange(syntaxConverter.GetUsedFunctions())

        Next

    End Sub

    ''' <summary>
    ''' Input columns that carry custom properties hold expressions whose results are written back
    ''' into that input column's own buffer slot. Their dispositions always come from the first
    ''' output.
    ''' </summary>
    Private Sub PrepareForReplaceColumns(ByVal dictExprColumns As Dictionary(Of String, ExpressionColumn), _
    ByVal parser As ExpressionEngine.ExpressionParser, _
    ByVal syntaxConverter As ExpressionEngine.PowerCenterToSSISConverter, _
    ByVal funList As List(Of ExpressionEngine.Token), _
    ByVal exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), _
    ByVal inAllCols As List(Of ExpressionEngine.ExpressionFieldInfo), _
    ByVal inAllVars As List(Of ExpressionEngine.ExpressionFieldInfo), _
    ByVal inAllConns As List(Of ExpressionEngine.ExpressionFieldInfo))

        Dim op As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)
        Dim inCols As IDTSInputColumnCollection100 = Me.ComponentMetaData.InputCollection(0).InputColumnCollection
        For Each ip_col As IDTSInputColumn100 In inCols

            Dim colInfo As ExpressionEngine.ExpressionFieldInfo
            If ip_col.CustomPropertyCollection.Count <= 0 Then
                Continue For
            End If

            colInfo = New ExpressionEngine.ExpressionFieldInfo(ip_col.Name, ip_col.LineageID, ip_col.DataType, ip_col.Length, ip_col.Precision, ip_col.Scale, "")
            colInfo.CodePage = ip_col.CodePage
            ' Input columns have no dispositions of their own here, so the main output's settings
            ' are copied onto the column.
            colInfo.ErrorRowDisposition = CInt(op.ErrorRowDisposition)
            colInfo.TruncateRowDisposition = CInt(op.TruncationRowDisposition)

            PrepareExpressionColumnList(parser, syntaxConverter, exprFldInfoList, ip_col.CustomPropertyCollection, colInfo, dictExprColumns, inAllCols, inAllVars, inAllConns)

            funList.AddRange(syntaxConverter.GetUsedFunctions())
        Next


    End Sub


    ''' <summary>
    ''' Resets _mExprColumnsDict, funList and exprFldInfoList and refills them for the current mode.
    ''' The lists are ByRef, so callers receive the fresh instances.
    ''' </summary>
    Private Sub PrepareExpressionColumns(ByRef funList As List(Of ExpressionEngine.Token), _
        ByRef exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), _
        ByVal parser As ExpressionEngine.ExpressionParser, _
        ByVal syntaxConverter As ExpressionEngine.PowerCenterToSSISConverter)

        _mExprColumnsDict.Clear()
        funList = New List(Of ExpressionEngine.Token)
        exprFldInfoList = New List(Of ExpressionEngine.ExpressionFieldInfo)
        ' Split and filter modes only have output conditions. The four lists filled below are
        ' passed on as columns, variables and connections.
        If Me.ExpressionMode = ExpressionMode.ConditionalSplit OrElse Me.ExpressionMode = ExpressionMode.FilterRows Then
            Dim NA As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
            Dim NB As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
            Dim NC As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
            Dim ND As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
            Dim N1 As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(Nothing, ComponentMetaData)
            ExpressionBaseUtil.PopulatesInputInfo(Me.ComponentMetaData, Nothing, N1, NA, NB, NC, ND, Nothing)
            PrepareForOutputs(_mExprColumnsDict, parser, syntaxConverter, funList, exprFldInfoList, NA, NB, NC)
            Return
        End If

        Dim inAllCols As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
        Dim inAllVars As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
        Dim inAllConns As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
        Dim inOnlyVarCols As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing

        ' Same call as in the branch above but without a connection list. Variable-only
        ' definitions come back in inOnlyVarCols and are prepared first.
        ExpressionBaseUtil.PopulatesInputInfo(Me.ComponentMetaData, Nothing, Nothing, inAllCols, inAllVars, inAllConns, inOnlyVarCols, Nothing)

        REM first prepare for variables defined 
        PrepareForVariableColumns(_mExprColumnsDict, parser, syntaxConverter, funList, exprFldInfoList, inAllCols, inAllVars, inAllConns, inOnlyVarCols)
        REM then for outputs defined and NOTE that we don't handel variables here because of filters and conditional split
        REM then for Columns defined at individual outputs for Derived Column and Aggregator
        REM then for Columns defined at Input Collection for Lookup and Update Column
        PrepareForNewColumns(_mExprColumnsDict, parser, syntaxConverter, funList, exprFldInfoList, inAllCols, inAllVars, inAllConns)
        ' All three passes fill the same dictionary, so names must be unique across variables, new
        ' columns and replaced input columns.
        PrepareForReplaceColumns(_mExprColumnsDict, parser, syntaxConverter, funList, exprFldInfoList, inAllCols, inAllVars, inAllConns)

    End Sub

    ''' <summary>
    ''' Builds one entry per distinct normalized variable name used by any expression, with the
    ''' value read through GetVariableValue at this moment. The table is cleared first, so repeated
    ''' preparation leaves no stale names.
    ''' </summary>
    Private Sub PrepareUsedVariableList(ByRef varList As Hashtable, ByVal dictExprColumns As Dictionary(Of String, ExpressionColumn))
        If varList Is Nothing Then
            varList = New Hashtable
        End If
        varList.Clear()

        For Each colInfo As KeyValuePair(Of String, ExpressionColumn) In dictExprColumns
            For Each usedVar As ExpressionEngine.ExpressionFieldInfo In colInfo.Value.ExpressionInfo.UsedVariables
                If Not varList.ContainsKey(usedVar.NameNormalizedForISVariable) Then
                    ' ContainsKey prevents a duplicate-key error when several expressions use the
                    ' same variable.
                    varList.Add(usedVar.NameNormalizedForISVariable, GetVariableValue(usedVar.NameNormalizedForISVariable))
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Appends either the stored LastError or an empty-expression message to sErr, never both. The
    ''' three indexer lookups throw when a property is missing, which is why callers wrap this in
    ''' Try.
    ''' </summary>
    Private Shared Sub GetExpressionColumnError(ByRef sErr As String, ByVal objTypeAndName As String, ByVal custProps As IDTSCustomPropertyCollection100)
        Dim lastError As String = custProps("LastError").Value.ToString()
        Dim expr As String = custProps("Expression").Value.ToString()
        Dim sFrndlyExpr As String = custProps("FriendlyExpression").Value.ToString()
        ' A stored error wins, and the empty-expression check only runs when no LastError exists.
        If Not String.IsNullOrEmpty(lastError) Then
            sErr = String.Format("{0}Expression error in [{1}] - {2}{3}", sErr, objTypeAndName, lastError, vbCrLf)
            Return
        End If

        If String.IsNullOrEmpty(expr) OrElse String.IsNullOrEmpty(sFrndlyExpr) Then
            sErr = String.Format("{0}Expression cannot be empty in [{1}] {2}", sErr, objTypeAndName, vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Validation order: exactly one input, valid input columns, stored errors, then a full
    ''' expression check. Any failure returns before MyBase.Validate is reached.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        If ComponentMetaData.InputCollection.Count <> 1 Then
            Dim cancelValue As Boolean
            ComponentMetaData.FireError(7, ComponentMetaData.Name, "Incorrect number of inputs", "", 0, cancelValue)
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        If Not ComponentMetaData.AreInputColumnsValid Then
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        Try
            REM validate for syntax errors
            Dim serr As String = GetStoredErrors(ComponentMetaData)
            Dim cancelValue As Boolean
            ' Stored errors ask the designer for new metadata rather than marking the component
            ' broken.
            If Not String.IsNullOrEmpty(serr) Then
                ComponentMetaData.FireError(8, ComponentMetaData.Name, serr.Trim(), "", 0, cancelValue)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            serr = ""
            ' Runs the full preparation and expression validation in test mode, using the stored
            ' SSIS expressions instead of the friendly ones.
            If Not ValidateForBadExpressions(ExpressionMode, serr, True, False) Then
                ComponentMetaData.FireError(8, ComponentMetaData.Name, serr.Trim(), "", 0, cancelValue)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

        Catch comEx As COMException
            Dim cancelValue As Boolean
            ' COM failures are reported with the description the metadata gives for their code,
            ' and the component is marked corrupt.
            ComponentMetaData.FireError(comEx.ErrorCode, ComponentMetaData.Name, ComponentMetaData.GetErrorDescription(comEx.ErrorCode), "", 0, cancelValue)
            Return DTSValidationStatus.VS_ISCORRUPT
        Catch ex As Exception
            Dim cancelValue As Boolean
            ComponentMetaData.FireError(8, ComponentMetaData.Name, ex.Message, "", 0, cancelValue)
            Return DTSValidationStatus.VS_ISCORRUPT
        End Try

        Return MyBase.Validate()
    End Function

    ''' <summary>
    ''' PreExecute's path into the engine: builds the columns, loads the variable values and, when
    ''' compileAsm is set and at least one column exists, compiles them and binds the delegates.
    ''' Columns are always gathered into _mExprColumnsDict, while dictExprCols drives the variable
    ''' list, the compile check and the sort, so PreExecute passes _mExprColumnsDict for both.
    ''' </summary>
    Private Sub PrepareExpressionEngine(ByVal dictExprCols As Dictionary(Of String, ExpressionColumn), ByVal compileAsm As Boolean)

        If dictExprCols Is Nothing Then
            dictExprCols = New Dictionary(Of String, ExpressionColumn)
        End If
        Dim funList As List(Of ExpressionEngine.Token) = Nothing
        Dim exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
        Dim parser As New ExpressionEngine.ExpressionParser()
        Dim syntaxConverter As New ExpressionEngine.PowerCenterToSSISConverter()
        ' The converter's CompileAssembly option follows the caller's wish, so design-time
        ' preparation and runtime compilation can share this path.
        syntaxConverter.Options.CompileAssembly = compileAsm

        PrepareExpressionColumns(funList, exprFldInfoList, parser, syntaxConverter)

        ' Must follow PrepareExpressionColumns, because the variable names come from each entry's
        ' UsedVariables.
        PrepareUsedVariableList(_mArrVars, dictExprCols)

        ' Compilation is skipped when nothing is defined. ProcessInput_ExpressionTrans then passes
        ' rows straight through without needing delegates.
        If compileAsm AndAlso dictExprCols.Count > 0 Then
            PrepareAssembly(exprFldInfoList, funList)
        End If

        ' Sorting happens after the delegates are bound. The runtime loops visit entries in the
        ' order the dictionary is left in.
        ExpressionBaseUtil.SortExpressionDictionary(dictExprCols)


    End Sub

    ''' <summary>
    ''' Runtime setup, where order matters. Counters and column maps are cleared before
    ''' LoadColumnIndexMap adds to them again, and properties load before PrepareExpressionEngine
    ''' because PrepareForNewColumns reads the error and truncation options.
    ''' </summary>
    Public Overrides Sub PreExecute()

        Dim preStartTime As Date = Now
        MyBase.PreExecute()
        ResetVariables()
        LoadProperties()
        REM this code run at preexecute stage

        If Me.ExpressionMode = ExpressionMode.ConditionalSplit Then
            REM find which is the default output
            REM Initialize the Default output ID used to redirect the row when no condition is matched in the Component
            For Each op As IDTSOutput100 In ComponentMetaData.OutputCollection
                Try
                    ' The indexer throws when the output lacks IsDefaultOutput, so the first
                    ' output that has the property sets mDefaultOutputID and ends the scan. When
                    ' no output has it, the ID stays 0.
                    Dim pIsDefaultOutput As IDTSCustomProperty100 = op.CustomPropertyCollection("IsDefaultOutput")
                    mDefaultOutputID = op.ID
                    Exit For
                Catch ex As Exception
                    REM ignore error if the property is not defined then it is not the default output
                End Try
            Next

            Try
                ' A missing property leaves the field False, so a row goes only to the first
                ' output whose condition is True.
                mSendRowsToAllMatchingOutputs = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("SendRowsToAllMatchingOutputs").Value)
            Catch
                REM for backward compaitiblity
                REM if prooperty is not set assume false
            End Try
        End If

        ' Compiles with delegates bound. tsTime below therefore measures property loading plus
        ' compilation.
        PrepareExpressionEngine(_mExprColumnsDict, True)

        Dim tsTime As TimeSpan = Now - preStartTime

        ' Error output ID and index must be known before any row can be redirected.
        Me.GetErrorOutputInfo(Me.errorOutputId, Me.errorOutputIndex)

        output = Me.ComponentMetaData.OutputCollection(0)
        outputID = output.ID
        input = ComponentMetaData.InputCollection(0)

        ComponentMetaData.FireInformation(0, ComponentMetaData.Name, String.Format("PreExecute Phase took total {0} seconds", tsTime.TotalMilliseconds / 1000), "", 0, False)

        ' Only modes that write values need buffer column metadata. Derived columns write into the
        ' shared input buffer and the aggregator into its own output buffer; split and filter only
        ' route rows.
        If Me.ExpressionMode = ExpressionMode.DerivedColumn Then
            LoadColumnIndexMap(input.Buffer, BufferColumnLookup)
        ElseIf Me.ExpressionMode = ExpressionMode.Aggregator Then
            LoadColumnIndexMap(output.Buffer, BufferColumnLookup)
        End If

    End Sub

    ''' <summary>
    ''' Records one DTP_BUFFCOL per column index from 0 to count - 1. It uses Add, so the list must
    ''' start empty, which ResetVariables ensures.
    ''' </summary>
    Private Sub LoadColumnIndexMap(ByVal buffType As Integer, ByVal list As Dictionary(Of Integer, DTP_BUFFCOL))

        For lColIdx As Integer = 0 To Convert.ToInt32(BufferManager.GetColumnCount(buffType)) - 1
            Dim bufColInfo As DTP_BUFFCOL

            BufferManager.GetColumnInfo(buffType, lColIdx, bufColInfo)

            list.Add(lColIdx, bufColInfo)
        Next
    End Sub

    ''' <summary>
    ''' Clears per-run state, so a package that runs this component again starts with zero rows,
    ''' groups, warnings and errors.
    ''' </summary>
    Private Sub ResetVariables()
        If ssisInBufferColInfoList IsNot Nothing Then ssisInBufferColInfoList.Clear()
        If ssisOutBufferColInfoList IsNot Nothing Then ssisOutBufferColInfoList.Clear()

        _rowNum = 0
        _groupInfoPopulated = False
        _groupPrevRowValues.Clear()
        _groupChanged = False
        _groupNumber = 0
        _isInputSortedInDescOrder = False
        _isInputSortOrderDecided = False
        _truncateWarningCount = 0
        _currentErrorCounter = 0
        _currentWarningCounter = 0
        mRowsPresent = False

    End Sub


    ''' <summary>
    ''' Sends each row to the output of the first condition that evaluates True, in dictionary
    ''' order. A row that matches no condition is not directed anywhere and leaves the flow. A row
    ''' skipped by ProcessSkipRowOrAbort is not directed either.
    ''' </summary>
    Public Sub ProcessInput_FilterTrans(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

        Dim flagFirstCol As Boolean
        Dim expColumn As ExpressionColumn = Nothing
        While buffer.NextRow()
            flagFirstCol = True
            Try
                REM now test for all the filter conditions
                For Each kvp As KeyValuePair(Of String, ExpressionColumn) In _mExprColumnsDict
                    expColumn = kvp.Value

                    ' Exit For stops at the first match, so later conditions are not evaluated for
                    ' that row.
                    If Convert.ToBoolean(expColumn.MethodDelegate(_mArrVars, buffer, flagFirstCol)) Then ' if the condition is true then direct the row to the matching output

                        buffer.DirectRow(expColumn.OutputId)
                        Exit For
                    End If
                Next
            Catch comEx As System.Runtime.InteropServices.COMException
                _currentErrorCounter += 1
                If Me.ProcessSkipRowOrAbort(comEx, expColumn) Then
                    Continue While
                End If
                Me.ProcessRowDisposition(comEx, buffer, expColumn)
            Catch ex As Exception
                _currentErrorCounter += 1
                Me.ProcessRowDisposition(ex, buffer, expColumn)

            End Try
        End While

    End Sub

    ''' <summary>
    ''' Works like the filter, except that unmatched rows go to the default output, and with
    ''' SendRowsToAllMatchingOutputs a row goes to every output whose condition is True. Example: if
    ''' conditions A and B are both True, the row goes to A only when the flag is off, and to A and
    ''' B when it is on; if neither is True, it goes to the default output.
    ''' </summary>
    Public Sub ProcessInput_ConditionalSplitTrans(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

        Dim flagFirstCol As Boolean
        Dim defaultOutputCondition As Boolean = False
        Dim expColumn As ExpressionColumn = Nothing

        While buffer.NextRow()
            flagFirstCol = True
            defaultOutputCondition = False
            Try
                For Each kvp As KeyValuePair(Of String, ExpressionColumn) In _mExprColumnsDict
                    expColumn = kvp.Value
                    If Convert.ToBoolean(expColumn.MethodDelegate(_mArrVars, buffer, flagFirstCol)) Then ' if the condition is true then direct the row to the matching output
                        buffer.DirectRow(expColumn.OutputId)
                        defaultOutputCondition = True
                        ' Without the flag the loop ends at the first match, so a row is sent to
                        ' exactly one output.
                        If Not mSendRowsToAllMatchingOutputs Then
                            Exit For
                        End If

                    End If
                Next

                ' A failure inside the loop jumps to the Catch before this point, so a failing row
                ' is not sent to the default output here.
                If Not defaultOutputCondition Then
                    REM"Use the default value set for Default Output Id"
                    buffer.DirectRow(mDefaultOutputID)
                End If
                defaultOutputCondition = False

            Catch comEx As System.Runtime.InteropServices.COMException
                _currentErrorCounter += 1
                If Me.ProcessSkipRowOrAbort(comEx, expColumn) Then
                    Continue While
                End If
                Me.ProcessRowDisposition(comEx, buffer, expColumn)
            Catch ex As Exception
                _currentErrorCounter += 1
                Me.ProcessRowDisposition(ex, buffer, expColumn)
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Case-insensitive name search over an ExpressionFieldInfo list. Returns the position and sets
    ''' retColInfo, or returns -1 and leaves retColInfo unchanged.
    ''' </summary>
    Private Function FindBufferColIndexFromColName(ByVal objName As String, ByVal Buffer As List(Of ExpressionEngine.ExpressionFieldInfo), ByRef retColInfo As ExpressionEngine.ExpressionFieldInfo) As Integer
        For i As Integer = 0 To Buffer.Count - 1
            If Buffer(i).Name.ToLower() = objName.ToLower() Then
                retColInfo = Buffer(i)
                Return i
            End If
        Next
        Return -1

    End Function


    ''' <summary>
    ''' Derived column loop: evaluates every expression for each row, writes each result to its
    ''' buffer slot, then sends the row to the main output unless a failure redirected or skipped
    ''' it.
    ''' </summary>
    Public Sub ProcessInput_ExpressionTrans(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
        ' With no expressions there are no delegates to call, so every row passes straight to the
        ' main output.
        If _mExprColumnsDict.Count = 0 Then
            While buffer.NextRow()
                buffer.DirectRow(Me.outputID)
            End While
            Return
        End If


        Dim redirectToError As Boolean = False
        REM firstColflag turns false after the very first column all other columns have to keep this flag false
        While buffer.NextRow()
            ' The flag is reset for each row so that the first delegate call of the row receives
            ' True.
            Dim flagFirstCol As Boolean = True
            _rowNum += 1
            Dim colInfo As ExpressionColumn = Nothing
            For Each kvp As KeyValuePair(Of String, ExpressionColumn) In _mExprColumnsDict 'sorted list of expression columns based on sort order for column definition based on sort order for variables
                Dim result As Object = Nothing
                Try
                    colInfo = kvp.Value
                    ' A variable-action entry is invoked only while flagFirstCol is still True,
                    ' that is, before any other delegate has run for this row. After that call the
                    ' flag is False, so later variable entries in the same row are not invoked
                    ' from this loop.
                    If colInfo.IsVarColumnAction Then
                        If flagFirstCol Then
                            colInfo.MethodDelegate(_mArrVars, buffer, flagFirstCol)
                            flagFirstCol = False
                        End If
                        Continue For
                    End If

                    ' Only the first delegate call of the row receives True; every later call
                    ' receives False.
                    result = colInfo.MethodDelegate(_mArrVars, buffer, flagFirstCol)
                    flagFirstCol = False
                    SetBufferValue(buffer, colInfo.BufferIndex, result)
                Catch comEx As System.Runtime.InteropServices.COMException
                    _currentErrorCounter += 1
                    ' Keeping the value that failed lets ProcessTruncateData copy it and lets
                    ' error messages show it as BufferValue. When the delegate itself threw, the
                    ' value is Nothing.
                    colInfo.ExpressionInfo.TestValue = result
                    ' Only COM errors can carry skip or abort codes. When ProcessSkipRowOrAbort
                    ' returns False, the error still goes through the normal row disposition.
                    If Me.ProcessSkipRowOrAbort(comEx, colInfo) Then
                        redirectToError = True
                        Exit For
                    End If
                    ' True means the row was redirected or skipped, so evaluation stops and the
                    ' row is kept off the main output. False, after a null or truncated text was
                    ' written, lets the remaining columns run.
                    If Me.ProcessRowDisposition(comEx, buffer, colInfo) Then
                        redirectToError = True
                        Exit For
                    End If
                Catch ex As Exception
                    _currentErrorCounter += 1
                    colInfo.ExpressionInfo.TestValue = result
                    If Me.ProcessRowDisposition(ex, buffer, colInfo) Then
                        redirectToError = True
                        Exit For
                    End If
                End Try
            Next

            ' A redirected or skipped row was already handled, so only rows with no such failure
            ' go to the main output. The flag is then reset for the next row.
            If Not redirectToError Then
                buffer.DirectRow(Me.outputID)
            End If
            redirectToError = False
        End While
    End Sub

    REM this function is used to go to a particular function based on expressionmode
    Private ReadOnly Property BufferColumnLookup() As Dictionary(Of Integer, DTP_BUFFCOL)
        Get
            ' The aggregator writes to its asynchronous output buffer, so its metadata comes from
            ' the output list. Every other mode writes into the input buffer.
            If Me.ExpressionMode = ExpressionMode.Aggregator Then
                Return ssisOutBufferColInfoList
            Else
                Return ssisInBufferColInfoList
            End If
        End Get
    End Property

    ''' <summary>
    ''' Writes value with the setter that matches the column's SSIS type from BufferColumnLookup;
    ''' Nothing becomes NULL. Conversion failures such as FormatException or OverflowException
    ''' propagate to the caller, which hands them to the row disposition.
    ''' </summary>
    Private Sub SetBufferValueForDataType(ByVal buffer As PipelineBuffer, ByVal bufferIndex As Integer, ByVal value As Object)
        If value Is Nothing Then
            buffer.SetNull(bufferIndex)
            Return
        End If
        ' The map must already hold bufferIndex, which LoadColumnIndexMap ensures for
        ' DerivedColumn and Aggregator modes.
        Dim colDataType As Wrapper.DataType = BufferColumnLookup(bufferIndex).DataType
        Select Case colDataType
            Case Wrapper.DataType.DT_NULL
                buffer.SetNull(bufferIndex)
            Case Wrapper.DataType.DT_BOOL
                buffer.SetBoolean(bufferIndex, Convert.ToBoolean(value))
            Case Wrapper.DataType.DT_BYTES
                buffer.SetBytes(bufferIndex, CType(value, Byte()))
            Case Wrapper.DataType.DT_CY, Wrapper.DataType.DT_DECIMAL, Wrapper.DataType.DT_NUMERIC
                buffer.SetDecimal(bufferIndex, Convert.ToDecimal(value))
            Case Wrapper.DataType.DT_DBDATE
                buffer.SetDate(bufferIndex, Convert.ToDateTime(value))
            Case Wrapper.DataType.DT_DATE, Wrapper.DataType.DT_DBTIMESTAMP
                buffer.SetDateTime(bufferIndex, Convert.ToDateTime(value))
            Case Wrapper.DataType.DT_DBTIME, Wrapper.DataType.DT_DBTIME2
                ' Time values go through their string form, so the value must print as something
                ' TimeSpan.Parse accepts, such as 13:45:00.
                buffer.SetTime(bufferIndex, TimeSpan.Parse(value.ToString()))
            Case Wrapper.DataType.DT_DBTIMESTAMP2
                buffer.SetDateTime(bufferIndex, Convert.ToDateTime(value))
            Case Wrapper.DataType.DT_DBTIMESTAMPOFFSET
                buffer.SetDateTimeOffset(bufferIndex, DateTimeOffset.Parse(value.ToString()))
            Case Wrapper.DataType.DT_GUID
                buffer.SetGuid(bufferIndex, New Guid(value.ToString()))
            Case Wrapper.DataType.DT_I1
                buffer.SetSByte(bufferIndex, Convert.ToSByte(value))
            Case Wrapper.DataType.DT_I2
                buffer.SetInt16(bufferIndex, Convert.ToInt16(value))
            Case Wrapper.DataType.DT_I4
                buffer.SetInt32(bufferIndex, Convert.ToInt32(value))
            Case Wrapper.DataType.DT_I8
                buffer.SetInt64(bufferIndex, Convert.ToInt64(value))
            Case Wrapper.DataType.DT_R4
                buffer.SetSingle(bufferIndex, Convert.ToSingle(value))
            Case Wrapper.DataType.DT_R8
                buffer.SetDouble(bufferIndex, Convert.ToDouble(value))
            Case Wrapper.DataType.DT_STR, Wrapper.DataType.DT_WSTR
                buffer.SetString(bufferIndex, Convert.ToString(value))
            Case Wrapper.DataType.DT_UI1
                buffer.SetByte(bufferIndex, Convert.ToByte(value))
            Case Wrapper.DataType.DT_UI2
                buffer.SetUInt16(bufferIndex, Convert.ToUInt16(value))
            Case Wrapper.DataType.DT_UI4
                buffer.SetUInt32(bufferIndex, Convert.ToUInt32(value))
            Case Wrapper.DataType.DT_UI8
                buffer.SetUInt64(bufferIndex, Convert.ToUInt64(value))
            ' Blob columns are reset, then filled. Byte arrays are added as they are, NTEXT
            ' receives UTF-16 text, and other text uses the column's code page.
            Case Wrapper.DataType.DT_IMAGE, Wrapper.DataType.DT_TEXT, Wrapper.DataType.DT_NTEXT
                buffer.ResetBlobData(bufferIndex)
                If TypeOf value Is Byte() Then
                    buffer.AddBlobData(bufferIndex, CType(value, Byte()))
                ElseIf colDataType = Wrapper.DataType.DT_NTEXT Then
                    buffer.AddBlobData(bufferIndex, System.Text.Encoding.Unicode.GetBytes(value.ToString()))
                Else
                    buffer.AddBlobData(bufferIndex, System.Text.Encoding.GetEncoding(BufferColumnLookup(bufferIndex).lCodePage).GetBytes(value.ToString()))
                End If
            Case Else
                buffer(bufferIndex) = value
        End Select
    End Sub

    REM this function is called to set the buffer value at runtime in the buffer
    Private Sub SetBufferValue(ByVal buffer As PipelineBuffer, ByVal bufferIndex As Integer, ByVal value As Object)
        ' Outside legacy mode, DT_NUMERIC and DT_DECIMAL values are cut to the column scale before
        ' writing. With scale 2, 3.999 is written as 3.99 and -3.999 as -3.99. Any other type is
        ' written by SetBufferValueForDataType unchanged.
        If value Is Nothing Then
            buffer.SetNull(bufferIndex)
            Return
        End If
        Try
            If Not _legacyMode Then
                Dim buffCol As DTP_BUFFCOL = Me.BufferColumnLookup(bufferIndex)
                If buffCol.DataType = Wrapper.DataType.DT_NUMERIC OrElse buffCol.DataType = Wrapper.DataType.DT_DECIMAL Then
                    SetBufferValueForDataType(buffer, bufferIndex, TruncateDecimal(Convert.ToDecimal(value), buffCol.lScale))
                Else
                    SetBufferValueForDataType(buffer, bufferIndex, value)
                End If
            Else
                SetBufferValueForDataType(buffer, bufferIndex, value)
            End If

        Catch ex As System.FormatException
            REM it can happen if value is string in case of numeric data types
            If ParserUtil.IsSSISDataTypeNumeric(BufferColumnLookup(bufferIndex).DataType) Then
                If TypeOf value Is String Then
                    Dim str As String = value.ToString()
                    REM need to implement checks for empty String
                    If str.Length = 0 Then
                        value = 0
                    Else

                        value = str.TrimEnd(Nothing)

                        If value.ToString() = String.Empty Then
                            value = 0
                        End If
                    End If
                End If
                SetBufferValueForDataType(buffer, bufferIndex, Convert.ToDouble(value))
            Else
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Exact powers of ten from 10^0 to 10^19, indexed by scale, so TruncateDecimal avoids Math.Pow
    ''' for scales up to 19.
    ''' </summary>
    Dim pow10() As Double = {1, 10, 100, 1000, 10000, 100000, 1000000, 10000000, 100000000, _
                             1000000000, 10000000000, 100000000000, 1000000000000, _
                             10000000000000, 100000000000000, _
                             1000000000000000, 10000000000000000, _
                             100000000000000000, 1000000000000000000, _
                             1.0E+19}
    ''' <summary>
    ''' Drops digits beyond the scale without rounding, moving toward zero. 12.3456 at scale 2 gives
    ''' Math.Truncate(1234.56) / 100 = 12.34, and -12.3456 gives -12.34. Scale 0 truncates to a
    ''' whole number, and a negative scale throws ArgumentException.
    ''' </summary>
    Private Function TruncateDecimal(ByVal x As Decimal, ByVal scale As Integer) As Decimal
        Dim factor As Decimal

        If scale = 0 Then Return Math.Truncate(x)
        If scale < 0 Then Throw New ArgumentException("scale")

        ' Scales past the table fall back to Math.Pow. If x times the factor exceeds the Decimal
        ' range, the multiplication throws OverflowException.
        factor = Convert.ToDecimal(If(scale >= pow10.Length, Math.Pow(10, scale), pow10(scale)))

        Return Math.Truncate(x * factor) / factor
    End Function


    REM return true if skiprow is specified or error row is diverted
    REM rerturn false if Truncate row action is fail component for DoesNotFitBuffer Exception
    Private Function ProcessRowDisposition(ByVal ex As Exception, ByVal buffer As PipelineBuffer, ByVal exprCol As ExpressionColumn, _
                                           Optional ByVal curBuffIndex As Integer = -1, Optional ByVal curBuffVal As Object = Nothing) As Boolean
        ' Truncation failures (DoesNotFitBufferException) follow the truncation option; all other
        ' failures follow the error option. Use_Column_Disposition takes the per-column value
        ' stored in PrepareForNewColumns or PrepareForReplaceColumns. Output_Truncated_Data writes
        ' shortened text instead of choosing a disposition.
        If (TypeOf ex Is DoesNotFitBufferException) Then
            REM the component is truncating the field
            If Me._truncateOption = Enums.ErrorAndTruncationOption.Output_Truncated_Data Then
                Return ProcessTruncateData(ex, buffer, exprCol, curBuffIndex, curBuffVal)
            Else
                ' The option value itself is used as the DTSRowDisposition. The fixed code passed
                ' below becomes the error code for redirected truncations unless the exception is
                ' a COMException.
                Dim rowDisposition As DTSRowDisposition = Me._truncateOption
                If Me._truncateOption = Enums.ErrorAndTruncationOption.Use_Column_Disposition Then
                    rowDisposition = exprCol.ExpressionInfo.TruncateRowDisposition
                End If
                Return ProcessRowDisposition_Standard(ex, buffer, exprCol, rowDisposition, &HC020401F)
            End If
        End If
        REM in all other cases check error disposition
        Dim rowDisp As DTSRowDisposition = Me._errorOption
        If Me._errorOption = Enums.ErrorAndTruncationOption.Use_Column_Disposition Then
            rowDisp = exprCol.ExpressionInfo.ErrorRowDisposition
        End If
        ' Non-truncation failures carry DtsEErrortriggeredredirection as their code unless they
        ' are COM errors.
        Return ProcessRowDisposition_Standard(ex, buffer, exprCol, rowDisp, DtsEErrortriggeredredirection)

    End Function

    REM this function process TRUNCATE ROW SELECTION = Output truncated Data
    Private Function ProcessTruncateData(ByVal ex As Exception, ByVal buffer As PipelineBuffer, ByVal exprCol As ExpressionColumn, _
                                   Optional ByVal curBuffIndex As Integer = -1, Optional ByVal curBuffVal As Object = Nothing) As Boolean

        ' With an expression column, the slot and value come from its BufferIndex and from the
        ' TestValue saved in the Catch. Without one, as when CreateAggrOutputBufferRow calls this,
        ' they come from the explicit index and value. Only text columns are cut to lMaxLength;
        ' other types rethrow. Returning False lets the row continue.
        Dim buffInd As Integer
        Dim buffValue As Object
        If exprCol IsNot Nothing Then
            buffInd = exprCol.BufferIndex
            buffValue = exprCol.ExpressionInfo.TestValue
        Else
            buffInd = curBuffIndex
            buffValue = curBuffVal
        End If
        Dim buffColInfo As DTP_BUFFCOL = Me.BufferColumnLookup(buffInd)
        Select Case buffColInfo.DataType
            Case Wrapper.DataType.DT_STR, Wrapper.DataType.DT_WSTR, Wrapper.DataType.DT_NTEXT, Wrapper.DataType.DT_TEXT
                ' Writing through the buffer indexer bypasses SetBufferValue, so the shortened
                ' text is stored as it is.
                buffer(buffInd) = TruncateString(buffValue, buffInd, buffColInfo.lMaxLength)
                Return False
            Case Else
                Throw ex
        End Select

    End Function

    REM if rowDisposeOption = FailComponent then the method throws exeption
    REM return value : true if skipRow or errorRedirected
    REM return value : false -- if error setToNull
    Private Function ProcessRowDisposition_Standard(ByVal ex As Exception, ByVal buffer As PipelineBuffer, ByVal exprCol As ExpressionColumn, _
                                                ByVal rowDisposeOption As DTSRowDisposition, ByVal errCode As Integer) As Boolean


        ' When ErrorsToSkip applies and its limit is not reached, the row is skipped before any
        ' disposition is considered. Callers count a failure before getting here, so with
        ' ErrorsToSkip 3 the first and second failures (counter 1 and 2, below 3) are skipped and
        ' the third reaches the disposition.
        If ShouldCheckErrorLimit() AndAlso Not ErrorLimitReached(ex) Then
            Try
                If IsWarningAllowed() Then
                    Dim sInfoMsg As String = GetErrorMsg("ROW-SKIPPED", ex.Message, exprCol, _rowNum, ROW_SKIP_MSG)
                    PostWarning(sInfoMsg)
                    _currentWarningCounter += 1
                End If
            Catch runtime_Exc As Exception
                REM ignore the warning failure
            End Try

            Return True
        End If

        Dim sExceptionMsg As String
        sExceptionMsg = ex.Message
        ' COM errors replace the code with their own and lose any skip or abort marker text. A
        ' failed cast from BlobColumn to String gets a hint appended.
        If TypeOf ex Is COMException Then

            Dim comEx As COMException = ex
            errCode = comEx.ErrorCode
            sExceptionMsg = CleanErrorMsgPrefix(comEx)
        ElseIf TypeOf ex Is System.InvalidCastException Then
            If sExceptionMsg.Contains("Conversion from type 'BlobColumn' to type 'String'") Then
                sExceptionMsg &= " Use ToChar function to convert BlobColumn (e.g. DT_TEXT, DT_NTEXT, DT_BYTES, DT_IMAGE) to String."
            End If
        End If
        Select Case rowDisposeOption
            ' Redirect posts an optional warning, writes optional description text to the error
            ' column, then calls DirectErrorRow with the code and the failing column's lineage ID.
            ' Returning True tells the caller the row is handled.
            Case DTSRowDisposition.RD_RedirectRow
                If IsWarningAllowed() Then
                    Dim sInfoMsg As String = GetErrorMsg("ERROR [Row-Redirected]", sExceptionMsg, exprCol, _rowNum, "ErrorCode=" & errCode)
                    PostWarning(sInfoMsg)
                    _currentWarningCounter += 1
                End If

                ' Failure to write the description is swallowed, so the row is still redirected.
                If _errorDescriptionColIndex > -1 Then
                    Try
                        sExceptionMsg = GetErrorMsg("ERROR", sExceptionMsg, exprCol, _rowNum, "ErrorCode=" & errCode)
                        buffer(_errorDescriptionColIndex) = sExceptionMsg
                    Catch
                    End Try
                End If
                buffer.DirectErrorRow(errorOutputId, errCode, exprCol.ExpressionInfo.LineageID)
                Return True
            ' IgnoreFailure nulls the failing column's slot and returns False, so processing of
            ' the row continues with the next column.
            Case DTSRowDisposition.RD_IgnoreFailure
                If IsWarningAllowed() Then
                    Dim sInfoMsg As String = GetErrorMsg("ERROR [Value Set To NULL]", sExceptionMsg, exprCol, _rowNum, "ErrorCode=" & errCode)
                    PostWarning(sInfoMsg)
                    _currentWarningCounter += 1
                End If
                buffer.SetNull(exprCol.BufferIndex)
                Return False
            ' Every other disposition, including fail component, throws a formatted message that
            ' ends the current ProcessInput call.
            Case Else
                Throw New Exception(GetErrorMsg("ERROR", sExceptionMsg, exprCol, _rowNum, "ErrorCode=" & errCode))
        End Select

    End Function

    ''' <summary>
    ''' Removes the skip or abort marker from messages whose codes are 999000 or 999001. Messages
    ''' with any other code are returned unchanged.
    ''' </summary>
    Public Function CleanErrorMsgPrefix(ByVal ex As COMException) As String
        Select Case ex.ErrorCode
            Case 999000
                Return ex.Message.Replace("$$--SKIP-ROW--$$", "")
            Case 999001
                Return ex.Message.Replace("$$--ABORT-DFT--$$", "")
            Case Else
                Return ex.Message
        End Select
    End Function

    ''' <summary>
    ''' Cuts data to lenOutCol characters and returns the shortened text. With MaxWarnings 10, the
    ''' first ten truncations each fire a detailed warning, the eleventh posts one limit notice and
    ''' raises the count to 11, and no warnings follow. With MaxWarnings 0, no truncation warning is
    ''' fired at all.
    ''' </summary>
    Private Function TruncateString(ByVal data As Object, ByVal bufferIndex As Integer, ByVal lenOutCol As Integer) As Object
        Dim truncatedData As String = data.ToString().Substring(0, lenOutCol)
        If _truncateWarningCount < _maxWarnings Then

            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Data truncated for buffer column [Index={0}] at Row Number [{1}]." _
                    & " Expected length [{2}], Actual length of data [{3}]. Original Value [{4}], Truncated Value [{5}]", bufferIndex, _rowNum, lenOutCol, data.ToString().Length, data, truncatedData), "", 0)
            _truncateWarningCount += 1
        ElseIf _truncateWarningCount = _maxWarnings AndAlso _truncateWarningCount > 0 Then
            'Only show this message once
            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Maximum Truncation warnings reached. All subsequent rows will be processed without warning.", "", 0)
            _truncateWarningCount += 1
        End If
        Return truncatedData
    End Function
    ''' <summary>
    ''' Aggregates consecutive input rows with equal group-by values into one output row. Group
    ''' state persists across ProcessInput calls, and PopulateBufferGroupInfo runs only for the
    ''' first buffer, so firstRow is True only for the very first row of the run. Non-group
    ''' expressions are evaluated on every row, and the value from a group's last row is what
    ''' reaches the output.
    ''' </summary>
    Public Sub ProcessInput_AggrTrans(ByVal inputID As Integer, ByVal inputbuffer As PipelineBuffer)

        Dim flagFirstColumn As Boolean
        Dim firstRow As Boolean
        If _groupInfoPopulated = False Then
            firstRow = True
            PopulateBufferGroupInfo(inputbuffer)
        Else
            firstRow = False
        End If

        Dim nextValue As Object
        Dim exprCol As ExpressionColumn = Nothing
        While inputbuffer.NextRow()
            REM  flagFirstColumn: used to initialize the InputColumn flags 
            flagFirstColumn = True
            REM  firstRow: first row to get processed

            Try
                exprCol = Nothing
                ' This must come before the loop below. IsGroupChanged compares against the values
                ' still stored for the previous row, and CreateAggrOutputBufferRow copies them to
                ' the output before this row overwrites them.
                If IsGroupChanged(inputbuffer, flagFirstColumn, firstRow) Then CreateAggrOutputBufferRow()

                For Each kvp As KeyValuePair(Of String, ExpressionColumn) In _mExprColumnsDict
                    exprCol = kvp.Value
                    ' Group-by entries reuse the TestValue computed in IsGroupChanged instead of
                    ' being evaluated twice.
                    If exprCol.GroupBy Then
                        REM  newVal (to save to bufferArray) is previous row's value when group has not changed
                        _groupPrevRowValues(exprCol.BufferIndex) = exprCol.ExpressionInfo.TestValue
                    Else
                        ' Each non-group delegate stores its latest value under its buffer index;
                        ' variable entries use the negative keys from PopulateBufferGroupInfo.
                        nextValue = exprCol.MethodDelegate(_mArrVars, inputbuffer, flagFirstColumn)
                        _groupPrevRowValues(exprCol.BufferIndex) = nextValue
                        flagFirstColumn = False

                    End If
                Next

            Catch comEx As System.Runtime.InteropServices.COMException
                _currentErrorCounter += 1
                If Me.ProcessSkipRowOrAbort(comEx, exprCol) Then
                    Continue While
                End If
                Me.ProcessRowDisposition(comEx, inputbuffer, exprCol)
            Catch ex As Exception
                _currentErrorCounter += 1
                Me.ProcessRowDisposition(ex, inputbuffer, exprCol)
            End Try

            ' Runs even after a failed row, so sort checks and group comparisons for later rows
            ' treat the failed row as already seen.
            firstRow = False
            mRowsPresent = True
        End While

        REM  Flush last row from the table
        If inputbuffer.EndOfRowset Then
            'empty table also calls mRowsPresent 
            If mRowsPresent Then
                ' Empty input produces no output row, but the output rowset is still ended below.
                FlushLastGroup()
            End If
            ' outputBuffer comes from PrimeOutput. Ending it here tells downstream components that
            ' no more aggregated rows follow.
            outputBuffer.SetEndOfRowset()
        End If

    End Sub

    ''' <summary>
    ''' True once any input row was processed, so an empty input emits no output row.
    ''' </summary>
    Private mRowsPresent As Boolean = False

    ''' <summary>
    ''' _groupChanged is cleared at the end of every CreateAggrOutputBufferRow, so after a normally
    ''' processed last row this adds the final group's output row.
    ''' </summary>
    Private Sub FlushLastGroup()
        REM  If the group has just been changed in previous row, 
        REM  then the last group row is already added. Otherwise 
        REM  the last group row needs to be added after the last 
        REM  row in the data set.
        If _groupChanged = False Then CreateAggrOutputBufferRow()
    End Sub

    Dim outputBuffer As PipelineBuffer
    ''' <summary>
    ''' Latest value per buffer index, including the negative keys for variable entries.
    ''' CreateAggrOutputBufferRow copies only the non-negative keys to the output.
    ''' </summary>
    Dim _groupPrevRowValues As New Dictionary(Of Integer, Object)
    Dim _groupChanged As Boolean
    Dim _groupInfoPopulated As Boolean
    ''' <summary>
    ''' Group-by entries in dictionary order; IsGroupChanged evaluates them in this order.
    ''' </summary>
    Dim _groupExpressionCols As New List(Of ExpressionColumn)

    ''' <summary>
    ''' Evaluates every group-by expression and compares each with the previous row's stored value
    ''' using Object.Equals, which is type-sensitive: a boxed Integer 5 and a Long 5 count as
    ''' different. Comparison stops at the first differing column, whose sort order is checked when
    ''' IsSortedInput is set. rowChanged is ByRef and ends False after the first group column.
    ''' </summary>
    Private Function IsGroupChanged(ByVal inputbuffer As PipelineBuffer, ByRef rowChanged As Boolean, ByVal firstRow As Boolean) As Boolean
        _groupChanged = False
        Dim prevValue, nextValue As Object
        Dim colCnt As Integer
        Dim firstTime As Boolean

        For Each colInfo As ExpressionColumn In _groupExpressionCols
            colCnt += 1

            ' Every group column is evaluated even after a change is found, because the row loop
            ' reads each TestValue set here.
            nextValue = colInfo.MethodDelegate(_mArrVars, inputbuffer, rowChanged)
            colInfo.ExpressionInfo.TestValue = nextValue
            rowChanged = False  'Once a row is changed false, all other columns remain unchanged

            REM check the row changed or not
            If firstRow = False AndAlso Not _groupChanged Then
                ' The first changed column sets _groupChanged, and later columns in the same row
                ' are no longer compared.
                prevValue = _groupPrevRowValues(colInfo.BufferIndex)
                If Not Object.Equals(prevValue, nextValue) Then

                    _groupChanged = True

                    ' Because earlier columns matched, the column reaching this check is the first
                    ' one that differs in the row.
                    If _isInputSorted Then
                        If colCnt = 1 OrElse firstTime = False Then
                            'Do not do sort order check for every row for optimzation purposes
                            'check sort order for every group
                            CheckSortOrder(nextValue, prevValue, colCnt)
                        End If

                    End If
                    firstTime = True
                Else
                    firstTime = False
                End If
            End If

        Next

        Return _groupChanged

    End Function
    Dim _isInputSortedInDescOrder As Boolean
    Dim _isInputSortOrderDecided As Boolean

    ''' <summary>
    ''' Decides one sort direction for the whole run and enforces it. result compares the previous
    ''' value with the current one. A value of zero or less on the first change sets ascending; a
    ''' value above zero on the first grouped column of the first group switches to descending.
    ''' Example: a first group key of 5 followed by 3 sets descending; keys 1, then 2, then 1 set
    ''' ascending and then throw.
    ''' </summary>
    Private Sub CheckSortOrder(ByVal curValue As Object, ByVal prevValue As Object, ByVal groupedColOrder As Integer)
        Dim result As Integer

        ' Strings use the culture-sensitive String.Compare and dates compare as dates. Anything
        ' else goes through Convert.ToDecimal, which throws for values that are not numeric.
        If TypeOf curValue Is String Then
            result = String.Compare(prevValue.ToString(), curValue.ToString())
        ElseIf TypeOf curValue Is Date Then
            result = Date.Compare(CDate(prevValue), CDate(curValue))
        Else
            result = Decimal.Compare(Convert.ToDecimal(prevValue), Convert.ToDecimal(curValue))
        End If
        ' Once the order is descending, a rise from the previous key breaks it.
        If _isInputSortedInDescOrder Then
            If result < 0 Then
                Throw New Exception("SortedInput is set to True but columns used for grouping not sorted.")
            End If
        Else
            If result > 0 Then
                'we do not know about the sort order
                'so we will assume sort order as Specified in the dataset means ascending
                If _groupNumber = 0 AndAlso groupedColOrder = 1 Then
                    'take care of the special case where the first group changed then we know input is sorted in desc order
                    _isInputSortedInDescOrder = True
                    ' A descent between the first and second group on the leading key fixes the
                    ' order as descending.
                    _isInputSortOrderDecided = True
                ElseIf _isInputSortOrderDecided Then
                    'this situation will happen when the user specified sortkeyposition as 1,2 but the sort column consists of   1 , 1
                    Throw New Exception("SortedInput is set to True but columns used for grouping not sorted.")
                Else
                    REM sort order not decided before therefore the sort order need to be decided by the aggregator compponent
                    Me._isInputSortedInDescOrder = True
                    _isInputSortOrderDecided = True

                End If
            Else
                ' Any non-descending step settles the order as ascending. A later descent then
                ' throws in the branch above.
                _isInputSortOrderDecided = True
            End If
        End If

    End Sub

    Dim _groupNumber As Long
    Dim _bufferMetadataSet As Boolean

    ''' <summary>
    ''' Adds an output row, lets the generated class react through OnGroupChange, then copies every
    ''' stored value with a non-negative index to the output buffer; variable entries with negative
    ''' keys are not written. Text that is too long is truncated under Output_Truncated_Data;
    ''' otherwise the exception propagates.
    ''' </summary>
    Public Sub CreateAggrOutputBufferRow()
        outputBuffer.AddRow()
        ' OnGroupChange is called after AddRow and before the values are written, so the generated
        ' class sees the new output row as the current row.
        mMethodDelegateOnGroupChange()

        For Each kvp As KeyValuePair(Of Integer, Object) In _groupPrevRowValues
            Dim idx As Integer = kvp.Key
            If idx >= 0 Then
                Try
                    SetBufferValue(outputBuffer, idx, kvp.Value)
                Catch doesNotFitEx As DoesNotFitBufferException
                    If _truncateOption = Enums.ErrorAndTruncationOption.Output_Truncated_Data Then
                        ProcessTruncateData(doesNotFitEx, outputBuffer, Nothing, idx, kvp.Value)
                    Else
                        Throw
                    End If
                End Try
            End If
        Next


        ' _groupNumber counts emitted rows, and CheckSortOrder treats zero as the first group.
        ' Clearing _groupChanged is what lets FlushLastGroup decide whether a final row is still
        ' due.
        _groupNumber += 1
        _groupChanged = False

    End Sub

    ''' <summary>
    ''' The aggregator's asynchronous output buffer is captured here for CreateAggrOutputBufferRow.
    ''' An empty array leaves outputBuffer unset.
    ''' </summary>
    Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)
        If buffers.Length = 0 Then Return

        outputBuffer = buffers(0)
    End Sub

    ''' <summary>
    ''' Collects the group-by entries and creates one slot per entry in _groupPrevRowValues.
    ''' Variable entries get negative keys derived from SortOrder, keeping them apart from buffer
    ''' indexes that start at 0.
    ''' </summary>
    Private Sub PopulateBufferGroupInfo(ByVal buffer As PipelineBuffer)

        _groupPrevRowValues.Clear()
        _groupExpressionCols.Clear()

        Dim exprCol As ExpressionColumn
        For Each kvp As KeyValuePair(Of String, ExpressionColumn) In _mExprColumnsDict
            exprCol = kvp.Value
            If exprCol.GroupBy Then
                _groupExpressionCols.Add(exprCol)
            End If
            If exprCol.IsVarColumnAction Then
                ' SortOrder 0 gives -1 and SortOrder 2 gives -3. Two variable entries with the
                ' same SortOrder produce the same key and make the Add below throw.
                exprCol.BufferIndex = -1 * (Convert.ToInt32(exprCol.SortOrder) + 1)
            End If

            ' The stored BufferIndex keeps these negative values, so later writes skip variable
            ' entries.
            _groupPrevRowValues.Add(exprCol.BufferIndex, Nothing)

        Next

        _groupInfoPopulated = True

    End Sub

    ''' <summary>
    ''' Sends the data type code of each buffer column to the generated class's SetBuffInfo method
    ''' by reflection and records that this was done.
    ''' </summary>
    Private Sub SetBufferMetadata(ByVal buffer As PipelineBuffer)
        Dim metaData(buffer.ColumnCount) As Integer
        For i As Integer = 0 To buffer.ColumnCount - 1
            metaData(i) = CInt(buffer.GetColumnInfo(i).DataType)

        Next
        Me.mAsmClassInstance.GetType.InvokeMember("SetBuffInfo", BindingFlags.InvokeMethod, Nothing, Me.mAsmClassInstance, New Object() {metaData})
        _bufferMetadataSet = True
    End Sub

    ''' <summary>
    ''' Dispatches to the loop for the current mode. Once the final buffer has been handled, it
    ''' releases the generated class's resources.
    ''' </summary>
    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

        If Me.ExpressionMode = ExpressionMode.FilterRows Then
            ProcessInput_FilterTrans(inputID, buffer)
        ElseIf Me.ExpressionMode = ExpressionMode.ConditionalSplit Then
            ProcessInput_ConditionalSplitTrans(inputID, buffer)
        ElseIf Me.ExpressionMode = ExpressionMode.Aggregator Then
            ProcessInput_AggrTrans(inputID, buffer)
        Else
            ProcessInput_ExpressionTrans(inputID, buffer)
        End If

        If buffer.EndOfRowset Then
            ProcessEndOfRowSet(buffer)
        End If
    End Sub

    ''' <summary>
    ''' Releases the generated class's resources through its CleanUpResources method, invoked by
    ''' reflection; does nothing when no assembly was compiled.
    ''' </summary>
    Private Sub ProcessEndOfRowSet(ByVal buffer As PipelineBuffer)
        REM this function will be run by ProceesInput Methods only when the EndOfRowSet is true

        If Me.mAsmClassInstance IsNot Nothing Then
            Me.mAsmClassInstance.GetType.InvokeMember("CleanUpResources", BindingFlags.InvokeMethod, Nothing, Me.mAsmClassInstance, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Forwards build messages to the component's events. Exceptions from firing are swallowed, so
    ''' reporting cannot interrupt compilation.
    ''' </summary>
    Private Sub mAsm_OnInformation(ByVal sender As Object, ByVal e As MessageEventArgs) Handles mAsm.OnInformation
        Try
            If Me.ComponentMetaData IsNot Nothing Then
                Me.ComponentMetaData.FireInformation(0, Me.ComponentMetaData.Name, e.Message, "", 0, False)
            End If
        Catch
        End Try

    End Sub

    Private Sub mAsm_OnWarning(ByVal sender As Object, ByVal e As MessageEventArgs) Handles mAsm.OnWarning
        REM this function is used to print the warning message if any when the expression engine is building the component
        Try
            If Me.ComponentMetaData IsNot Nothing Then
                Me.ComponentMetaData.FireWarning(0, Me.ComponentMetaData.Name, e.Message, "", 0)
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Compile errors are reported with code 0. cancelValue is passed as required by FireError, and
    ''' its result is ignored.
    ''' </summary>
    Private Sub mAsm_OnError(ByVal sender As Object, ByVal e As MessageEventArgs) Handles mAsm.OnError
        Try
            If Me.ComponentMetaData IsNot Nothing Then
                Dim cancelValue As Boolean = False
                Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, e.Message, "", 0, cancelValue)
            End If
        Catch
        End Try

    End Sub

    REM for row disposition only 
    REM return True means skip row else break out of the function
    Private Function ProcessSkipRowOrAbort(ByVal ex As System.Runtime.InteropServices.COMException, ByVal exprCol As ExpressionColumn) As Boolean
        ' Code 999000 asks to skip the row. If ErrorsToSkip applies and is not exhausted, the row
        ' is skipped with a warning and True is returned; if it is exhausted, this throws. If
        ' ErrorsToSkip does not apply, this returns False and the caller applies the normal
        ' disposition.
        If ex.ErrorCode = 999000 Then
            Dim rowSkipped As Boolean
            Dim sMesg As String = CleanErrorMsgPrefix(ex)
            If ShouldCheckErrorLimit() Then
                If Not ErrorLimitReached(ex) Then
                    rowSkipped = True
                    Try
                        If IsWarningAllowed() Then
                            Dim sInfoMsg As String = GetErrorMsg("ROW-SKIPPED", sMesg, exprCol, _rowNum, ROW_SKIP_MSG)
                            PostWarning(sInfoMsg)
                            _currentWarningCounter += 1
                        End If
                    Catch runtime_Exc As Exception
                        REM ignore the warning failure
                    End Try

                Else
                    REM throws an exception because max number of errors >alloed
                    Dim sRowErrorMsg As String = GetErrorMsg("ROW-ERROR [MaxErrorsLimit Reached]", sMesg, exprCol, _rowNum, "")
                    Throw New Exception(sRowErrorMsg)
                End If
            End If

            Return rowSkipped
        ElseIf ex.ErrorCode = 999001 Then
            ' Code 999001 throws an ABORT message every time, so the current ProcessInput call
            ' ends.
            Throw New Exception(GetErrorMsg("ABORT", CleanErrorMsgPrefix(ex), exprCol, _rowNum, ""))
        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' Formats a message with the column name, its SortOrder as Col#, the row number and the
    ''' column's last TestValue when a column is known, or with the row number only when it is not.
    ''' </summary>
    Private Function GetErrorMsg(ByVal prefixTag As String, ByVal errMsg As String, ByVal exCol As ExpressionColumn, ByVal rowNum As Int64, ByVal extraMsg As String) As String

        Dim tMsg As String

        If exCol IsNot Nothing Then
            Dim bufVal As Object = Nothing
            If exCol.ExpressionInfo IsNot Nothing Then
                bufVal = exCol.ExpressionInfo.TestValue
            End If
            tMsg = GetErrorMsg1(prefixTag, errMsg, exCol.Name, Convert.ToInt32(exCol.SortOrder), rowNum, bufVal, extraMsg)

        Else
            tMsg = GetErrorMsg2(prefixTag, errMsg, rowNum, extraMsg)
        End If

        Return tMsg
    End Function
    Private Function GetErrorMsg1(ByVal prefixTag As String, ByVal errMsg As String, ByVal colName As String, ByVal colOrder As Integer, ByVal rowNum As Int64, ByVal buffVal As Object, ByVal extraMsg As String) As String
        Dim sMsg As String
        Try
            ' Example result: << ROW-SKIPPED >> text [Column=Total, Col#=2, Row#=15,
            ' BufferValue=abc]. followed by the extra message. If formatting the value throws, the
            ' Catch builds the same message without BufferValue.
            sMsg = String.Format("<< {0} >> {1} [Column={2}, Col#={3}, Row#={4}, BufferValue={5}]. {6}", prefixTag, errMsg, colName, colOrder, rowNum, buffVal, extraMsg)

        Catch ex As Exception
            REM in case of conversion error in formatting like (1E400) it will give an exception
            sMsg = String.Format("<< {0} >> {1} [Column={2}, Col#={3}, Row#={4}]. {5}", prefixTag, errMsg, colName, colOrder, rowNum, extraMsg)

        End Try

        Return sMsg
    End Function

    Private Function GetErrorMsg2(ByVal prefixTag As String, ByVal errMsg As String, ByVal rowNum As Int64, ByVal extraMsg As String) As String
        Dim sMsg As String

        sMsg = String.Format("<< {0} >> {1} [Row#={2}]. {3}", prefixTag, errMsg, rowNum, extraMsg)

        Return sMsg
    End Function

    ''' <summary>
    ''' A cap of zero or less means warnings are unlimited.
    ''' </summary>
    Public Function IsWarningAllowed() As Boolean
        Return (_currentWarningCounter < _maxWarnings) OrElse (_maxWarnings <= 0)
    End Function

    Public Sub ProcessRowTest(ByVal buffer As PipelineBuffer)


    End Sub

    ''' <summary>
    ''' Generates and compiles the expression class, stores its instance, installs the blob
    ''' converter, and passes the component metadata and this component to SetMeta. It binds
    ''' OnGroupChange for the aggregator, then binds each entry's delegate to the method named by
    ''' its FunctionEntryPoint. Delegate.CreateDelegate throws when a named method is missing or
    ''' does not match the signature.
    ''' </summary>
    Private Sub PrepareAssembly(ByVal exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo), ByVal funList As List(Of ExpressionEngine.Token))
        mAsm = New AsmGen(exprFldInfoList, funList, "", False, SharedMethods.SSISVersion)
        mAsm.IsDebugMode = SharedMethods.IsRunningInDesignMode()
        mAsm.SupportAggregation = (Me.ExpressionMode = ExpressionMode.Aggregator)
        If Me.ComponentMetaData IsNot Nothing Then
            ' A component name ending with --DEBUG turns simple errors off, so compile errors show
            ' in full.
            mAsm.ShowSimpleErrors = Not Me.ComponentMetaData.Name.EndsWith("--DEBUG")
        End If
        mAsm.CreateAssembly(False, Nothing, Nothing)
        mAsmClassInstance = mAsm.ClassInstance
        ' Must be set before any row is evaluated, since the generated code converts BlobColumn
        ' values through this converter.
        EngineHelper.BlobConverter = AddressOf ExpressionBaseUtil.BlobColumnToString

        mAsmClassInstance.GetType.InvokeMember("SetMeta", BindingFlags.InvokeMethod, Nothing, mAsmClassInstance, New Object() {Me.ComponentMetaData, Me})

        If Me.ExpressionMode = ExpressionMode.Aggregator Then
            REM set the reference to the function
            mMethodDelegateOnGroupChange = DirectCast([Delegate].CreateDelegate(GetType(GlobalDeclare.ExpressionMethodSignatureNoArgs), mAsmClassInstance, "OnGroupChange"), GlobalDeclare.ExpressionMethodSignatureNoArgs)
        End If
        Dim exprCol As ExpressionColumn
        For Each colInfo As KeyValuePair(Of String, ExpressionColumn) In _mExprColumnsDict
            exprCol = colInfo.Value
            ' Delegates are bound to entries in _mExprColumnsDict, which is the dictionary the
            ' ProcessInput loops iterate.
            exprCol.MethodDelegate = DirectCast([Delegate].CreateDelegate(GetType(ExpressionMethodSignature), mAsmClassInstance, exprCol.ExpressionInfo.FunctionEntryPoint), ExpressionMethodSignature)
        Next

    End Sub

    ''' <summary>
    ''' Joins every column's stored ErrorText into one line per column.
    ''' </summary>
    Private Shared Function GetStoredErrorsForColumnList(ByVal colList As List(Of ExpressionColumn)) As String
        Dim sErr As String = ""
        For Each expCol As ExpressionColumn In colList
            If String.IsNullOrEmpty(expCol.ErrorText) = False Then
                sErr &= "Expression error in column [" & expCol.Name & "]. " & expCol.ErrorText & vbCrLf
            End If
        Next

        Return sErr.Trim()
    End Function

    ''' <summary>
    ''' Collects stored problems: output conditions in split and filter modes, otherwise output
    ''' columns of each non-error output, then input columns. Missing properties throw inside
    ''' GetExpressionColumnError and are swallowed per item.
    ''' </summary>
    Private Function GetStoredErrors(ByVal component As IDTSComponentMetaData100) As String
        Dim sErr As String = ""
        For Each output As IDTSOutput100 In component.OutputCollection
            If output.IsErrorOut Then Continue For

            If Me.ExpressionMode = ExpressionMode.ConditionalSplit OrElse Me.ExpressionMode = ExpressionMode.FilterRows Then
                Try
                    If output.CustomPropertyCollection.Count <= 0 Then Continue For
                    If Not SharedMethods.GetCustomPropertyInCollection(output.CustomPropertyCollection, "IsDefaultOutput") Is Nothing Then Continue For
                    ExpressionBaseComponent.GetExpressionColumnError(sErr, "Output - " & output.Name, output.CustomPropertyCollection)
                Catch ex As Exception
                End Try
                Continue For
            End If

            For Each op_col As IDTSOutputColumn100 In output.OutputColumnCollection
                Try
                    If op_col.CustomPropertyCollection.Count <= 0 Then Continue For
                    ExpressionBaseComponent.GetExpressionColumnError(sErr, "Output Column - " & op_col.Name, op_col.CustomPropertyCollection)
                Catch ex As Exception
                End Try
            Next
        Next
        ' Input column expressions are checked in every mode except ConditionalSplit.
        If Not Me.ExpressionMode = ZENMEFEN.TaskFactory.ExpressionMode.ConditionalSplit Then
            For Each ip_col As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                If ip_col.CustomPropertyCollection.Count <= 0 Then
                    Continue For
                End If
                Try
                    ExpressionBaseComponent.GetExpressionColumnError(sErr, "Input Column - " & ip_col.Name, ip_col.CustomPropertyCollection)
                Catch ex As Exception
                End Try
            Next
        End If
        Return sErr
    End Function

    Private _ExpressionColumns As List(Of ExpressionColumn)
    ''' <summary>
    ''' Runs a full preparation only when the cached list is missing or empty; otherwise it reuses
    ''' the current _mExprColumnsDict. Either way the list is cleared and refilled from the sorted
    ''' dictionary on every read, so callers get the same List instance with fresh contents.
    ''' </summary>
    Public ReadOnly Property ExpressionColumns() As List(Of ExpressionColumn)
        Get
            If _ExpressionColumns Is Nothing OrElse _ExpressionColumns.Count = 0 Then
                _ExpressionColumns = GetListOfExpressionColumns()
            End If
            _ExpressionColumns.Clear()
            ExpressionBaseUtil.SortExpressionDictionary(_mExprColumnsDict)
            For Each expcol As ExpressionColumn In _mExprColumnsDict.Values
                _ExpressionColumns.Add(expcol)
            Next

            Return _ExpressionColumns
        End Get
    End Property

    ''' <summary>
    ''' Full preparation without calling PrepareAssembly. It replaces _mExprColumnsDict as a side
    ''' effect and returns a new list of its entries.
    ''' </summary>
    Private Function GetListOfExpressionColumns() As List(Of ExpressionColumn)
        Dim exprColumnList As New List(Of ExpressionColumn)
        Dim funList As List(Of ExpressionEngine.Token) = Nothing
        Dim exprFldInfoList As List(Of ExpressionEngine.ExpressionFieldInfo) = Nothing
        Dim parser As New ExpressionEngine.ExpressionParser()
        Dim syntaxConverter As New ExpressionEngine.PowerCenterToSSISConverter()
        PrepareExpressionColumns(funList, exprFldInfoList, parser, syntaxConverter)
        For Each expcol As ExpressionColumn In _mExprColumnsDict.Values
            exprColumnList.Add(expcol)
        Next
        Return exprColumnList
    End Function


    ''' <summary>
    ''' Aggregator only: every input column used by a group-by expression must be sorted upstream at
    ''' the position it first appears in, counting from 1. Example: grouping by A then B expects A
    ''' at 1 and B at 2; upstream keys B=1 and A=2 fail, and a descending key (negative
    ''' SortKeyPosition) also fails. Extra upstream sort keys are allowed.
    ''' </summary>
    Public Shared Function ValidateForSortedInputs(ByVal exprMode As ExpressionMode, ByRef sErr As String, ByVal ExpressionColumns As List(Of ExpressionColumn), ByVal ComponentMetaData As IDTSComponentMetaData100) As Boolean
        If exprMode <> ExpressionMode.Aggregator Then Return True

        Dim vi As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput()
        If vi Is Nothing Then
            sErr = "Component is not connected. Make sure component is connected and all group by columns are sorted in the same order as they appear in the grid."
            Return False
        End If
        Dim sColList As String = ""
        Dim sortedInput As New Dictionary(Of Integer, Integer)
        Dim exprSortedInput As New Dictionary(Of Integer, Integer)

        Dim expectedSortList As New SortedDictionary(Of Integer, String)

        For Each col As IDTSVirtualInputColumn100 In vi.VirtualInputColumnCollection
            ' Adding to the SortedDictionary throws when two upstream columns share a
            ' SortKeyPosition.
            If col.SortKeyPosition <> 0 Then
                sortedInput.Add(col.LineageID, col.SortKeyPosition)

                expectedSortList.Add(col.SortKeyPosition, col.Name)
                sColList &= col.Name & ", "
            End If

        Next
        sColList = sColList.Trim().Trim(","c)

        Dim keyPos As Integer = 0
        Dim sColList1 As String = ""
        Dim synConverter As New PowerCenterToSSISConverter()

        ' Grouped entries are walked in list order, so their order decides the expected positions.
        For Each exprCol As ExpressionColumn In ExpressionColumns
            If exprCol.GroupBy Then
                sColList1 = BuildExpectedSortedColumnListFromGroupedColumns(ExpressionColumns, ComponentMetaData, exprCol, False, synConverter, sColList1, keyPos, exprSortedInput)
            End If
        Next

        sColList1 = sColList1.Trim().Trim(","c)

        Dim validationFailed As Boolean

        ' Only grouped columns are checked. An expected column missing from the upstream keys, or
        ' at a different position, fails validation.
        For Each colKeyPos As KeyValuePair(Of Integer, Integer) In exprSortedInput
            If Not sortedInput.ContainsKey(colKeyPos.Key) Then
                validationFailed = True
                Exit For
            End If
            If sortedInput(colKeyPos.Key) <> exprSortedInput(colKeyPos.Key) Then
                validationFailed = True
                Exit For
            End If
        Next
        If validationFailed Then
            Dim strErr As String
            If String.IsNullOrEmpty(sColList) Then
                strErr = "- The following column(s) [" & sColList1 & "] are grouped but not sorted in the upstream." & vbCrLf & _
                    " When you enable grouping on one or more columns then data must be sorted in the same order (Ascending Order)."
            Else
                strErr = "- The following column(s) [" & sColList1 & "] are grouped but not sorted in correct order [Expected SortOrder: " & sColList1 & "] >>>> [Actual SortOrder: " & sColList & "]. " & vbCrLf & _
                    " When you enable grouping on one or more columns then data must be sorted in the same order (Ascending Order)."
            End If

            sErr = strErr & vbCrLf & vbCrLf & _
                    " Use Sort Transform before Aggregator to sort data in desired order" & vbCrLf & _
                    " -- OR -- " & vbCrLf & _
                    " If data is already sorted in the source then change SortKeyPosition property using the following steps" & vbCrLf & _
                    " STEPS:" & vbCrLf & _
                    "    1. Open Advanced Properties dialogbox of Source (Right click on Source Adapter -> Click Advanced Properties)" & vbCrLf & _
                    "    2. Click Input and Output Properties Tab" & vbCrLf & _
                    "    3. Select Source Output and expand [Output Columns] folder" & vbCrLf & _
                    "    4. Select Output column which is sorted (If it is relational Source then usually specified in ORDER BY clause of SQL Query) and change SortKeyPoistion [Enter nonzero number for sorted column.. starting from 1 (for acending)]." & vbCrLf & _
                    "    5. Repeat Step-4 for all columns which are sorted from source."


            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Depth-first walk that appends each input column used by exprCol to the expected list and
    ''' assigns positions 1, 2 and onward in first-appearance order. Variable columns are followed
    ''' by name, so the input columns behind a variable count too. A column already numbered keeps
    ''' its first position.
    ''' </summary>
    Private Shared Function BuildExpectedSortedColumnListFromGroupedColumns(ByVal exprColList As List(Of ExpressionColumn), ByVal meta As IDTSComponentMetaData100, ByVal exprCol As ExpressionColumn, _
    ByVal flagInputPopulated As Boolean, ByVal synconverter As PowerCenterToSSISConverter, ByRef sExpectedSortOrder As String, ByRef sortKeyPos As Integer, ByVal sortedListExpr As Dictionary(Of Integer, Integer)) As String
        ' When UsedColumns has not been computed yet, the converter is loaded and the placeholders
        ' are resolved in test mode to fill it.
        If exprCol.ExpressionInfo IsNot Nothing AndAlso exprCol.ExpressionInfo.UsedColumns Is Nothing Then
            If Not flagInputPopulated Then
                PopulateSyntaxConverterInputs(synconverter, meta)
            End If
            Dim origExpr As String = exprCol.ExpressionInfo.ExpressionWithPlaceholders
            PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(origExpr, exprCol.ExpressionInfo.UsedColumns, exprCol.ExpressionInfo.UsedVariables, exprCol.ExpressionInfo.UsedConnections, False, ExpressionEngine.Enums.enumExpressionLanguage.SSIS, True, synconverter, Nothing, True)
        End If
        If exprCol.ExpressionInfo IsNot Nothing AndAlso exprCol.ExpressionInfo.UsedColumns IsNot Nothing Then
            For Each fld As ExpressionFieldInfo In exprCol.ExpressionInfo.UsedColumns
                If Not fld.IsVariableColumn Then
                    If Not sortedListExpr.ContainsKey(fld.LineageID) Then
                        sExpectedSortOrder &= fld.Name & ", "
                        sortKeyPos += 1
                        sortedListExpr.Add(fld.LineageID, sortKeyPos)
                    End If
                Else

                    Dim expcolu As ExpressionColumn = Nothing
                    For Each expr As ExpressionColumn In exprColList
                        If expr.Name = fld.Name Then
                            expcolu = expr
                            Exit For
                        End If
                    Next
                    If expcolu IsNot Nothing Then
                        BuildExpectedSortedColumnListFromGroupedColumns(exprColList, meta, expcolu, flagInputPopulated, synconverter, sExpectedSortOrder, sortKeyPos, sortedListExpr)
                    End If
                End If
            Next
        End If
        Return sExpectedSortOrder
    End Function

    ''' <summary>
    ''' Loads a converter with the component's columns, variables and connections. Variable columns
    ''' are merged into the input ports, so expressions can reference them the way they reference
    ''' columns.
    ''' </summary>
    Private Shared Sub PopulateSyntaxConverterInputs(ByVal synconverter As PowerCenterToSSISConverter, ByVal meta As IDTSComponentMetaData100)
        Dim tmpA_InpCols As New List(Of ExpressionFieldInfo)
        Dim tmpC_InpVars As New List(Of ExpressionFieldInfo)
        Dim tmpE_InpConns As New List(Of ExpressionFieldInfo)
        Dim tmpB_InpVarCols As New List(Of ExpressionFieldInfo)
        Dim Nconnections As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(Nothing, meta)
        ExpressionBaseUtil.PopulatesInputInfo(meta, Nothing, Nconnections, _
                                                                    tmpA_InpCols, tmpC_InpVars, tmpE_InpConns, tmpB_InpVarCols, Nothing)
        synconverter.InputConnections = tmpE_InpConns
        synconverter.InputVariables = tmpC_InpVars
        If tmpB_InpVarCols IsNot Nothing AndAlso tmpB_InpVarCols.Count > 0 Then
            tmpA_InpCols.AddRange(tmpB_InpVarCols)
        End If
        synconverter.InputPorts = tmpA_InpCols
    End Sub

    ''' <summary>
    ''' Prepares the columns again and validates every expression against freshly gathered inputs,
    ''' variables and connections. On failure, sErr is rebuilt from each column's stored ErrorText.
    ''' </summary>
    Private Function ValidateForBadExpressions(ByVal exprMode As ExpressionMode, ByRef sErr As String, ByVal isTestMode As Boolean, ByVal useFriendlyExprForValidate As Boolean) As Boolean
        Dim tmpA_InpCols As New List(Of ExpressionFieldInfo)
        Dim tmpC_InpVars As New List(Of ExpressionFieldInfo)
        Dim tmpE_InpConns As New List(Of ExpressionFieldInfo)

        Dim colList As List(Of ExpressionColumn) = GetListOfExpressionColumns()
        Dim groupByColList As List(Of ExpressionColumn) = colList
        Dim Nconnections As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(Nothing, ComponentMetaData)
        Dim tmpB_InpVarCols As List(Of ExpressionFieldInfo) = Nothing
        ExpressionBaseUtil.PopulatesInputInfo(Me.ComponentMetaData, Nothing, Nconnections, _
                                                                    tmpA_InpCols, tmpC_InpVars, tmpE_InpConns, tmpB_InpVarCols, Nothing)

        Dim sDescErr As String = ""
        If Not ExpressionBaseUtil.ValidateExpressions(exprMode, colList, groupByColList, True, False, False, False, "", "", sDescErr, _
                                                      tmpA_InpCols, tmpC_InpVars, tmpE_InpConns, isTestMode, "", Nothing, Nothing, useFriendlyExprForValidate, False, True) Then
            sErr = GetStoredErrorsForColumnList(colList)
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Finds a column's buffer index by lineage ID: in the output buffer for asynchronous
    ''' transforms, and in the input buffer otherwise. COM failures are rethrown with the
    ''' description the metadata gives for their code.
    ''' </summary>
    <Obfuscation(Exclude:=True)> _
    Public Function FindBufferIndexByLineageID(ByVal colLineageID As Integer) As Integer
        Try
            If IsAsynchronousTransform Then
                Return FindOutputBufferIndexByLineageID(Me.BufferManager, colLineageID, Me.ComponentMetaData)
            End If
            Return FindInputBufferIndexByLineageID(Me.BufferManager, colLineageID, Me.ComponentMetaData)
        Catch comEx As COMException
            Throw New Exception(Me.ComponentMetaData.GetErrorDescription(comEx.ErrorCode))
        End Try
    End Function

    ''' <summary>
    ''' Looks up the input buffer regardless of whether the transform is asynchronous.
    ''' </summary>
    <Obfuscation(Exclude:=True)> _
    Public Function FindInputBufferIndexByLineageID(ByVal colLineageID As Integer) As Integer
        Return FindInputBufferIndexByLineageID(Me.BufferManager, colLineageID, Me.ComponentMetaData)
    End Function

    Private Function FindInputBufferIndexByLineageID(ByVal bufferMgr As IDTSBufferManager100, ByVal colLineageID As Integer, ByVal pComponentMetaData As IDTSComponentMetaData100) As Integer
        Return bufferMgr.FindColumnByLineageID(pComponentMetaData.InputCollection(0).Buffer, colLineageID)
    End Function

    Private Function FindOutputBufferIndexByLineageID(ByVal bufferMgr As IDTSBufferManager100, ByVal colLineageID As Integer, ByVal pComponentMetaData As IDTSComponentMetaData100) As Integer
        Return bufferMgr.FindColumnByLineageID(pComponentMetaData.OutputCollection(0).Buffer, colLineageID)
    End Function

    ''' <summary>
    ''' Attaching a path sets up this component's input columns from the upstream virtual input.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        SetupInputColumnsFromVirtualInput(Me.ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

    ''' <summary>
    ''' Returns SSIS in every case, so placeholder replacement in PrepareExpressionColumnList always
    ''' targets SSIS syntax.
    ''' </summary>
    Private Function GetSelectedLang() As ExpressionEngine.Enums.enumExpressionLanguage
        Return ExpressionEngine.Enums.enumExpressionLanguage.SSIS
    End Function

    ''' <summary>
    ''' Copies component properties into fields for the run. The truncation, error and MaxWarnings
    ''' options are read only in Aggregator and DerivedColumn modes. The error output is
    ''' OutputCollection(1) when it exists; otherwise the indexer failure is swallowed and the field
    ''' keeps its value.
    ''' </summary>
    Private Sub LoadProperties()
        If Me.ComponentMetaData Is Nothing Then Return

        If Me.ExpressionMode = ExpressionMode.Aggregator OrElse Me.ExpressionMode = ExpressionMode.DerivedColumn Then
            If Me.ExpressionMode = ExpressionMode.Aggregator Then
                _isInputSorted = GetSortedInputFlag()
            End If
            _truncateOption = GetTruncateOption()
            _errorOption = GetErrorOption()
            _maxWarnings = MaxWarnings()
        End If
        _maxErrorsToSkip = MaxErrorsToSkip()
        _legacyMode = LegacyMode()
        _processingOptions = GetProcessingFlags()
        _flagTruncateDecimalOnOutput = IsProcessingOptionOn(_processingOptions, ExpressionProcessingFlags.TruncateDecimalOnOutput)
        _flagRoundAtPoint5OrGreater = IsProcessingOptionOn(_processingOptions, ExpressionProcessingFlags.RoundAtPoint5OrGreater)
        _flagBooleanAsZeroOrOne = IsProcessingOptionOn(_processingOptions, ExpressionProcessingFlags.BooleanAsZeroOrOne)
        Try
            _errOutput = Me.ComponentMetaData.OutputCollection(1)
        Catch
        End Try
        propLoaded = True
    End Sub

    ''' <summary>
    ''' Reads the property under the name TurncationOption as it is stored, and returns
    ''' Fail_Component when the property or the metadata is absent.
    ''' </summary>
    Friend Function GetTruncateOption() As Enums.ErrorAndTruncationOption
        If Me.ComponentMetaData Is Nothing Then Return Enums.ErrorAndTruncationOption.Fail_Component
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "TurncationOption")
        If prop IsNot Nothing Then
            Return CType(prop.Value, Enums.ErrorAndTruncationOption)
        End If
        Return Enums.ErrorAndTruncationOption.Fail_Component
    End Function

    Friend Function GetProcessingFlags() As ExpressionProcessingFlags
        If Me.ComponentMetaData Is Nothing Then Return ExpressionProcessingFlags.None
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "ProcessingFlags")
        If prop IsNot Nothing Then
            Return CType(prop.Value, ExpressionProcessingFlags)
        End If
        Return ExpressionProcessingFlags.None
    End Function

    ''' <summary>
    ''' True only when every bit of optionToCheck is set in flags. With flags 5 (bits 1 and 4),
    ''' option 4 gives 5 Or 4 = 5, which is True; option 2 gives 7, which is not 5, so False. A zero
    ''' option always returns False.
    ''' </summary>
    Public Function IsProcessingOptionOn(ByVal flags As ExpressionProcessingFlags, ByVal optionToCheck As ExpressionProcessingFlags) As Boolean
        If optionToCheck = 0 Then Return False
        Return flags = (flags Or optionToCheck)
    End Function

    Friend Function GetErrorOption() As Enums.ErrorAndTruncationOption
        If Me.ComponentMetaData Is Nothing Then Return Enums.ErrorAndTruncationOption.Fail_Component
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "ErrorOption")
        If prop IsNot Nothing Then
            Return CType(prop.Value, Enums.ErrorAndTruncationOption)
        End If
        Return Enums.ErrorAndTruncationOption.Fail_Component
    End Function

    Friend Function LegacyMode() As Boolean
        If Me.ComponentMetaData Is Nothing Then Return False
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "LegacyMode")
        If prop IsNot Nothing Then
            Return Convert.ToBoolean(prop.Value)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Default of 10 when the property or the metadata is absent.
    ''' </summary>
    Friend Function MaxWarnings() As Integer
        If Me.ComponentMetaData Is Nothing Then Return 10
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "MaxWarnings")
        If prop IsNot Nothing Then
            Return Convert.ToInt32(prop.Value)
        End If
        Return 10
    End Function

    ''' <summary>
    ''' Default of 0 disables row skipping.
    ''' </summary>
    Friend Function MaxErrorsToSkip() As Integer
        If Me.ComponentMetaData Is Nothing Then Return 0
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "ErrorsToSkip")
        If prop IsNot Nothing Then
            Return Convert.ToInt32(prop.Value)
        End If
        Return 0
    End Function

    Friend Function GetSortedInputFlag() As Boolean
        If Me.ComponentMetaData Is Nothing Then Return False
        Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "IsSortedInput")
        If prop IsNot Nothing Then
            Return Convert.ToBoolean(prop.Value)
        End If
        Return False
    End Function

    ''' <summary>
    ''' The skip limit applies only with a nonzero ErrorsToSkip and an error option of
    ''' Fail_Component or Use_Column_Disposition. With the redirect or ignore options, failures go
    ''' straight to their disposition.
    ''' </summary>
    Private Function ShouldCheckErrorLimit() As Boolean
        If _maxErrorsToSkip <> 0 Then
            If _errorOption = Enums.ErrorAndTruncationOption.Fail_Component OrElse _errorOption = Enums.ErrorAndTruncationOption.Use_Column_Disposition Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reports the limit as reached whenever ErrorsToSkip does not apply. Otherwise it is reached
    ''' once the counter is at or above ErrorsToSkip; a negative ErrorsToSkip is never reached.
    ''' </summary>
    Private Function ErrorLimitReached(ByVal ex As Exception) As Boolean
        If Not ShouldCheckErrorLimit() Then
            Return True
        ElseIf _currentErrorCounter < _maxErrorsToSkip OrElse _maxErrorsToSkip < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
