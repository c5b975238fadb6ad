' Evaluates user expressions inside a data-flow pipeline component in one of four modes picked by
' ExpressionMode: derived column, row filter, conditional split or grouped aggregation. At design
' time ProvideComponentProperties builds the input, the output and an optional error output, while
' Validate and ReinitializeMetaData check the stored expressions and keep the column names inside
' them in step with lineage IDs. PreExecute reads the custom properties, loads every expression
' column into mDictColumns, snapshots referenced variables into mHTConstants, and, when any column
' exists, generates a class through AsmGen and binds one delegate per column. ProcessInput hands
' each buffer to the routine for the mode, which calls those delegates row by row and sends
' failures through the skip, ignore, redirect or fail rules set by the error and truncation
' options. Counters and grouping state live in fields that PreExecute resets and that carry over
' across all buffers of one run.
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports ZENMEFEN.TaskFactory.Enums
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports DataType = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType
Imports ZENMEFEN.ExpressionEngine

Partial Public Class ExpressionBaseComponent
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Expression columns keyed by column or output name. AddExpressionColumn fills it and
    ''' CollectVariableColumnsActions sorts it by SortOrder. Every ProcessInput routine walks it in
    ''' that order, so the order here is the evaluation order. A second column with the same name
    ''' makes Dictionary.Add throw.
    ''' </summary>
    Private mDictColumns As New Dictionary(Of String, ExpressionColumn)
    ''' <summary>
    ''' Error code handed to InternalLogRowHandle for failures other than buffer truncation. When
    ''' the exception is a COMException, its own ErrorCode replaces this value.
    ''' </summary>
    Private Const PW_ERROR_CODE As Integer = 32233
    ''' <summary>
    ''' Table from variable name to value, built once per PreExecute by
    ''' CreateSortedDictionaryOfVariableColumns. It is passed to every delegate call, so all rows of
    ''' a run see the same variable values.
    ''' </summary>
    Private mHTConstants As Hashtable
    ''' <summary>
    ''' Code generator created in SetupExpressionEngineAndGenerateCodeDelegate. It is declared
    ''' WithEvents so that its information, warning and error events reach the handlers near the end
    ''' of the class, which relay them to the component log.
    ''' </summary>
    Private WithEvents mAsm As AsmGen
    ''' <summary>
    ''' Instance of the generated class. Column delegates and mFn0 are bound to it, and SetMeta,
    ''' SetBuffInfo and CleanUpResources are called on it by name through reflection.
    ''' </summary>
    Private mExprObj As Object
    ''' <summary>
    ''' Bound to the generated OnGroupChange method only in aggregator mode.
    ''' CreateAggrOutputBufferRow calls it before each aggregate row is written.
    ''' </summary>
    Private mFn0 As GlobalDeclare.ExpressionMethodSignatureNoArgs
    ''' <summary>
    ''' Both stay -1 until GetErrorOutputInfo fills them in PreExecute. The ID is the target of
    ''' DirectErrorRow when a row is redirected.
    ''' </summary>
    Private m_ErrorOutputID As Integer = -1
    Private m_ErrorOutputIndex As Integer = -1
    Private m_output100 As IDTSOutput100
    Private m_outputId As Integer
    Private m_input100 As IDTSInput100
    ''' <summary>
    ''' Cached buffer column descriptions keyed by 0-based column index: the input buffer layout for
    ''' derived columns, the output buffer layout for aggregation. BufferColumnInfo picks one of the
    ''' two. Both are cleared in InitializeExecutionDefaults before BuildDictIndexColumns adds to
    ''' them.
    ''' </summary>
    Private m_dictIndexInput As New Dictionary(Of Integer, DTP_BUFFCOL)
    Private m_dictIndexOutput As New Dictionary(Of Integer, DTP_BUFFCOL)
    ''' <summary>
    ''' When zero or above, InternalLogRowHandle writes the formatted error text into this buffer
    ''' column before redirecting a row. At -1 that write is skipped.
    ''' </summary>
    Private m_idwErrorPutColumnOrdinal As Integer = -1
    ''' <summary>
    ''' Row counter shown as Row# in log texts. Only ProcessInput_ExpressionTrans increments it, so
    ''' the other modes log whatever value it holds.
    ''' </summary>
    Private m_rowid As Long
    ''' <summary>
    ''' Row errors counted across all modes. Callers increment it before calling the error handlers,
    ''' so IsErrorSkipLimitReached compares a count that already includes the current error.
    ''' </summary>
    Private m_nErrCnt As Integer
    ''' <summary>
    ''' Warnings posted through PostWarning. IsWarningAllowed compares this count with
    ''' m_nWarnThrottleLimit.
    ''' </summary>
    Private m_nWarnCnt As Integer
    ''' <summary>
    ''' Conditional split target for rows that match no expression. PreExecute sets it to the ID of
    ''' the output that carries IsDefaultOutput.
    ''' </summary>
    Private m_DefaultOutputId As Integer = 0
    ''' <summary>
    ''' When True, a conditional split sends a row to every output whose expression holds; when
    ''' False, only to the first.
    ''' </summary>
    Private m_sendRowsToAllMatchingOutputs As Boolean = False
    ''' <summary>
    ''' Truncation warnings are counted apart from m_nWarnCnt and throttled inside TruncateString.
    ''' </summary>
    Private m_nTruncationWarnCnt As Integer
    ''' <summary>
    ''' Becomes True once any input row has been processed. At end of rowset it triggers
    ''' CompleteLastGroup so the last open group is written. It stays False when no rows arrive, so
    ''' empty input adds no aggregate row.
    ''' </summary>
    Private m_UndoCreateAggrOutputBufferRow As Boolean = False
    ''' <summary>
    ''' Asynchronous output buffer received in PrimeOutput. Aggregate rows are added to it, and it
    ''' gets SetEndOfRowset when the input ends.
    ''' </summary>
    Private m_outputBufferAggregator As PipelineBuffer
    ''' <summary>
    ''' Current group's values keyed by output buffer index, with negative keys for variable columns
    ''' as assigned in CreateGroupingStructure. CreateAggrOutputBufferRow writes out only the
    ''' non-negative entries.
    ''' </summary>
    Private m_aggrOPValues As New Dictionary(Of Integer, Object)
    ''' <summary>
    ''' True while the current row has opened a new group. CreateAggrOutputBufferRow resets it after
    ''' writing a row.
    ''' </summary>
    Private m_groupComplete As Boolean
    Private m_groupingInProgress As Boolean
    ''' <summary>
    ''' Group-by expression columns in mDictColumns order. CompareGroupByColumnsValue compares them
    ''' in this order.
    ''' </summary>
    Private m_ColumnsGroupByClause As New List(Of ExpressionColumn)
    ''' <summary>
    ''' Number of aggregate rows written so far. PerformGroupBySortTest treats 0 as the first group
    ''' boundary.
    ''' </summary>
    Private m_nRowNum As Long
    Private m_bBuffInfoSetup As Boolean
    Private Const PW_ERR_MSG_SKIP_ROW As String = "Row skipped because ErrorsToSkip setting is greater than 0."
    ''' <summary>
    ''' Parsed ProcessingFlags value. InitializeCustomProperties derives the three Boolean options
    ''' below from it through IsProcessingOptionOn.
    ''' </summary>
    Private m_ProcessingFlags As ExpressionProcessingFlags
    Private m_ProcessingOptions_IsTruncateDecimalOn As Boolean
    Private m_ProcessingOptions_IsRoundAtPoint5OrGreaterOn As Boolean
    Private m_ProcessingOptions_ConvertBooleanAsNumericOn As Boolean
    Private mIDTSOutput100ForErrorRows As IDTSOutput100
    Private m_DefaultErrorOption As ErrorAndTruncationOption
    Private m_DefaultTruncationOption As ErrorAndTruncationOption
    ''' <summary>
    ''' Upper bound on warnings. Zero or less means unlimited for IsWarningAllowed, but it means no
    ''' truncation warnings at all in TruncateString.
    ''' </summary>
    Private m_nWarnThrottleLimit As Integer
    ''' <summary>
    ''' ErrorsToSkip setting: 0 turns skipping off, a negative value skips without limit, and a
    ''' positive value caps skipped rows as worked through in IsErrorSkipLimitReached.
    ''' </summary>
    Private m_lErrorsToSkip As Integer
    Private m_bLegacyMode As Boolean
    Private m_isSortedInput As Boolean
    ''' <summary>
    ''' Sort-direction state for PerformGroupBySortTest, reset to False in
    ''' InitializeExecutionDefaults.
    ''' </summary>
    Private m_bAutoTestingData As Boolean
    Private m_bFailOnDataUnsorted As Boolean
    Private mbHasCustomPropertiesBeenInitialized As Boolean


#Region "Component Properties"
    ''' <summary>
    ''' The base mode is DerivedColumn. A derived class overrides it to choose filter, conditional
    ''' split or aggregation. That choice steers ProvideComponentProperties, the metadata gathering,
    ''' PreExecute and the ProcessInput dispatch.
    ''' </summary>
    Public Overridable ReadOnly Property ExpressionMode() As ExpressionMode
        Get
            Return TaskFactory.ExpressionMode.DerivedColumn
        End Get
    End Property

    ''' <summary>
    ''' True when no buffer manager is attached, which is the case outside execution.
    ''' AddExpressionColumn then skips buffer index lookups and passes the flag on to
    ''' ReplaceExpressionWithBufferIndex.
    ''' </summary>
    Public ReadOnly Property TestMode() As Boolean
        Get
            If Me.BufferManager Is Nothing Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region



#Region "MetaData Methods"
    ''' <summary>
    ''' Returns the first virtual column that matches colIdString, compared case-insensitively, on
    ''' any of three tests: its IdentificationString equals it, its Name equals it, or its Name
    ''' equals the double-quoted name found inside it. For x."Order Date" the pattern matches "Order
    ''' Date" with its quotes, and Trim strips them to give Order Date.
    ''' </summary>
    Private Function FindInputVirtualColumnByIdentificationString(ByVal virtualInputCols As IDTSVirtualInputColumnCollection100, ByVal colIdString As String) As IDTSVirtualInputColumn100

        Dim strColName As String
        Dim m As Match

        m = Regex.Match(colIdString, "(?:\"")(\w+\s*)+(?:\"")", RegexOptions.IgnoreCase)
        If m Is Nothing Then
            strColName = String.Empty
        Else
            strColName = m.Value.Trim(New Char() {""""c})
        End If

        Return virtualInputCols.OfType(Of IDTSVirtualInputColumn100).FirstOrDefault(Function(c) String.Compare(c.IdentificationString, colIdString, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse String.Compare(c.Name, colIdString, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse String.Compare(c.Name, strColName, StringComparison.InvariantCultureIgnoreCase) = 0)
    End Function

    ''' <summary>
    ''' Linear scan that returns the first virtual column with the given lineage ID, or Nothing.
    ''' </summary>
    Private Function FindInputVirtualColumnByLineageID(ByVal vInputColumns As IDTSVirtualInputColumnCollection100, ByVal colLineageID As Integer) As IDTSVirtualInputColumn100
        For Each vInputCol As IDTSVirtualInputColumn100 In vInputColumns
            If vInputCol.LineageID = colLineageID Then
                Return vInputCol
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on col.Name only, case-insensitively. Returns Nothing when no column matches.
    ''' </summary>
    Private Function FindInputColumnByIdentificationString(ByVal inputCols As IDTSInputColumnCollection100, ByVal colIdString As String) As IDTSInputColumn100
        For Each col As IDTSInputColumn100 In inputCols
            If String.Compare(col.Name, colIdString, True) = 0 Then
                Return col
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Linear scan that returns the first input column with the given lineage ID, or Nothing.
    ''' </summary>
    Private Function FindInputColumnByLineageID(ByVal inputCols As IDTSInputColumnCollection100, ByVal colLineageID As Integer) As IDTSInputColumn100
        For Each col As IDTSInputColumn100 In inputCols
            If col.LineageID = colLineageID Then
                Return col
            End If
        Next
        Return Nothing
    End Function

    'For version 12 we are converting < << %<COLUMN_NAME>>> to <<% COLUMN_NAME ||#<Lineage_id>>>
    Protected Sub UpgradeCustomPropertiesForV1(ByVal props As IDTSCustomPropertyCollection100, Optional ByVal propertyName As String = "Expression")
        ' For the property named propertyName, each placeholder of the form <<%name||digits%>> has
        ' its "||digits" part (group 2) replaced by "||#", the resolved id and "%". When
        ' DoesLineageIdExist rejects the number, GetLineageIdFromColumnName supplies an id for the
        ' captured name. Example: in <<%Amount||17%>>, where 17 is not a lineage ID and Amount
        ' resolves to 42, "||17" becomes "||#42%".
        For Each prop As IDTSCustomProperty100 In props
            If prop.Name = propertyName Then
                prop.ContainsID = True
                Dim re As Regex = New Regex("<<%(.+?(?=\|\|))(\|\|([0-9]+))%>>", RegexOptions.IgnoreCase)
                Dim mc As MatchCollection = re.Matches(prop.Value.ToString())
                Dim s As String = prop.Value.ToString()

                For Each match As Match In mc
                    Dim id As Integer = -1
                    If Integer.TryParse(match.Groups(3).Value, id) Then
                        'Make sure id is lineage id
                        If Not DoesLineageIdExist(id) Then
                            Dim name As String = match.Groups(1).Value
                            id = GetLineageIdFromColumnName(name)
                        End If
                    End If

                    ' String.Replace acts on the whole value, so every other occurrence of the
                    ' same "||digits" text changes with it. A digit run too long for Integer makes
                    ' TryParse fail and leaves id at 0.
                    s = s.Replace(match.Groups(2).Value, "||#" & id & "%")
                Next

                prop.Value = s
            End If

        Next
    End Sub

    ''' <summary>
    ''' Does work only in derived-column mode. For each output column that holds both
    ''' FriendlyExpression and Expression, every &lt;%name||lineage%&gt;&gt; placeholder in
    ''' Expression is resolved to a column. When an input column with that lineage ID now carries a
    ''' different name, both properties are rewritten to the current name.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        Me.AlwaysUseAllVirtualInputColumns = False
        MyBase.ReinitializeMetaData()

        If Me.ExpressionMode = TaskFactory.ExpressionMode.DerivedColumn Then
            For Each col As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                Dim txtCustomProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "FriendlyExpression")
                Dim txtCustomPropForNoReplacements As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "Expression")

                If txtCustomProp IsNot Nothing AndAlso txtCustomPropForNoReplacements IsNot Nothing Then
                    ' Group 1 takes the name lazily without crossing a closing %>>, and group 2
                    ' takes the lineage digits. For <<% Price ||88%>> the match starts at the
                    ' second "<", giving group 1 " Price " and group 2 "88".
                    Dim re As String = "<%((?:(?!%>>).)*?)\|\|([0-9]+)%>>"

                    Dim regexobj As New Regex(re)
                    Dim mc As MatchCollection = regexobj.Matches(txtCustomPropForNoReplacements.Value.ToString())
                    For Each meth As Match In mc
                        Dim colName As String = meth.Groups(1).Value
                        Dim lineageId As Integer = Convert.ToInt32(meth.Groups(2).Value)
                        ' Lookups run from most to least exact: input column by lineage, input
                        ' column by name, virtual column by lineage, then virtual column by name.
                        ' The first non-Nothing result wins.
                        Dim metaDataColumn As Object = FindInputColumnByLineageID(Me.ComponentMetaData.InputCollection(0).InputColumnCollection, lineageId)

                        If metaDataColumn Is Nothing Then metaDataColumn = FindInputColumnByIdentificationString(Me.ComponentMetaData.InputCollection(0).InputColumnCollection, colName)
                        If metaDataColumn Is Nothing Then metaDataColumn = FindInputVirtualColumnByLineageID(Me.ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, lineageId)

                        If metaDataColumn Is Nothing Then metaDataColumn = FindInputVirtualColumnByIdentificationString(Me.ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection, colName)

                        ' Edits happen only when the result is an input column whose LineageID
                        ' equals the placeholder's id, so a column found only by name never
                        ' triggers a rename.
                        If metaDataColumn IsNot Nothing AndAlso TypeOf metaDataColumn Is IDTSInputColumn100 Then
                            Dim dtsInputCol As IDTSInputColumn100 = DirectCast(metaDataColumn, IDTSInputColumn100)
                            If dtsInputCol.LineageID = lineageId Then

                                If String.Compare(dtsInputCol.Name, colName, True) <> 0 Then
                                    ' Expression form: "<<%", an optional space, the old name, an
                                    ' optional space and "||" become "<<%" plus the new name plus
                                    ' "||". Case is ignored.
                                    txtCustomPropForNoReplacements.Value = Regex.Replace(txtCustomPropForNoReplacements.Value.ToString(), "<<%\s?" & Regex.Escape(colName) & "\s?\|\|", "<<%" & dtsInputCol.Name & "||", RegexOptions.IgnoreCase)
                                    ' FriendlyExpression form, case-sensitive. The old name is
                                    ' replaced only right after "(" or "," and before ")" or ",".
                                    ' The space before the closing delimiter falls outside the
                                    ' groups and is dropped. Example, with Qty renamed Quantity:
                                    ' "SUM( Qty , 1)" becomes "SUM( Quantity, 1)".
                                    txtCustomProp.Value = Regex.Replace(txtCustomProp.Value.ToString(), "(\(\s?|,\s?)(" & Regex.Escape(colName) & ")\s?(\)|,)", "$1" & dtsInputCol.Name & "$3")
                                End If

                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the component from scratch. It removes all inputs, outputs, custom properties and
    ''' runtime connections, then creates one input and one output named with a mode prefix, e.g.
    ''' "TF Filter Input" and "TF Filter Output".
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        Me.RemoveAllInputsOutputsAndCustomProperties()
        ComponentMetaData.UsesDispositions = True

        Me.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()


        '------------ Create the component inputs --------------
        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection.New()
        Dim prefix As String = ""
        If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
            prefix = "TF Aggregator "
        ElseIf Me.ExpressionMode = TaskFactory.ExpressionMode.ConditionalSplit Then
            prefix = "TF Conditional Split "
        ElseIf Me.ExpressionMode = TaskFactory.ExpressionMode.FilterRows Then
            prefix = "TF Filter "
        Else
            prefix = "TF Derived Column "
        End If
        input.Name = prefix & "Input"

        '------------- Create the component output -------------
        Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.New()
        output.Name = prefix & "Output"
        ' An asynchronous output (SynchronousInputID 0) gets its own buffer through PrimeOutput. A
        ' synchronous output shares the input buffer, and exclusion group 1 lets DirectRow choose
        ' among the outputs of that group.
        If Me.IsAsynchronousTransform Then
            output.SynchronousInputID = 0
            output.ExclusionGroup = 0
        Else
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1
        End If

        ' With error output support, the main output redirects failing rows by default. The error
        ' output is then fetched by position 1, so it must be the second output.
        If Me.SupportErrorOut Then
            output.ErrorOrTruncationOperation = "Error"
            output.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow

            Me.AddErrorOutput("Error Output", input.ID, 1)
            Me.mIDTSOutput100ForErrorRows = Me.ComponentMetaData.OutputCollection(1)
            If Me.IsAsynchronousTransform Then
                mIDTSOutput100ForErrorRows.SynchronousInputID = 0
                mIDTSOutput100ForErrorRows.ExclusionGroup = 0
            End If
        End If

        SetComponentVersion()
    End Sub

    ''' <summary>
    ''' Builds one ExpressionColumn, either from a variable entry, whose expression texts come from
    ''' the entry itself, or from the custom properties of a column or output (FriendlyExpression,
    ''' Expression, EvaluationOrder and, for aggregation, IsGroupBy). The friendly text is converted
    ''' from SQL to SSIS syntax, the placeholder text is turned into a buffer-index form, and the
    ''' column is added to both res and colIndex. Returns Nothing, adding nothing, when the property
    ''' collection is empty or lacks either expression property.
    ''' </summary>
    Private Function AddExpressionColumn(ByVal exprParser As ExpressionParser, ByVal exprConverter As PowerCenterToSSISConverter, ByVal res As List(Of ExpressionFieldInfo), ByVal outputColumnCustomPropCollection As IDTSCustomPropertyCollection100, ByVal exprFieldInfo As ExpressionFieldInfo, ByVal colIndex As Dictionary(Of String, ExpressionColumn), ByVal InputPorts As List(Of ExpressionFieldInfo), ByVal InputVariables As List(Of ExpressionFieldInfo), ByVal InputConnections As List(Of ExpressionFieldInfo)) As ExpressionColumn
        Dim sortOrder As Integer
        Dim groupBy As Boolean
        Dim sqlExpressionWithPlaceholders As String = String.Empty
        Dim sqlFriendlyExpression As String = String.Empty
        Dim expColumn As New ExpressionColumn

        If exprFieldInfo.IsVariableColumn Then
            sqlFriendlyExpression = exprFieldInfo.Expression
            sqlExpressionWithPlaceholders = exprFieldInfo.ExpressionWithBufferIndex
            sortOrder = exprFieldInfo.SortOrder
            groupBy = exprFieldInfo.GroupBy
        Else
            If outputColumnCustomPropCollection.Count <= 0 Then Return Nothing

            Try
                ' Get expression from item
                sqlFriendlyExpression = outputColumnCustomPropCollection("FriendlyExpression").Value.ToString()
                sqlExpressionWithPlaceholders = outputColumnCustomPropCollection("Expression").Value.ToString()
            Catch
                Return Nothing
            End Try
            Dim debugPropVal As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(outputColumnCustomPropCollection, "EvaluationOrder")
            If debugPropVal IsNot Nothing Then
                ' Without EvaluationOrder the sort order stays 0. In modes other than aggregation,
                ' groupBy stays False.
                sortOrder = Convert.ToInt32(debugPropVal.Value)
            End If
            If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
                ' Get GroupBy from item
                Dim propValue As Object
                Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(outputColumnCustomPropCollection, "IsGroupBy")
                If prop IsNot Nothing Then
                    propValue = prop.Value
                    groupBy = Convert.ToBoolean(propValue)
                End If
            End If
        End If
        expColumn.GroupBy = groupBy
        expColumn.SortOrder = sortOrder
        expColumn.Expression = sqlFriendlyExpression
        expColumn.ExpressionWithPlaceHolders = sqlExpressionWithPlaceholders
        exprConverter.InputPorts = InputPorts
        exprConverter.InputVariables = InputVariables
        exprConverter.InputConnections = InputConnections

        ' exprInfo is a working copy for ConvertSyntax. Its ExpressionNew, CustomFunctionFound and
        ' Tokens results are copied into ExpressionInfo further down.
        Dim exprInfo As New ExpressionFieldInfo(exprFieldInfo.Name, exprFieldInfo.LineageID, exprFieldInfo.ISDatatype, exprFieldInfo.Length, exprFieldInfo.Precision, exprFieldInfo.Scale, expColumn.Expression)
        exprConverter.Options.UseFriendlyExpressionForValidation = False
        exprConverter.ConvertSyntax(exprParser, exprInfo, ExpressionEngine.Enums.enumExpressionLanguage.SQL, ExpressionEngine.Enums.enumExpressionLanguage.SSIS)

        expColumn.Name = exprFieldInfo.Name
        ' ExpressionInfo is built from exprFieldInfo.Clone() and then has its fields set one by
        ' one below.
        expColumn.ExpressionInfo = exprFieldInfo.Clone()
        expColumn.OutputId = exprFieldInfo.OutputID
        expColumn.IsOutput = exprFieldInfo.IsOutput

        With expColumn.ExpressionInfo
            .SortOrder = sortOrder
            .ExpressionNew = exprInfo.ExpressionNew ' Expression pass through exprConverter 
            .ExpressionWithPlaceholders = sqlExpressionWithPlaceholders
            .CodePage = exprFieldInfo.CodePage
            .ISDatatype = exprFieldInfo.ISDatatype
            .Expression = sqlFriendlyExpression
            .IsVariableColumn = exprFieldInfo.IsVariableColumn
            .ErrorRowDisposition = exprFieldInfo.ErrorRowDisposition
            .TruncateRowDisposition = exprFieldInfo.TruncateRowDisposition

            Dim bTestMode As Boolean = TestMode
            ' Only columns that map to a buffer slot get a BufferIndex; variables and filter or
            ' split outputs get ColumnAction -1 instead. Outside execution the lookup is skipped
            ' because no buffer manager exists, which leaves BufferIndex at its current value.
            If Not exprFieldInfo.IsVariableColumn AndAlso Not exprFieldInfo.IsOutput Then
                If Not bTestMode Then
                    ' for variable *AND* output columns buffer column index is not needed at design time
                    expColumn.BufferIndex = FindBufferIndexByLineageID(exprFieldInfo.LineageID)
                End If
                .BufferIndex = expColumn.BufferIndex
            Else
                expColumn.ColumnAction = -1
            End If

            Dim usedColumns As List(Of ExpressionFieldInfo) = Nothing
            Dim usedVariables As List(Of ExpressionFieldInfo) = Nothing
            Dim usedConnections As List(Of ExpressionFieldInfo) = Nothing
            ' usedColumns, usedVariables and usedConnections go in as Nothing and are read back
            ' after the call. The call fills them with what the expression references.
            .ExpressionWithBufferIndex = PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(.ExpressionWithPlaceholders, usedColumns, usedVariables, usedConnections, True, GetSourceCodeType(), bTestMode, exprConverter, Me, exprFieldInfo.IsDataFlowExpr)

            .UsedColumns = usedColumns
            .UsedVariables = usedVariables
            .UsedConnections = usedConnections
            .CustomFunctionFound = exprInfo.CustomFunctionFound
            .Tokens = exprInfo.Tokens
        End With

        ' The column is registered only after all its fields are set. colIndex.Add throws if the
        ' name is already present.
        res.Add(expColumn.ExpressionInfo)
        colIndex.Add(exprFieldInfo.Name, expColumn)
        Return expColumn
    End Function

    ''' <summary>
    ''' Adds one column per variable entry. GetUsedFunctions is read after each column, so function
    ''' tokens from all expressions accumulate in usedFunctions.
    ''' </summary>
    Private Sub AddExpressionColumns(ByVal colIndex As Dictionary(Of String, ExpressionColumn), ByVal exprParser As ExpressionParser, ByVal exprConverter As PowerCenterToSSISConverter, ByVal usedFunctions As List(Of Token), ByVal res As List(Of ExpressionFieldInfo), ByVal InputPorts As List(Of ExpressionFieldInfo), ByVal InputVariables As List(Of ExpressionFieldInfo), ByVal InputConnections As List(Of ExpressionFieldInfo), ByVal variableCollection As List(Of ExpressionFieldInfo))
        ' Process each found variable 
        For Each exprFieldInfo As ExpressionFieldInfo In variableCollection
            Dim col As ExpressionColumn = AddExpressionColumn(exprParser, exprConverter, res, Nothing, exprFieldInfo, colIndex, InputPorts, InputVariables, InputConnections)
            usedFunctions.AddRange(exprConverter.GetUsedFunctions())
        Next
    End Sub

    ''' <summary>
    ''' Filter and conditional split build one Boolean expression per output, skipping the error
    ''' output and the default output. Each entry uses the output name, lineage 0, DT_BOOL, IsOutput
    ''' and the output ID, so the ProcessInput routines can pass that ID to DirectRow.
    ''' </summary>
    Private Sub AddNonTemporaryColumns(ByVal colIndex As Dictionary(Of String, ExpressionColumn), ByVal exprParser As ExpressionParser, ByVal exprConverter As PowerCenterToSSISConverter, ByVal usedFunctions As List(Of Token), ByVal res As List(Of ExpressionFieldInfo), ByVal InputPorts As List(Of ExpressionFieldInfo), ByVal InputVariables As List(Of ExpressionFieldInfo), ByVal InputConnections As List(Of ExpressionFieldInfo))
        For Each output As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
            If output.IsErrorOut Then Continue For

            If SharedMethods.GetCustomPropertyInCollection(output.CustomPropertyCollection, "IsDefaultOutput") IsNot Nothing Then Continue For

            Dim exprFieldInfo As New ExpressionFieldInfo(output.Name, 0, ExpressionEngine.Enums.SSISDataType.DT_BOOL, 0, 0, 0, "")
            exprFieldInfo.IsOutput = True
            exprFieldInfo.OutputID = output.ID
            Dim col As ExpressionColumn = AddExpressionColumn(exprParser, exprConverter, res, output.CustomPropertyCollection, exprFieldInfo, colIndex, InputPorts, InputVariables, InputConnections)
            usedFunctions.AddRange(exprConverter.GetUsedFunctions())
        Next
    End Sub
    ''' <summary>
    ''' Derived-column outputs: each column of output 0 that has custom properties becomes an
    ''' expression column. Error and truncation dispositions come from the global option unless it
    ''' says to use the property. In that case the column's own disposition applies, falling back to
    ''' the output's when the column is RD_NotUsed. InitializeCustomProperties sets these options
    ''' during PreExecute.
    ''' </summary>
    Private Sub ProcessOutputColumns(ByVal colIndex As Dictionary(Of String, ExpressionColumn), ByVal exprParser As ExpressionParser, ByVal exprConverter As PowerCenterToSSISConverter, ByVal usedFunctions As List(Of Token), ByVal res As List(Of ExpressionFieldInfo), ByVal InputPorts As List(Of ExpressionFieldInfo), ByVal InputVariables As List(Of ExpressionFieldInfo), ByVal InputConnections As List(Of ExpressionFieldInfo))
        Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)
        For Each col As IDTSOutputColumn100 In output.OutputColumnCollection
            If col.CustomPropertyCollection.Count > 0 Then
                Dim exprFieldInfo As ExpressionFieldInfo = New ExpressionFieldInfo(col.Name, col.LineageID, col.DataType, col.Length, col.Precision, col.Scale, "")
                If Me.m_DefaultErrorOption = ErrorAndTruncationOption.Use_ErrorRowDispositionSetting_OnProperty Then
                    If col.ErrorRowDisposition = DTSRowDisposition.RD_NotUsed Then
                        exprFieldInfo.ErrorRowDisposition = output.ErrorRowDisposition
                    Else
                        exprFieldInfo.ErrorRowDisposition = col.ErrorRowDisposition
                    End If
                Else
                    exprFieldInfo.ErrorRowDisposition = Me.m_DefaultErrorOption
                End If

                If Me.m_DefaultTruncationOption = ErrorAndTruncationOption.Use_TruncationRowDispositionSetting_OnProperty Then
                    If col.TruncationRowDisposition = DTSRowDisposition.RD_NotUsed Then
                        exprFieldInfo.TruncateRowDisposition = output.TruncationRowDisposition
                    Else
                        exprFieldInfo.TruncateRowDisposition = col.TruncationRowDisposition
                    End If
                Else
                    exprFieldInfo.TruncateRowDisposition = Me.m_DefaultTruncationOption
                End If

                Dim cur As ExpressionColumn = AddExpressionColumn(exprParser, exprConverter, res, col.CustomPropertyCollection, exprFieldInfo, colIndex, InputPorts, InputVariables, InputConnections)
                usedFunctions.AddRange(exprConverter.GetUsedFunctions())
            End If
        Next
    End Sub

    ''' <summary>
    ''' Input columns that carry custom properties get expressions that write back into the input
    ''' buffer. Their dispositions always come from output 0, and the code page is kept with the
    ''' entry.
    ''' </summary>
    Private Sub ProcessInputColumns(ByVal colIndex As Dictionary(Of String, ExpressionColumn), ByVal exprParser As ExpressionParser, ByVal exprConverter As PowerCenterToSSISConverter, ByVal usedFunctions As List(Of Token), ByVal res As List(Of ExpressionFieldInfo), ByVal InputPorts As List(Of ExpressionFieldInfo), ByVal InputVariables As List(Of ExpressionFieldInfo), ByVal InputConnections As List(Of ExpressionFieldInfo))
        Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)
        Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
        For Each col As IDTSInputColumn100 In input.InputColumnCollection
            If col.CustomPropertyCollection.Count > 0 Then
                Dim exprFieldInfo As ExpressionFieldInfo = New ExpressionFieldInfo(col.Name, col.LineageID, col.DataType, col.Length, col.Precision, col.Scale, "")
                exprFieldInfo.CodePage = col.CodePage

                exprFieldInfo.ErrorRowDisposition = output.ErrorRowDisposition
                exprFieldInfo.TruncateRowDisposition = output.TruncationRowDisposition

                Dim cur As ExpressionColumn = AddExpressionColumn(exprParser, exprConverter, res, col.CustomPropertyCollection, exprFieldInfo, colIndex, InputPorts, InputVariables, InputConnections)
                usedFunctions.AddRange(exprConverter.GetUsedFunctions())
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears mDictColumns and hands back fresh lists through ByRef parameters. Filter and
    ''' conditional split read input info with connections and add only output expressions. The
    ''' other modes add variables first, then output columns, then input columns, and
    ''' CollectVariableColumnsActions sorts the result afterwards.
    ''' </summary>
    Private Sub PopulateMetaDataInfoAndGetExpressionColumns(ByRef usedFunctions As List(Of Token), ByRef ExpressionColumns As List(Of ExpressionFieldInfo), ByVal exprParser As ExpressionParser, ByVal exprConverter As PowerCenterToSSISConverter)
        mDictColumns.Clear()
        usedFunctions = New List(Of Token)
        ExpressionColumns = New List(Of ExpressionFieldInfo)

        If Me.ExpressionMode = TaskFactory.ExpressionMode.ConditionalSplit OrElse Me.ExpressionMode = TaskFactory.ExpressionMode.FilterRows Then
            Dim VectorInputColumns As List(Of ExpressionFieldInfo) = Nothing
            Dim InputVariables As List(Of ExpressionFieldInfo) = Nothing
            Dim InputConnections As List(Of ExpressionFieldInfo) = Nothing
            Dim VectorOutputColumns As List(Of ExpressionFieldInfo) = Nothing

            Dim connections As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(Nothing, ComponentMetaData)


            ExpressionBaseUtil.PopulatesInputInfo(Me.ComponentMetaData, Nothing, connections, VectorInputColumns, InputVariables, InputConnections, VectorOutputColumns, Nothing)

            AddNonTemporaryColumns(mDictColumns, exprParser, exprConverter, usedFunctions, ExpressionColumns, VectorInputColumns, InputVariables, InputConnections)
        Else

            Dim VectorInputColumns As List(Of ExpressionFieldInfo) = Nothing
            Dim InputVariables As List(Of ExpressionFieldInfo) = Nothing
            Dim InputConnections As List(Of ExpressionFieldInfo) = Nothing
            Dim VectorOutputColumns As List(Of ExpressionFieldInfo) = Nothing

            ExpressionBaseUtil.PopulatesInputInfo(Me.ComponentMetaData, Nothing, Nothing, VectorInputColumns, InputVariables, InputConnections, VectorOutputColumns, Nothing)

            AddExpressionColumns(mDictColumns, exprParser, exprConverter, usedFunctions, ExpressionColumns, VectorInputColumns, InputVariables, InputConnections, VectorOutputColumns)

            ' Process each found output column 
            ProcessOutputColumns(mDictColumns, exprParser, exprConverter, usedFunctions, ExpressionColumns, VectorInputColumns, InputVariables, InputConnections)

            ProcessInputColumns(mDictColumns, exprParser, exprConverter, usedFunctions, ExpressionColumns, VectorInputColumns, InputVariables, InputConnections)
        End If

    End Sub

    ''' <summary>
    ''' Despite the name, the result is a Hashtable, which keeps no order. Each variable referenced
    ''' by any expression is added once under its normalized name, with the value GetVariableValue
    ''' returns now, and the first occurrence wins. The table is created if Nothing and cleared
    ''' otherwise. PreExecute passes mDictColumns, the dictionary that
    ''' PopulateMetaDataInfoAndGetExpressionColumns fills.
    ''' </summary>
    Private Sub CreateSortedDictionaryOfVariableColumns(ByRef hTable As Hashtable, ByVal dictColumn As Dictionary(Of String, ExpressionColumn))
        If hTable Is Nothing Then hTable = New Hashtable
        hTable.Clear()

        For Each expr As KeyValuePair(Of String, ExpressionColumn) In dictColumn
            For Each prop As ExpressionFieldInfo In expr.Value.ExpressionInfo.UsedVariables
                If Not hTable.ContainsKey(prop.NameNormalizedForISVariable) Then
                    hTable.Add(prop.NameNormalizedForISVariable, Me.GetVariableValue(prop.NameNormalizedForISVariable))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Appends at most one message per object. LastError wins when present; otherwise an empty
    ''' Expression or FriendlyExpression produces the empty-expression message. The indexer throws
    ''' if any of the three properties is missing, and callers catch that.
    ''' </summary>
    Private Shared Sub CreateErrorTextForUseInProvideComponentProperties(ByRef errorText As String, ByVal objectName As String, ByVal customProps As IDTSCustomPropertyCollection100)
        Dim lastError As String = customProps("LastError").Value.ToString()
        Dim expr As String = customProps("Expression").Value.ToString()
        Dim friendlyExpr As String = customProps("FriendlyExpression").Value.ToString()
        If Not String.IsNullOrEmpty(lastError) Then
            errorText = String.Format("{0}Expression error in [{1}] - {2}{3}", errorText, objectName, lastError, vbCrLf)
        ElseIf String.IsNullOrEmpty(expr) OrElse String.IsNullOrEmpty(friendlyExpr) Then
            errorText = String.Format("{0}Expression cannot be empty in [{1}] {2}", errorText, objectName, vbCrLf)
        End If
    End Sub

#End Region

#Region "Validate"

    ''' <summary>
    ''' Checks run in order and the first failure returns: exactly one input, valid input columns,
    ''' stored LastError or empty expressions from GetErrorInMetaData, then a full expression
    ''' validation. The base Validate runs only when all of them pass. VS_NEEDSNEWMETADATA prompts
    ''' the designer to call ReinitializeMetaData.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        If Me.ComponentMetaData.InputCollection.Count <> 1 Then
            Dim cancel As Boolean
            Me.ComponentMetaData.FireError(7, Me.ComponentMetaData.Name, "Incorrect number of inputs", "", 0, cancel)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        If Not Me.ComponentMetaData.AreInputColumnsValid Then Return DTSValidationStatus.VS_NEEDSNEWMETADATA


        Try
            Dim cancel As Boolean
            Dim errorMessage As String = GetErrorInMetaData(Me.ComponentMetaData)

            ' If metadata has error then do terminal validation
            If Not String.IsNullOrEmpty(errorMessage) Then
                Me.ComponentMetaData.FireError(8, Me.ComponentMetaData.Name, errorMessage.Trim(), "", 0, cancel)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' Validate expressions
            Dim errorDescription As String = ""
            If Not ValidateExpressions(Me.ExpressionMode, errorDescription, True, False) Then
                Me.ComponentMetaData.FireError(8, Me.ComponentMetaData.Name, errorDescription.Trim(), "", 0, cancel)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

        Catch exCom As COMException
            Dim cancel As Boolean = False
            ' A COM error is reported with the description the metadata gives for its code. Like
            ' any other exception here, it marks the component corrupt.
            Me.ComponentMetaData.FireError(exCom.ErrorCode, Me.ComponentMetaData.Name, Me.ComponentMetaData.GetErrorDescription(exCom.ErrorCode), "", 0, cancel)
            Return DTSValidationStatus.VS_ISCORRUPT
        Catch ex As Exception
            Dim cancel As Boolean = False
            Me.ComponentMetaData.FireError(8, Me.ComponentMetaData.Name, ex.Message, "", 0, cancel)
            Return DTSValidationStatus.VS_ISCORRUPT
        End Try

        Return MyBase.Validate()

    End Function


#End Region

#Region "PreExecute"
    ''' <summary>
    ''' Loads all expression columns and snapshots variables. In legacy mode with at least one
    ''' column, it also compiles the generated class and binds delegates. Sorting by SortOrder comes
    ''' last; each delegate is bound to its own column, so binding before sorting does not change
    ''' which method a column calls. The CompileAssembly option mirrors legacyMode.
    ''' </summary>
    Private Sub CollectVariableColumnsActions(ByVal colIndex As Dictionary(Of String, ExpressionColumn), ByVal legacyMode As Boolean)
        If colIndex Is Nothing Then colIndex = New Dictionary(Of String, ExpressionColumn)

        Dim usedFunctions As List(Of Token) = Nothing
        Dim exprColumnMetaData As List(Of ExpressionFieldInfo) = Nothing
        Dim expParser As New ExpressionParser
        Dim expConverter As New PowerCenterToSSISConverter
        expConverter.Options.CompileAssembly = legacyMode

        ' Load component metadata in 'colIndex', also collects expression columns into 'exprColumnMetaData'
        PopulateMetaDataInfoAndGetExpressionColumns(usedFunctions, exprColumnMetaData, expParser, expConverter)
        CreateSortedDictionaryOfVariableColumns(mHTConstants, colIndex)
        If legacyMode = True Then
            If colIndex.Count > 0 Then
                SetupExpressionEngineAndGenerateCodeDelegate(exprColumnMetaData, usedFunctions)
            End If
        End If

        ' Sort columns by SortOrder 
        ' (since 'colIndex' can populate in random order, this will fix that problem)
        ExpressionBaseUtil.SortExpressionDictionary(colIndex)
    End Sub

    ''' <summary>
    ''' Order matters. Execution state is reset first, then custom properties are read, because the
    ''' error options are needed while columns are built. Expressions are compiled next, and finally
    ''' the output, input and buffer layout caches are filled for ProcessInput.
    ''' </summary>
    Public Overrides Sub PreExecute()
        Dim DtmStartTime As DateTime = Now()
        MyBase.PreExecute()
        InitializeExecutionDefaults()
        InitializeCustomProperties()

        ' Process ConditionalSplitTrans.
        If Me.ExpressionMode = TaskFactory.ExpressionMode.ConditionalSplit Then
            For Each odtsOutput As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
                Try
                    ' The indexer throws for outputs without IsDefaultOutput, so the loop stops at
                    ' the first output that has it. If none does, m_DefaultOutputId keeps its
                    ' previous value.
                    Dim prop As IDTSCustomProperty100 = odtsOutput.CustomPropertyCollection("IsDefaultOutput")
                    m_DefaultOutputId = odtsOutput.ID
                    Exit For
                Catch ex As Exception
                End Try
            Next
            Try
                ' A missing property also leaves the previous value in place.
                m_sendRowsToAllMatchingOutputs = Convert.ToBoolean(Me.ComponentMetaData.CustomPropertyCollection("SendRowsToAllMatchingOutputs").Value)
            Catch
            End Try
        End If

        ' We maintain our own hashtable to provide consistent access to variables
        ' during subsequent execution.
        CollectVariableColumnsActions(mDictColumns, True)

        Dim span As TimeSpan = Now - DtmStartTime


        Dim errorOutPresent As Boolean = Me.GetErrorOutputInfo(m_ErrorOutputID, m_ErrorOutputIndex)
        m_output100 = Me.ComponentMetaData.OutputCollection(0)
        m_outputId = m_output100.ID
        m_input100 = Me.ComponentMetaData.InputCollection(0)

        Dim fireAgain As Boolean = False
        ' span covers everything from the base PreExecute through compilation; for example, 1500
        ' ms is reported as 1.5 seconds.
        Me.ComponentMetaData.FireInformation(0, Me.ComponentMetaData.Name, String.Format("PreExecute Phase took total {0} seconds", span.TotalMilliseconds / 1000), "", 0, fireAgain)

        ' Derived columns cache the input buffer layout and aggregation caches the output buffer
        ' layout, which is what BufferColumnInfo returns for SetColumnValue. Filter and
        ' conditional split never write values and cache nothing.
        If Me.ExpressionMode = TaskFactory.ExpressionMode.DerivedColumn Then
            BuildDictIndexColumns(m_input100.Buffer, m_dictIndexInput)
            Return
        End If
        If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
            BuildDictIndexColumns(m_output100.Buffer, m_dictIndexOutput)
        End If

    End Sub

    ''' <summary>
    ''' Dictionary.Add throws on an existing index, so the target dictionary must be empty.
    ''' InitializeExecutionDefaults ensures that.
    ''' </summary>
    Private Sub BuildDictIndexColumns(ByVal intBufferID As Integer, ByVal dictIndexCols As Dictionary(Of Integer, DTP_BUFFCOL))
        Dim dtmColumn As DTP_BUFFCOL
        ' loop over dtm columns to construct output column dictionary
        For colIndex As Integer = 0 To Convert.ToInt32(Me.BufferManager.GetColumnCount(intBufferID)) - 1
            'note 0 based index passed here
            Me.BufferManager.GetColumnInfo(intBufferID, colIndex, dtmColumn)
            dictIndexCols.Add(colIndex, dtmColumn)
        Next
    End Sub

#End Region

#Region "Process Input"
    ''' <summary>
    ''' Resets per-run state so a repeated PreExecute on the same instance starts from zero.
    ''' m_DefaultOutputId, m_sendRowsToAllMatchingOutputs and m_bBuffInfoSetup are not reset here.
    ''' </summary>
    Private Sub InitializeExecutionDefaults()
        If m_dictIndexInput IsNot Nothing Then m_dictIndexInput.Clear()
        If m_dictIndexOutput IsNot Nothing Then m_dictIndexOutput.Clear()

        m_rowid = 0
        m_groupingInProgress = False
        m_aggrOPValues.Clear()
        m_groupComplete = False
        m_UndoCreateAggrOutputBufferRow = False
        m_nRowNum = 0
        m_bFailOnDataUnsorted = False
        m_bAutoTestingData = False
        m_nTruncationWarnCnt = 0
        m_nErrCnt = 0
        m_nWarnCnt = 0
    End Sub


#Region "Process Input- FilterTrans"
    ''' <summary>
    ''' Tests the output expressions in dictionary order and directs the row to the first output
    ''' whose expression is true. A row that matches none is not directed anywhere. firstRow stays
    ''' True for every expression of the row. A COMException goes first to FailRowErrorHandle, which
    ''' may skip the row or throw; otherwise LogRowErrorHandle applies the disposition.
    ''' </summary>
    Public Sub ProcessInput_FilterTrans(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
        Dim exprColumn As ExpressionColumn = Nothing

        While buffer.NextRow()
            Dim firstRow As Boolean = True

            Try
                For Each keyValuePair As KeyValuePair(Of String, ExpressionColumn) In mDictColumns
                    exprColumn = keyValuePair.Value
                    If Convert.ToBoolean(exprColumn.MethodDelegate.Invoke(mHTConstants, buffer, firstRow)) Then
                        buffer.DirectRow(exprColumn.OutputId)
                        Exit For
                    End If
                Next
            Catch ex As COMException
                m_nErrCnt += 1
                If FailRowErrorHandle(ex, exprColumn) Then Continue While
                LogRowErrorHandle(ex, buffer, exprColumn) ' log error
            Catch ex As Exception
                m_nErrCnt += 1
                LogRowErrorHandle(ex, buffer, exprColumn) ' log error
            End Try
        End While
    End Sub
#End Region

#Region "Process Input- ConditionalSplitTrans"
    ''' <summary>
    ''' Without SendRowsToAllMatchingOutputs a row goes to the first matching output; with it, to
    ''' all of them. A row that matches none goes to the default output. Example with A (x &gt; 10)
    ''' and B (x &gt; 5): x = 12 goes to A only, or to A and B with the setting on, and x = 3 goes
    ''' to the default output.
    ''' </summary>
    Public Sub ProcessInput_ConditionalSplitTrans(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        Dim firstRow As Boolean
        Dim fRowSentToOutput As Boolean = False
        Dim parsedExpr As ExpressionColumn = Nothing

        While buffer.NextRow()
            firstRow = True
            fRowSentToOutput = False

            Try
                For Each keyValuePair As KeyValuePair(Of String, ExpressionColumn) In mDictColumns
                    parsedExpr = keyValuePair.Value
                    Dim bSendRowToThisOutput As Boolean = Convert.ToBoolean(parsedExpr.MethodDelegate.Invoke(mHTConstants, buffer, firstRow))
                    If bSendRowToThisOutput Then
                        buffer.DirectRow(parsedExpr.OutputId)
                        fRowSentToOutput = True
                        If Not m_sendRowsToAllMatchingOutputs Then Exit For
                    End If
                Next

                ' If row is not sent to any output then send row to Default Output
                If Not fRowSentToOutput Then
                    buffer.DirectRow(m_DefaultOutputId)
                End If
                fRowSentToOutput = False
            Catch ex As COMException
                m_nErrCnt += 1
                If FailRowErrorHandle(ex, parsedExpr) Then Continue While
                LogRowErrorHandle(ex, buffer, parsedExpr)
            Catch ex As Exception
                m_nErrCnt += 1
                LogRowErrorHandle(ex, buffer, parsedExpr)
            End Try
        End While
    End Sub


#End Region

#Region "Process Input - ExpressionTrans"
    ''' <summary>
    ''' With no expressions, every row passes straight to the output. Otherwise each row's columns
    ''' are evaluated in SortOrder, and each result is written to the buffer inside the Try. Write
    ''' failures such as truncation therefore go through the same handlers, with TestValue holding
    ''' the computed value for logging.
    ''' </summary>
    Public Sub ProcessInput_ExpressionTrans(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        If mDictColumns.Count = 0 Then
            Do While buffer.NextRow()
                buffer.DirectRow(m_outputId)
            Loop

            Exit Sub
        End If

        Dim bDirectedRow As Boolean
        Dim firstRow As Boolean

        ' Process the inputs.
        While buffer.NextRow()
            firstRow = True
            m_rowid = m_rowid + 1
            Dim exprColumn As ExpressionColumn = Nothing

            'process variables 
            For Each item As KeyValuePair(Of String, ExpressionColumn) In mDictColumns
                Dim value As Object = Nothing
                Try
                    exprColumn = item.Value

                    ' A variable-action column runs only while firstRow is still True, that is,
                    ' only when it is the first column evaluated for the row. Any evaluation sets
                    ' firstRow to False, so later variable actions in the same row are skipped.
                    ' Its result is never written to the buffer.
                    If Not exprColumn.IsVarColumnAction() Then
                        value = exprColumn.MethodDelegate.Invoke(mHTConstants, buffer, firstRow)
                    Else
                        If firstRow Then
                            Dim value1 As Object = exprColumn.MethodDelegate.Invoke(mHTConstants, buffer, firstRow)
                            firstRow = False
                        End If
                        Continue For
                    End If
                    firstRow = False
                    SetColumnValue(buffer, exprColumn.BufferIndex, value)
                Catch ex As COMException
                    m_nErrCnt += 1
                    exprColumn.ExpressionInfo.TestValue = value
                    ' Log Errors
                    If FailRowErrorHandle(ex, exprColumn) Then
                        bDirectedRow = True
                        Exit For
                    End If
                    If LogRowErrorHandle(ex, buffer, exprColumn) Then
                        bDirectedRow = True
                        Exit For
                    End If
                Catch ex As Exception
                    m_nErrCnt += 1
                    exprColumn.ExpressionInfo.TestValue = value
                    ' Log Errors
                    If LogRowErrorHandle(ex, buffer, exprColumn) Then
                        bDirectedRow = True
                        Exit For
                    End If
                End Try
            Next


            If Not bDirectedRow Then buffer.DirectRow(m_outputId)
            bDirectedRow = False
        End While

    End Sub

    ''' <summary>
    ''' Aggregation writes into the output buffer and every other mode into the input buffer, so the
    ''' layout cache matches the buffer SetColumnValue is given.
    ''' </summary>
    Private ReadOnly Property BufferColumnInfo() As Dictionary(Of Integer, DTP_BUFFCOL)
        Get
            If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
                Return m_dictIndexOutput
            Else
                Return m_dictIndexInput
            End If
        End Get
    End Property

    ''' <summary>
    ''' Converts value to the column's buffer type and calls the matching typed setter, turning
    ''' Nothing into NULL. Blob types expect a Byte array. Time and offset types are parsed from the
    ''' value's text, so for DT_DBTIME "13:45:00" gives 13 h 45 min, and GUIDs are built from text.
    ''' The index must be present in BufferColumnInfo or Item throws KeyNotFoundException.
    ''' </summary>
    Private Sub StoreValueInPlaceholder(ByVal idwBuffer As PipelineBuffer, ByVal index As Integer, ByVal value As Object)
        If value Is Nothing Then
            idwBuffer.SetNull(index)
        Else
            Dim dtmColumn As DTP_BUFFCOL = Me.BufferColumnInfo.Item(index)
            Dim dtType As DataType = dtmColumn.DataType
            Select Case dtType
                Case DataType.DT_IMAGE, DataType.DT_TEXT, DataType.DT_NTEXT
                    Dim bytes() As Byte = CType(value, Byte())
                    idwBuffer.AddBlobData(index, bytes, bytes.Length)
                Case DataType.DT_BOOL
                    idwBuffer.SetBoolean(index, Convert.ToBoolean(value))
                Case DataType.DT_BYTES
                    idwBuffer.SetBytes(index, DirectCast(value, Byte()))
                Case DataType.DT_CY, DataType.DT_DECIMAL, DataType.DT_NUMERIC
                    idwBuffer.SetDecimal(index, Convert.ToDecimal(value))
                Case DataType.DT_DBDATE
                    idwBuffer.SetDate(index, Convert.ToDateTime(value))
                Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMP2
                    idwBuffer.SetDateTime(index, Convert.ToDateTime(value))
                Case DataType.DT_DBTIME, DataType.DT_DBTIME2
                    idwBuffer.SetTime(index, TimeSpan.Parse(value.ToString()))
                Case DataType.DT_DBTIMESTAMPOFFSET
                    idwBuffer.SetDateTimeOffset(index, DateTimeOffset.Parse(value.ToString()))
                Case DataType.DT_GUID
                    idwBuffer.SetGuid(index, New Guid(value.ToString()))
                Case DataType.DT_I1
                    idwBuffer.SetSByte(index, Convert.ToSByte(value))
                Case DataType.DT_I2
                    idwBuffer.SetInt16(index, Convert.ToInt16(value))
                Case DataType.DT_I4
                    idwBuffer.SetInt32(index, Convert.ToInt32(value))
                Case DataType.DT_I8
                    idwBuffer.SetInt64(index, Convert.ToInt64(value))
                Case DataType.DT_R4
                    idwBuffer.SetSingle(index, Convert.ToSingle(value))
                Case DataType.DT_R8
                    idwBuffer.SetDouble(index, Convert.ToDouble(value))
                Case DataType.DT_STR, DataType.DT_WSTR
                    idwBuffer.SetString(index, Convert.ToString(value))
                Case DataType.DT_UI1
                    idwBuffer.SetByte(index, Convert.ToByte(value))
                Case DataType.DT_UI2
                    idwBuffer.SetUInt16(index, Convert.ToUInt16(value))
                Case DataType.DT_UI4
                    idwBuffer.SetUInt32(index, Convert.ToUInt32(value))
                Case DataType.DT_UI8
                    idwBuffer.SetUInt64(index, Convert.ToUInt64(value))

                    ' Never expected to reach this case as we will not store a variable.
                Case DataType.DT_NULL
                    idwBuffer.SetNull(index)

                Case Else
                    idwBuffer(index) = value
            End Select

        End If
    End Sub

    ''' <summary>
    ''' In non-legacy mode, DT_NUMERIC and DT_DECIMAL values are first cut to the column scale: with
    ''' scale 2, 3.14159 becomes 3.14 and -2.567 becomes -2.56. Legacy mode stores the value
    ''' unchanged, and Nothing becomes NULL.
    ''' </summary>
    Private Sub SetColumnValue(ByVal idwBuffer As PipelineBuffer, ByVal index As Integer, ByVal value As Object)
        If value IsNot Nothing Then
            Try
                If Not Me.m_bLegacyMode Then
                    Dim dtmColumn As DTP_BUFFCOL = Me.BufferColumnInfo.Item(index)

                    If dtmColumn.DataType = DataType.DT_NUMERIC OrElse dtmColumn.DataType = DataType.DT_DECIMAL Then
                        StoreValueInPlaceholder(idwBuffer, index, ConvertToScale(Convert.ToDecimal(value), dtmColumn.lScale))
                    Else
                        StoreValueInPlaceholder(idwBuffer, index, value)
                    End If
                Else
                    StoreValueInPlaceholder(idwBuffer, index, value)
                End If

            Catch ex As System.FormatException
                ' This should never occur, it is believed to have been eliminated at compilation.

                Dim dtmColumn As DTP_BUFFCOL = Me.BufferColumnInfo.Item(index)
                ' Only a FormatException is caught here. Others, such as
                ' DoesNotFitBufferException, reach the caller's error handling. For numeric
                ' columns an empty or whitespace-only string becomes 0, because TrimEnd with
                ' an empty array trims white space. Any other value is retried as a Double.
                ' For non-numeric columns the exception goes on to the caller's error handling.
                If ParserUtil.IsSSISDataTypeNumeric(dtmColumn.DataType) Then
                    If TypeOf value Is String Then
                        Dim valueStr As String = value.ToString()

                        If valueStr.Length = 0 Then
                            value = 0
                        Else
                            value = valueStr.TrimEnd(New Char() {})
                            If value.ToString() = String.Empty Then value = 0
                        End If
                    End If

                    ' Example: "12.5" bound for a DT_I4 column becomes the Double 12.5, which
                    ' Convert.ToInt32 in StoreValueInPlaceholder rounds to the even value 12.
                    StoreValueInPlaceholder(idwBuffer, index, Convert.ToDouble(value))
                Else
                    Throw
                End If
            End Try
        Else
            idwBuffer.SetNull(index)
        End If
    End Sub

    ''' <summary>
    ''' Truncates toward zero rather than rounding. With scale 3, 7.98765 × 1000 = 7987.65,
    ''' truncated to 7987 and divided back to 7.987. Scale 0 truncates directly, and a negative
    ''' scale throws ArgumentException. Decimal.Multiply throws OverflowException when d times the
    ''' factor leaves the Decimal range, e.g. scale 28 with d of 8.
    ''' </summary>
    Private Function ConvertToScale(ByVal d As Decimal, ByVal scale As Integer) As Decimal
        If scale = 0 Then
            Return (Math.Truncate(d))
        End If
        If scale < 0 Then
            Throw New ArgumentException("scale")
        End If
        Dim scaleFactor As Decimal = Convert.ToDecimal(If((scale) >= powerTable.Length, Math.Pow(10, scale), powerTable(scale)))
        Return (Decimal.Divide(Math.Truncate(Decimal.Multiply(d, scaleFactor)), scaleFactor))
    End Function

    ''' <summary>
    ''' Powers of ten from 10^0 to 10^19, indexed by scale. Larger scales fall back to Math.Pow.
    ''' </summary>
    Private powerTable() As Double = New Double() {1, 10, 100, 1000, 10000, 100000, 1000000, 10000000, 100000000, 1000000000, 10000000000, 100000000000, 1000000000000, 10000000000000, 100000000000000, 1000000000000000, 10000000000000000, _
        100000000000000000, 1000000000000000000, 1.0E+19}

    ''' <summary>
    ''' Chooses how to handle one row error. Returns True when the row was skipped or redirected and
    ''' must not continue, and False when processing may go on. Truncation
    ''' (DoesNotFitBufferException) follows the truncation option: Output_Truncated_Data writes a
    ''' cut string, and any other setting maps to a disposition with code &amp;HC020401F. Other
    ''' errors follow the error option with PW_ERROR_CODE. The option is cast straight to
    ''' DTSRowDisposition, so its numeric value selects the case in InternalLogRowHandle.
    ''' </summary>
    Private Function LogRowErrorHandle(ByVal ex As Exception, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer, ByVal eic As ExpressionColumn, Optional ByVal bufferIndex As Integer = -1, Optional ByVal valToLog As Object = Nothing) As Boolean
        Dim bFailedRow As Boolean
        If TypeOf ex Is DoesNotFitBufferException Then
            If Me.m_DefaultTruncationOption = ErrorAndTruncationOption.Output_Truncated_Data Then
                bFailedRow = TruncatRowTest(ex, buffer, eic, bufferIndex, valToLog)
            Else
                Dim onError As DTSRowDisposition = CType(Me.m_DefaultTruncationOption, DTSRowDisposition)
                If Me.m_DefaultTruncationOption = ErrorAndTruncationOption.Use_TruncationRowDispositionSetting_OnProperty Then
                    onError = CType(eic.ExpressionInfo.TruncateRowDisposition, DTSRowDisposition)
                End If
                bFailedRow = InternalLogRowHandle(ex, buffer, eic, onError, &HC020401F)
            End If
        Else
            Dim rowdis As DTSRowDisposition = CType(Me.m_DefaultErrorOption, DTSRowDisposition)
            If Me.m_DefaultErrorOption = ErrorAndTruncationOption.Use_ErrorRowDispositionSetting_OnProperty Then
                rowdis = CType(eic.ExpressionInfo.ErrorRowDisposition, DTSRowDisposition)
            End If

            bFailedRow = InternalLogRowHandle(ex, buffer, eic, rowdis, PW_ERROR_CODE)
        End If
        Return bFailedRow

    End Function

    ''' <summary>
    ''' Takes the column index and value from eic (its BufferIndex and TestValue). When eic is
    ''' Nothing, as on the aggregate output path, they come from bufferIndex and valToLog instead.
    ''' String and text columns get the value cut to lMaxLength and processing continues with False.
    ''' Any other type rethrows the original exception.
    ''' </summary>
    Private Function TruncatRowTest(ByVal ex As Exception, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer, ByVal eic As ExpressionColumn, Optional ByVal bufferIndex As Integer = -1, Optional ByVal valToLog As Object = Nothing) As Boolean

        ' Look up output column number & data type
        Dim idwOutputColumnOrdinal As Integer
        Dim value As Object
        If eic IsNot Nothing Then
            idwOutputColumnOrdinal = eic.BufferIndex
            value = eic.ExpressionInfo.TestValue
        Else
            idwOutputColumnOrdinal = bufferIndex
            value = valToLog
        End If

        Dim dtmColumn As DTP_BUFFCOL = Me.BufferColumnInfo.Item(idwOutputColumnOrdinal)
        Dim dtType As DataType = dtmColumn.DataType
        Select Case dtType
            Case DataType.DT_STR, DataType.DT_WSTR, DataType.DT_TEXT, DataType.DT_NTEXT
                buffer(idwOutputColumnOrdinal) = Me.TruncateString(value, idwOutputColumnOrdinal, dtmColumn.lMaxLength)
                Return False
            Case Else
                Throw ex
        End Select
    End Function

    ''' <summary>
    ''' Row-level error handler shared by all modes. While skipping is enabled and under its limit,
    ''' the row is skipped (True) whatever onError says. Otherwise a COMException supplies its own
    ''' code and a cleaned message, and a BlobColumn-to-String cast gets a hint appended.
    ''' RD_IgnoreFailure sets the column to NULL and returns False. RD_RedirectRow sends the row to
    ''' the error output with the column's lineage ID and returns True. Any other disposition
    ''' throws, which fails the component.
    ''' </summary>
    Private Function InternalLogRowHandle( _
        ByVal ex As Exception, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer, ByVal eic As ExpressionColumn, _
        ByVal onError As DTSRowDisposition, ByVal genericErrorCode As Integer) As Boolean

        ' Skip the row while the number of errors allowed to skip is not reached
        If IsErrorSkippingEnabled() Then
            If Not IsErrorSkipLimitReached(ex) Then
                ' Any failure while posting the skip warning is ignored, so the row is still
                ' skipped.
                Try
                    If IsWarningAllowed() Then
                        Dim skipText As String = CreateLogText("ROW-SKIPPED", ex.Message, eic, m_rowid, PW_ERR_MSG_SKIP_ROW)
                        PostWarning(skipText)
                        m_nWarnCnt = m_nWarnCnt + 1
                    End If
                Catch skipEx As Exception
                End Try
                Return True
            End If
        End If

        Dim InvalidCastText As String = ex.Message

        Dim objCom As COMException = TryCast(ex, COMException)
        If objCom IsNot Nothing Then
            genericErrorCode = objCom.ErrorCode
            InvalidCastText = CleanErrorMsgPrefix(objCom)
        ElseIf TypeOf ex Is System.InvalidCastException AndAlso InvalidCastText.Contains("Conversion from type 'BlobColumn' to type 'String'") Then
            InvalidCastText = InvalidCastText & " Use ToChar function to convert BlobColumn (e.g. DT_TEXT, DT_NTEXT, DT_BYTES, DT_IMAGE) to String."
        End If

        ' Log an warning event and update error count, if it is allowed
        Dim warningText As String
        Select Case onError
            Case DTSRowDisposition.RD_IgnoreFailure
                If Me.IsWarningAllowed() Then
                    warningText = CreateLogText("ERROR [Value Set To NULL]", InvalidCastText, eic, m_rowid, "ErrorCode=" & genericErrorCode)
                    PostWarning(warningText)
                    m_nWarnCnt = m_nWarnCnt + 1
                End If
                ' BufferIndex is that of the failing column, so only that column becomes NULL and
                ' the rest of the row keeps its values.
                buffer.SetNull(eic.BufferIndex)
                Return False
            Case DTSRowDisposition.RD_RedirectRow

                ' Log an warning event and update error count, if it is allowed
                If Me.IsWarningAllowed() Then
                    warningText = CreateLogText("ERROR [Row-Redirected]", InvalidCastText, eic, m_rowid, "ErrorCode=" & genericErrorCode)
                    PostWarning(warningText)
                    m_nWarnCnt = m_nWarnCnt + 1
                End If

                'We use the error column to log the error cause
                If Me.m_idwErrorPutColumnOrdinal > -1 Then
                    Try
                        InvalidCastText = CreateLogText("ERROR", InvalidCastText, eic, m_rowid, "ErrorCode=" & genericErrorCode)
                        buffer(Me.m_idwErrorPutColumnOrdinal) = InvalidCastText
                    Catch ex2 As Exception
                        'No column allowed
                    End Try
                End If

                buffer.DirectErrorRow(m_ErrorOutputID, genericErrorCode, eic.ExpressionInfo.LineageID)
                Return True
            Case Else
                Throw New Exception(CreateLogText("ERROR", InvalidCastText, eic, m_rowid, "ErrorCode=" & genericErrorCode))
        End Select
    End Function

    ''' <summary>
    ''' Removes the marker text placed in messages with code 999000 (skip row) or 999001 (abort).
    ''' Other codes keep their message unchanged.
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
    ''' Cuts the text to maxLen characters and throttles its own warnings. With a limit of 10,
    ''' truncations 1 to 10 each warn, the 11th posts the "maximum reached" notice, and later ones
    ''' are silent because the counter has passed the limit. A limit of 0 or less posts none.
    ''' </summary>
    Private Function TruncateString(ByVal stringValue As Object, ByVal bufferIndex As Integer, ByVal maxLen As Integer) As Object
        Dim truncatedText As String = stringValue.ToString.Substring(0, maxLen)
        If Me.m_nTruncationWarnCnt < Me.m_nWarnThrottleLimit Then
            Me.ComponentMetaData.FireWarning(0, Me.ComponentMetaData.Name, String.Format("Data truncated for buffer column [Index={0}] at Row Number [{1}]. Expected length [{2}], Actual length of data [{3}]. Original Value [{4}], Truncated Value [{5}]", bufferIndex, m_rowid, maxLen, stringValue.ToString.Length, stringValue, truncatedText), "", 0)
            Me.m_nTruncationWarnCnt = Me.m_nTruncationWarnCnt + 1
        ElseIf Me.m_nTruncationWarnCnt > 0 AndAlso Me.m_nTruncationWarnCnt = Me.m_nWarnThrottleLimit Then
            Me.ComponentMetaData.FireWarning(0, Me.ComponentMetaData.Name, "Maximum Truncation warnings reached. All subsequent rows will be processed without warning.", "", 0)
            Me.m_nTruncationWarnCnt = Me.m_nTruncationWarnCnt + 1
        End If
        Return truncatedText
    End Function


#End Region

#Region "Process Input - AggrTrans"
    ''' <summary>
    ''' Grouped aggregation that closes a group whenever the group-by values change from one row to
    ''' the next. The first call builds the grouping structure. For each row,
    ''' CompareGroupByColumnsValue evaluates the group-by expressions; on a change, the previous
    ''' group is written out before m_aggrOPValues is overwritten. Group-by columns reuse the
    ''' TestValue just computed. Other columns call their delegate with firstRow, which is False
    ''' once any group-by column has been evaluated.
    ''' </summary>
    Public Sub ProcessInput_AggrTrans(ByVal inputID As Integer, ByVal inputbuffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        Dim firstRow As Boolean
        Dim bFirsTRow As Boolean
        ' bFirsTRow is True only for the first row of the first buffer, so that row is never
        ' compared with the empty values seeded in m_aggrOPValues.
        If m_groupingInProgress = False Then
            bFirsTRow = True
            CreateGroupingStructure(inputbuffer)
        Else
            bFirsTRow = False
        End If

        Dim value As Object
        Dim exprColumn As ExpressionColumn = Nothing

        While inputbuffer.NextRow()
            firstRow = True
            Try
                exprColumn = Nothing

                ' Create o/p row when first group finishes.
                If Me.CompareGroupByColumnsValue(inputbuffer, firstRow, bFirsTRow) Then
                    CreateAggrOutputBufferRow()
                End If

                For Each item As KeyValuePair(Of String, ExpressionColumn) In mDictColumns
                    exprColumn = item.Value
                    If exprColumn.GroupBy Then
                        m_aggrOPValues(exprColumn.BufferIndex) = exprColumn.ExpressionInfo.TestValue
                    Else
                        value = exprColumn.MethodDelegate.Invoke(mHTConstants, inputbuffer, firstRow)
                        m_aggrOPValues(exprColumn.BufferIndex) = value
                        firstRow = False
                    End If
                Next

            Catch ex As COMException
                m_nErrCnt += 1
                If FailRowErrorHandle(ex, exprColumn) Then Continue While
                LogRowErrorHandle(ex, inputbuffer, exprColumn)
            Catch ex As Exception
                m_nErrCnt += 1
                LogRowErrorHandle(ex, inputbuffer, exprColumn)
            End Try

            bFirsTRow = False
            m_UndoCreateAggrOutputBufferRow = True

        End While

        ' The final group is written only if some row was processed. SetEndOfRowset then closes
        ' the output, so PrimeOutput must have supplied the buffer by this point.
        If inputbuffer.EndOfRowset Then
            If m_UndoCreateAggrOutputBufferRow Then
                'Underlying source is Ordered, we must create Aggr o/p row for last group
                CompleteLastGroup()
            End If

            ' Done with the final record, notify output buffer
            ' of end of rowset.
            m_outputBufferAggregator.SetEndOfRowset()
        End If
    End Sub

    ''' <summary>
    ''' Writes the pending group unless m_groupComplete is still True. CreateAggrOutputBufferRow
    ''' resets that flag after each row it writes.
    ''' </summary>
    Private Sub CompleteLastGroup()
        If m_groupComplete = False Then
            CreateAggrOutputBufferRow()
        End If
    End Sub

    ''' <summary>
    ''' Evaluates every group-by expression for the row and stores each result in TestValue, even
    ''' after a change is found, so the new group's values are ready. Only columns up to the first
    ''' difference are compared. Object.Equals is used, so values of different types never match: an
    ''' Int32 5 and an Int64 5 count as a change. Returns False for the first row, where comparison
    ''' is skipped.
    ''' </summary>
    Private Function CompareGroupByColumnsValue(ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer, ByRef firstRow As Boolean, ByVal firstRowOfVariableCol As Boolean) As Boolean
        m_groupComplete = False

        Dim value2 As Object
        Dim value As Object
        Dim nNofBufferCols As Integer = 0
        Dim groupCompletePrevious As Boolean = False
        For Each exprColumn As ExpressionColumn In m_ColumnsGroupByClause
            nNofBufferCols += 1

            value = exprColumn.MethodDelegate.Invoke(mHTConstants, buffer, firstRow)
            exprColumn.ExpressionInfo.TestValue = value
            firstRow = False 'Never expected to be used


            If Not firstRowOfVariableCol AndAlso m_groupComplete = False Then

                value2 = m_aggrOPValues(exprColumn.BufferIndex)

                If Not Object.Equals(value2, value) Then

                    m_groupComplete = True

                    ' The sort test runs on the first differing column, since every earlier column
                    ' compared equal. Example, grouping by (Region, City): (East, Boston) followed
                    ' by (East, Chicago) tests City with nNofBufferCols 2.
                    If Me.m_isSortedInput Then
                        If nNofBufferCols = 1 OrElse groupCompletePrevious = False Then
                            PerformGroupBySortTest(value, value2, nNofBufferCols)
                        End If
                    End If
                    groupCompletePrevious = True
                Else
                    groupCompletePrevious = False
                End If
            End If
        Next

        Return m_groupComplete

    End Function

    ''' <summary>
    ''' Checks that group-by values keep one direction; nCompare is negative when the previous value
    ''' is lower. An ascending step while no flag is set sets m_bAutoTestingData, after which any
    ''' descending step throws. A descending step while m_bAutoTestingData is False sets both flags,
    ''' after which descending steps pass and an ascending step throws. Example: A, B, A throws at B
    ''' to A; C, B, A passes; C, B, C throws at B to C. Strings and dates compare as such, and other
    ''' values are converted to Decimal.
    ''' </summary>
    Private Sub PerformGroupBySortTest(ByVal value As Object, ByVal value2 As Object, ByVal nNofBufferCols As Integer)
        'Perform an unsorted check

        Dim nCompare As Integer

        If TypeOf value Is String Then
            nCompare = String.Compare(value2.ToString, value.ToString)
        ElseIf TypeOf value Is DateTime Then
            nCompare = Date.Compare(CDate(value2), CDate(value))
        Else
            nCompare = Decimal.Compare(Convert.ToDecimal(value2), Convert.ToDecimal(value))
        End If

        If Me.m_bFailOnDataUnsorted Then
            If nCompare < 0 Then
                'This will force an error
                Throw New Exception("SortedInput is set to True but columns used for grouping not sorted.")
            End If
            Exit Sub
        End If

        If nCompare > 0 Then 'Unsorted
            If m_nRowNum = 0 AndAlso nNofBufferCols = 1 Then
                m_bFailOnDataUnsorted = True
                m_bAutoTestingData = True
                Exit Sub
            End If

            If m_bAutoTestingData Then
                Throw New Exception("SortedInput is set to True but columns used for grouping not sorted.")
            End If

            m_bFailOnDataUnsorted = True
            m_bAutoTestingData = True
            Exit Sub
        End If

        m_bAutoTestingData = True

    End Sub


    ''' <summary>
    ''' Adds one output row, calls OnGroupChange, then writes every non-negative entry of
    ''' m_aggrOPValues; negative keys belong to variable columns and are skipped. The entries still
    ''' hold the finished group's values here, because ProcessInput_AggrTrans overwrites them only
    ''' after this call. Truncation is handled here with eic Nothing when the option outputs
    ''' truncated data; otherwise it propagates to the caller's handlers.
    ''' </summary>
    Public Sub CreateAggrOutputBufferRow()
        Me.m_outputBufferAggregator.AddRow()

        Dim groupChangeResult As Object = mFn0.Invoke()

        For Each aggr As KeyValuePair(Of Integer, Object) In m_aggrOPValues
            Dim bufferIndex As Integer = aggr.Key
            If bufferIndex >= 0 Then
                Try
                    SetColumnValue(m_outputBufferAggregator, bufferIndex, aggr.Value)
                Catch ex As DoesNotFitBufferException
                    If Me.m_DefaultTruncationOption = ErrorAndTruncationOption.Output_Truncated_Data Then
                        Dim bTemp As Boolean = TruncatRowTest(ex, m_outputBufferAggregator, Nothing, bufferIndex, aggr.Value)
                    Else
                        Throw
                    End If
                End Try
            End If
        Next

        m_nRowNum = m_nRowNum + 1
        m_groupComplete = False

    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Only the asynchronous aggregation output receives a buffer. The first one is kept for
    ''' CreateAggrOutputBufferRow.
    ''' </summary>
    Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs As Integer(), ByVal buffers As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer())
        If buffers.Length <> 0 Then
            Me.m_outputBufferAggregator = buffers(0)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the group-by list in mDictColumns order and seeds one m_aggrOPValues entry per
    ''' column. Variable-action columns get BufferIndex -(SortOrder + 1), so SortOrder 0 gives -1
    ''' and 4 gives -5, which keeps their keys negative and apart from buffer indexes. Two columns
    ''' sharing a key make Add throw.
    ''' </summary>
    Private Sub CreateGroupingStructure(ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        Me.m_aggrOPValues.Clear()
        Me.m_ColumnsGroupByClause.Clear()
        For Each item As KeyValuePair(Of String, ExpressionColumn) In mDictColumns
            Dim exprColumn As ExpressionColumn = item.Value
            If exprColumn.GroupBy Then
                Me.m_ColumnsGroupByClause.Add(exprColumn)
            End If
            If exprColumn.IsVarColumnAction() Then
                exprColumn.BufferIndex = -1 * (Convert.ToInt32(exprColumn.SortOrder) + 1)
            End If
            Me.m_aggrOPValues.Add(exprColumn.BufferIndex, Nothing)
        Next
        Me.m_groupingInProgress = True
    End Sub

    ''' <summary>
    ''' Sends the DataType of each buffer column, in buffer order, to the generated class's
    ''' SetBuffInfo. In VB, Dim Columns(coln) creates coln + 1 elements, so the last one stays 0.
    ''' </summary>
    Private Sub MapBufferColumns(ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        'Build a buffer mapping array
        Dim coln As Integer = buffer.ColumnCount
        Dim Columns(coln) As Integer
        For i As Integer = 0 To coln - 1
            Columns(i) = buffer.GetColumnInfo(i).DataType
        Next
        Dim ret As Object = Me.mExprObj.[GetType]().InvokeMember("SetBuffInfo", System.Reflection.BindingFlags.InvokeMethod, Nothing, Me.mExprObj, New Object() {Columns})
        m_bBuffInfoSetup = True
    End Sub

    ''' <summary>
    ''' Dispatches on ExpressionMode. Resources of the generated class are released only after the
    ''' last buffer has been processed, so aggregation writes its final group first.
    ''' </summary>
    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        If Me.ExpressionMode = TaskFactory.ExpressionMode.FilterRows Then
            ProcessInput_FilterTrans(inputID, buffer)
        ElseIf Me.ExpressionMode = TaskFactory.ExpressionMode.ConditionalSplit Then
            ProcessInput_ConditionalSplitTrans(inputID, buffer)
        ElseIf Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
            'Danger: Do not buffer pass-through rows for grouping
            ProcessInput_AggrTrans(inputID, buffer)
        Else
            ProcessInput_ExpressionTrans(inputID, buffer)
        End If

        If buffer.EndOfRowset Then
            CleanUpExpressionResources(buffer)
        End If
    End Sub

    ''' <summary>
    ''' Skipped when no generated class exists, as when PreExecute found no expression columns.
    ''' </summary>
    Private Sub CleanUpExpressionResources(ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
        If Me.mExprObj IsNot Nothing Then
            Dim rcVal As Object = Me.mExprObj.[GetType]().InvokeMember("CleanUpResources", System.Reflection.BindingFlags.InvokeMethod, Nothing, Me.mExprObj, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Handles exceptions that carry marker codes. Code 999000 asks to skip the row: within the
    ''' skip limit it warns and returns True, and past the limit it throws. With skipping off it
    ''' returns False, so LogRowErrorHandle treats it as an ordinary error. Code 999001 always
    ''' throws to stop processing, and any other code returns False.
    ''' </summary>
    Private Function FailRowErrorHandle(ByVal ex As COMException, ByVal expCol As ExpressionColumn) As Boolean
        'Return true to move on to the next row
        'Return false to log the condition
        'Throw on a fail

        If (ex.ErrorCode = 999000) Then
            Dim InvalidCastText As String = CleanErrorMsgPrefix(ex)

            ' Receiving SKIP-ROW command
            If IsErrorSkippingEnabled() Then
                If Not IsErrorSkipLimitReached(ex) Then

                    Try
                        If IsWarningAllowed() Then
                            Dim warningText As String = CreateLogText("ROW-SKIPPED", InvalidCastText, expCol, m_rowid, PW_ERR_MSG_SKIP_ROW)
                            PostWarning(warningText)
                            m_nWarnCnt = m_nWarnCnt + 1
                        End If
                    Catch
                    End Try
                    Return True
                Else
                    InvalidCastText = CreateLogText("ROW-ERROR [MaxErrorsLimit Reached]", InvalidCastText, expCol, m_rowid, "")
                    Throw New Exception(InvalidCastText)
                End If
            Else
                Return False
            End If
        ElseIf ex.ErrorCode = 999001 Then
            Throw New Exception(CreateLogText("ABORT", CleanErrorMsgPrefix(ex), expCol, m_rowid, ""))
        Else
            Return False 'The calling error is not a masked error condition
        End If
    End Function

    ''' <summary>
    ''' When eic is given, the text uses the column's name, its SortOrder as Col# and its TestValue
    ''' as BufferValue; otherwise only the row number appears. Example: "&lt;&lt; ERROR &gt;&gt; bad
    ''' cast [Column=Total, Col#=3, Row#=17, BufferValue=abc]. ErrorCode=32233".
    ''' </summary>
    Private Function CreateLogText(ByVal prefixText As String, ByVal errMsg As String, ByVal eic As ExpressionColumn, ByVal posIndex As Long, ByVal postfixText As String) As String
        If eic IsNot Nothing Then
            Dim value As Object = Nothing
            If eic.ExpressionInfo IsNot Nothing Then value = eic.ExpressionInfo.TestValue

            Return CreateLogText(prefixText, errMsg, eic.Name, Convert.ToInt32(eic.SortOrder), posIndex, value, postfixText)
        Else
            Return CreateLogText(prefixText, errMsg, posIndex, postfixText)
        End If
    End Function

    ''' <summary>
    ''' If formatting the value throws, the text is rebuilt without BufferValue.
    ''' </summary>
    Private Function CreateLogText(ByVal prefixText As String, ByVal errMsg As String, ByVal colName As String, ByVal sortOrder As Integer, ByVal posIndex As Long, ByVal bufferValue As Object, ByVal postfixText As String) As String
        Dim errorText As String
        Try
            errorText = String.Format("<< {0} >> {1} [Column={2}, Col#={3}, Row#={4}, BufferValue={5}]. {6}", prefixText, errMsg, colName, sortOrder, posIndex, bufferValue, postfixText)
        Catch ex As Exception
            'Just in case there is a formatting error
            errorText = String.Format("<< {0} >> {1} [Column={2}, Col#={3}, Row#={4}]. {5}", prefixText, errMsg, colName, sortOrder, posIndex, postfixText)
        End Try
        Return errorText
    End Function

    Private Function CreateLogText(ByVal prefixText As String, ByVal errMsg As String, ByVal posIndex As Long, ByVal postfixText As String) As String
        Return String.Format("<< {0} >> {1} [Row#={2}]. {3}", prefixText, errMsg, posIndex, postfixText)
    End Function

    ''' <summary>
    ''' A limit of 0 or less allows every warning. A limit of 10 allows warnings while fewer than 10
    ''' have been posted.
    ''' </summary>
    Public Function IsWarningAllowed() As Boolean
        If m_nWarnCnt < m_nWarnThrottleLimit OrElse m_nWarnThrottleLimit <= 0 Then
            Return True
        End If
        Return False
    End Function

    Public Sub ProcessRowTest(ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
    End Sub

    ''' <summary>
    ''' Generates and instantiates the expression class, then wires it up. CreateAssembly must run
    ''' before ClassInstance is read, and the instance must exist before SetMeta and the delegate
    ''' binding. Debug messages appear in design mode, and full errors appear when the component
    ''' name ends with "--DEBUG". Each column's delegate is bound by name to its FunctionEntryPoint,
    ''' so CreateDelegate throws if the generated class lacks that method or its signature differs.
    ''' </summary>
    Private Sub SetupExpressionEngineAndGenerateCodeDelegate(ByVal ExpressionColumns As List(Of ExpressionFieldInfo), ByVal exprFuncs As List(Of Token))
        Me.mAsm = New AsmGen(ExpressionColumns, exprFuncs, "", False, SharedMethods.SSISVersion)

        'Set this true to display all review and status messages
        Me.mAsm.IsDebugMode = SharedMethods.IsRunningInDesignMode()
        Me.mAsm.SupportAggregation = (Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator)
        If Me.ComponentMetaData IsNot Nothing Then
            Me.mAsm.ShowSimpleErrors = Not Me.ComponentMetaData.Name.EndsWith("--DEBUG")
        End If
        Me.mAsm.CreateAssembly(False, Nothing, Nothing)
        Me.mExprObj = Me.mAsm.ClassInstance

        ' Ensure that expression handle blob values the same way that we do for the paseDT_NTEXT. 
        EngineHelper.BlobConverter = AddressOf ExpressionBaseUtil.BlobColumnToString

        ' Let expression engine know about my buffermanager and a few standard pipeline properties.
        Dim rcVal As Object = Me.mExprObj.[GetType]().InvokeMember("SetMeta", System.Reflection.BindingFlags.InvokeMethod, Nothing, Me.mExprObj, New Object() {Me.ComponentMetaData, Me})

        If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
            Me.mFn0 = DirectCast([Delegate].CreateDelegate(GetType(GlobalDeclare.ExpressionMethodSignatureNoArgs), Me.mExprObj, "OnGroupChange"), GlobalDeclare.ExpressionMethodSignatureNoArgs)
        End If

        For Each key As KeyValuePair(Of String, ExpressionColumn) In mDictColumns
            Dim exprColumn As ExpressionColumn = key.Value
            exprColumn.MethodDelegate = CType([Delegate].CreateDelegate(GetType(ExpressionMethodSignature), Me.mExprObj, exprColumn.ExpressionInfo.FunctionEntryPoint), ExpressionMethodSignature)
        Next
    End Sub

#Region "Msg Logging"

    ''' <summary>
    ''' Joins one line per column that has a non-empty ErrorText and trims the result. When no
    ''' column failed, the result is an empty string.
    ''' </summary>
    Private Shared Function GetParsingErrorsAsString(ByVal exprCols As List(Of ExpressionColumn)) As String
        Dim ret As String = ""

        For Each eft As ExpressionColumn In exprCols
            If Not String.IsNullOrEmpty(eft.ErrorText) Then
                ret = ret & "Expression error in column [" & eft.Name & "]. " & eft.ErrorText & vbCrLf
            End If
        Next

        Return ret.Trim()
    End Function

    ''' <summary>
    ''' Collects stored LastError and empty-expression messages. Filter and conditional split check
    ''' each non-error output except the default one; other modes check each output column that has
    ''' custom properties. Input columns are checked in every mode except conditional split. A
    ''' failure reading one item is ignored and the scan goes on.
    ''' </summary>
    Private Function GetErrorInMetaData(ByVal metaData As IDTSComponentMetaData100) As String
        Dim errorText As String = ""

        For Each odtsOutput As IDTSOutput100 In metaData.OutputCollection
            If Not odtsOutput.IsErrorOut Then
                If Me.ExpressionMode = TaskFactory.ExpressionMode.ConditionalSplit OrElse Me.ExpressionMode = TaskFactory.ExpressionMode.FilterRows Then
                    Try
                        If odtsOutput.CustomPropertyCollection.Count > 0 AndAlso SharedMethods.GetCustomPropertyInCollection(odtsOutput.CustomPropertyCollection, "IsDefaultOutput") Is Nothing Then
                            CreateErrorTextForUseInProvideComponentProperties(errorText, "Output - " & odtsOutput.Name, odtsOutput.CustomPropertyCollection)
                        End If
                    Catch ex As Exception
                        ' No default actions taken
                    End Try
                Else
                    For Each odtsOutputColumn As IDTSOutputColumn100 In odtsOutput.OutputColumnCollection
                        Try
                            If odtsOutputColumn.CustomPropertyCollection.Count > 0 Then
                                CreateErrorTextForUseInProvideComponentProperties(errorText, "Output Column - " & odtsOutputColumn.Name, odtsOutputColumn.CustomPropertyCollection)
                            End If
                        Catch ex As Exception
                            ' No default actions taken
                        End Try
                    Next
                End If
            End If
        Next

        If Me.ExpressionMode <> TaskFactory.ExpressionMode.ConditionalSplit Then
            For Each odtsInputColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                If odtsInputColumn.CustomPropertyCollection.Count > 0 Then
                    Try
                        CreateErrorTextForUseInProvideComponentProperties(errorText, "Input Column - " & odtsInputColumn.Name, odtsInputColumn.CustomPropertyCollection)
                    Catch ex As Exception
                        ' No default actions taken
                    End Try
                End If
            Next
        End If

        Return errorText
    End Function

#End Region

    Private mColsCol As List(Of ExpressionColumn)

    ''' <summary>
    ''' The cache is refilled from metadata only when it is empty, and then it is cleared and
    ''' refilled from mDictColumns in SortOrder anyway. The list therefore always mirrors
    ''' mDictColumns and holds the same ExpressionColumn objects.
    ''' </summary>
    Public ReadOnly Property ExpressionColumns() As List(Of ExpressionColumn)
        Get
            If (mColsCol Is Nothing OrElse mColsCol.Count = 0) Then mColsCol = ReadFromComponentMetaData()
            mColsCol.Clear()

            ExpressionBaseUtil.SortExpressionDictionary(Me.mDictColumns)

            For Each col As ExpressionColumn In Me.mDictColumns.Values
                Me.mColsCol.Add(col)
            Next

            Return Me.mColsCol
        End Get
    End Property

    ''' <summary>
    ''' Side effect: PopulateMetaDataInfoAndGetExpressionColumns clears and refills mDictColumns. If
    ''' this runs after PreExecute, the columns PreExecute bound to delegates are replaced by
    ''' unbound ones.
    ''' </summary>
    Private Function ReadFromComponentMetaData() As List(Of ExpressionColumn)
        Dim ExpressionColumns As New List(Of ExpressionColumn)

        Dim usedFunctions As List(Of Token) = Nothing
        Dim exprColumnMetaData As List(Of ExpressionFieldInfo) = Nothing
        Dim expParser As New ExpressionParser
        Dim expConverter As New PowerCenterToSSISConverter

        ' Load component metadata in 'mDictColumns', also collects expression columns into 'exprColumnMetaData'
        PopulateMetaDataInfoAndGetExpressionColumns(usedFunctions, exprColumnMetaData, expParser, expConverter)

        For Each col As ExpressionColumn In Me.mDictColumns.Values
            ExpressionColumns.Add(col)
        Next

        Return ExpressionColumns
    End Function

    ''' <summary>
    ''' Aggregation only. Every input column referenced by a group-by expression must be sorted
    ''' upstream at the position given by its first appearance in the group-by columns. Example:
    ''' grouping by Region then City expects Region at 1 and City at 2, so upstream keys City = 1,
    ''' Region = 2 fail. Upstream sort keys that no grouping uses are ignored, and with no group-by
    ''' columns the check passes.
    ''' </summary>
    Public Shared Function ValidateForSortedInputs(ByVal exprMode As ExpressionMode, ByRef sErr As String, ByVal ExpressionColumns As List(Of ExpressionColumn), ByVal ComponentMetaData As IDTSComponentMetaData100) As Boolean
        If exprMode <> TaskFactory.ExpressionMode.Aggregator Then Return True

        Dim InputVI As IDTSVirtualInput100

        ' Read sort columns from metadata IsSortedInput
        InputVI = ComponentMetaData.InputCollection(0).GetVirtualInput()
        If InputVI Is Nothing Then
            sErr = "Component is not connected. Make sure component is connected and all group by columns are sorted in the same order as they appear in the grid."
            Return False
        End If

        Dim expectedSortOrder As String = ""
        Dim actualSortMapping As New Dictionary(Of Integer, Integer)
        Dim expectedSortMapping As New Dictionary(Of Integer, Integer)
        Dim sortedColNames As New SortedDictionary(Of Integer, String)
        For Each col As IDTSVirtualInputColumn100 In InputVI.VirtualInputColumnCollection
            If col.SortKeyPosition <> 0 Then
                actualSortMapping.Add(col.LineageID, col.SortKeyPosition)
                sortedColNames.Add(col.SortKeyPosition, col.Name)
                expectedSortOrder = expectedSortOrder & col.Name & ", "

            End If
        Next

        ' Trim removes the trailing space first, then the comma: "A, B, " becomes "A, B".
        expectedSortOrder = expectedSortOrder.Trim.Trim(New Char() {","c})

        'Make sure that the expressionColumns are all connected to a sortedMapping
        Dim fatalError As Boolean
        Dim ErrorColNames As String = ""
        Dim maxSortKeyPosition As Integer = 0
        Dim conv As New PowerCenterToSSISConverter
        For Each varColumn As ExpressionColumn In ExpressionColumns
            If varColumn.GroupBy Then 'It is a group by
                ErrorColNames = SetSortedKeyInformation(ExpressionColumns, ComponentMetaData, varColumn, fatalError, conv, ErrorColNames, maxSortKeyPosition, expectedSortMapping)
            End If
        Next
        ErrorColNames = ErrorColNames.Trim.Trim(New Char() {","c})

        Dim validationFailed As Boolean = False
        For Each compareKeypair As KeyValuePair(Of Integer, Integer) In expectedSortMapping
            If Not actualSortMapping.ContainsKey(compareKeypair.Key) Then
                validationFailed = True
            Else
                If actualSortMapping(compareKeypair.Key) <> expectedSortMapping(compareKeypair.Key) Then
                    validationFailed = True
                End If
            End If
        Next

        If validationFailed Then
            Dim err As String
            If String.IsNullOrEmpty(expectedSortOrder) Then
                err = "- The following column(s) [" & ErrorColNames & "] are grouped but not sorted in the upstream." & vbCrLf & " When you enable grouping on one or more columns then data must be sorted in the same order (Ascending Order)."
            Else
                err = "- The following column(s) [" & ErrorColNames & "] are grouped but not sorted in correct order [Expected SortOrder: " & ErrorColNames & "] >>>> [Actual SortOrder: " & expectedSortOrder & "]. " & vbCrLf & " When you enable grouping on one or more columns then data must be sorted in the same order (Ascending Order)."
            End If
            sErr = err & vbCrLf & vbCrLf & " Use Sort Transform before Aggregator to sort data in desired order" & vbCrLf & " -- OR -- " & vbCrLf & " If data is already sorted in the source then change SortKeyPosition property using the following steps" & vbCrLf & " STEPS:" & vbCrLf & "    1. Open Advanced Properties dialogbox of Source (Right click on Source Adapter -> Click Advanced Properties)" & vbCrLf & "    2. Click Input and Output Properties Tab" & vbCrLf & "    3. Select Source Output and expand [Output Columns] folder" & vbCrLf & "    4. Select Output column which is sorted (If it is relational Source then usually specified in ORDER BY clause of SQL Query) and change SortKeyPoistion [Enter nonzero number for sorted column.. starting from 1 (for acending)]." & vbCrLf & "    5. Repeat Step-4 for all columns which are sorted from source."
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Assigns expected sort positions 1, 2, ... to input columns in order of first reference. It
    ''' recurses into variable columns, so their inputs take positions where the variable is used.
    ''' When UsedColumns has not been filled yet, it is computed here after input info is loaded
    ''' into the converter. Names of newly placed columns are appended to columns, which is also
    ''' returned.
    ''' </summary>
    Private Shared Function SetSortedKeyInformation(ByVal ExpressionColumns As List(Of ExpressionColumn), ByVal ComponentMetaData As IDTSComponentMetaData100, ByVal exprColumn As ExpressionColumn, ByVal fatalError As Boolean, ByVal ExprConverter As PowerCenterToSSISConverter, ByRef columns As String, ByRef maxSortKeyPosition As Integer, ByVal expectedSortMapping As Dictionary(Of Integer, Integer)) As String
        If exprColumn.ExpressionInfo IsNot Nothing Then
            If exprColumn.ExpressionInfo.UsedColumns Is Nothing Then
                If Not fatalError Then
                    ' Set Input/Variable Port Property
                    SetConverterInputInfo(ExprConverter, ComponentMetaData)
                End If

                PowerCenterToSSISConverter.ReplaceExpressionWithBufferIndex(exprColumn.ExpressionInfo.ExpressionWithPlaceholders, exprColumn.ExpressionInfo.UsedColumns, exprColumn.ExpressionInfo.UsedVariables, exprColumn.ExpressionInfo.UsedConnections, False, ExpressionEngine.Enums.enumExpressionLanguage.SSIS, True, ExprConverter, Nothing, True)
            End If
        End If

        If exprColumn.ExpressionInfo IsNot Nothing Then
            If exprColumn.ExpressionInfo.UsedColumns IsNot Nothing Then
                For Each usedColum As ExpressionFieldInfo In exprColumn.ExpressionInfo.UsedColumns
                    If Not usedColum.IsVariableColumn Then
                        If Not expectedSortMapping.ContainsKey(usedColum.LineageID) Then
                            columns = columns & usedColum.Name & ", "
                            maxSortKeyPosition += 1
                            expectedSortMapping.Add(usedColum.LineageID, maxSortKeyPosition)
                        End If
                    Else
                        Dim newexprColumn As ExpressionColumn = Nothing
                        For Each varColumn As ExpressionColumn In ExpressionColumns
                            If varColumn.Name = usedColum.Name Then
                                newexprColumn = varColumn
                                Exit For
                            End If
                        Next
                        If newexprColumn IsNot Nothing Then
                            Dim nestedColumns As String = SetSortedKeyInformation(ExpressionColumns, ComponentMetaData, newexprColumn, fatalError, ExprConverter, columns, maxSortKeyPosition, expectedSortMapping)
                        End If
                    End If
                Next
            End If
        End If

        Return columns
    End Function

    ''' <summary>
    ''' Output columns are appended to the input ports so that expressions may refer to them like
    ''' inputs.
    ''' </summary>
    Private Shared Sub SetConverterInputInfo(ByVal ExprConverter As PowerCenterToSSISConverter, ByVal ComponentMetaData As IDTSComponentMetaData100)
        Dim VectorInputColumns As New List(Of ExpressionFieldInfo)
        Dim InputVariables As New List(Of ExpressionFieldInfo)
        Dim InputConnections As New List(Of ExpressionFieldInfo)
        Dim VectorOutputColumns As New List(Of ExpressionFieldInfo)

        Dim connections As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(Nothing, ComponentMetaData)

        ExpressionBaseUtil.PopulatesInputInfo(ComponentMetaData, Nothing, connections, VectorInputColumns, InputVariables, InputConnections, VectorOutputColumns, Nothing)

        ExprConverter.InputConnections = InputConnections
        ExprConverter.InputVariables = InputVariables
        If VectorOutputColumns IsNot Nothing Then
            If VectorOutputColumns.Count > 0 Then
                VectorInputColumns.AddRange(VectorOutputColumns)
            End If
        End If
        ExprConverter.InputPorts = VectorInputColumns
    End Sub

    ''' <summary>
    ''' Validates freshly read columns against the current input, variable and connection info. On
    ''' failure, the message is the joined ErrorText of the columns. exprColsList and
    ''' ExpressionColumns refer to the same list.
    ''' </summary>
    Private Function ValidateExpressions(ByVal exprMode As ExpressionMode, ByRef errorString As String, ByVal fatalError As Boolean, ByVal legacyMode As Boolean) As Boolean
        Dim VectorInputColumns As New List(Of ExpressionFieldInfo)
        Dim InputVariables As New List(Of ExpressionFieldInfo)
        Dim InputConnections As New List(Of ExpressionFieldInfo)

        Dim exprColsList As List(Of ExpressionColumn) = ReadFromComponentMetaData()
        Dim ExpressionColumns As List(Of ExpressionColumn) = exprColsList

        ' Populates VectorInputColumns, InputVariables etc
        Dim connections As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager) = SharedMethods.GetConnectionList(Nothing, ComponentMetaData)

        Dim sExprCannotBeEmpty As String
        Dim VectorOutputColumns As List(Of ExpressionFieldInfo) = Nothing
        ExpressionBaseUtil.PopulatesInputInfo(Me.ComponentMetaData, Nothing, connections, VectorInputColumns, InputVariables, InputConnections, VectorOutputColumns, Nothing)


        ' Attempt to convert the sql expression into a array of integers.
        sExprCannotBeEmpty = ""
        Dim errorObject As Object = ""
        Dim errorText As String = ""
        If Not ExpressionBaseUtil.ValidateExpressions(exprMode, exprColsList, ExpressionColumns, True, False, False, False, errorObject, errorText, sExprCannotBeEmpty, VectorInputColumns, InputVariables, InputConnections, fatalError, "", Nothing, Nothing, legacyMode, False, True) Then
            errorString = GetParsingErrorsAsString(exprColsList)

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' An asynchronous transform writes to its own output buffer, and a synchronous one writes into
    ''' the input buffer it shares. A COMException is turned into an exception carrying the
    ''' metadata's description of its code.
    ''' </summary>
    Public Function FindBufferIndexByLineageID(ByVal colLineageID As Integer) As Integer
        Try
            If Me.IsAsynchronousTransform Then
                Return FindColumnByLineageID(Me.BufferManager, colLineageID, Me.ComponentMetaData)
            End If
            Return FindColumnByLineageIDForInput(Me.BufferManager, colLineageID, Me.ComponentMetaData)
        Catch ex As COMException
            Throw New Exception(Me.ComponentMetaData.GetErrorDescription(ex.ErrorCode))
        End Try
    End Function
    Public Function FindInputBufferIndexByLineageID(ByVal colLineageID As Integer) As Integer
        Return FindColumnByLineageIDForInput(Me.BufferManager, colLineageID, Me.ComponentMetaData)
    End Function

    Private Function FindColumnByLineageIDForInput(ByVal bufferManager As IDTSBufferManager100, ByVal colLineageId As Integer, ByVal ComponentMetaData As IDTSComponentMetaData100) As Integer
        Return (bufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, colLineageId))
    End Function

    Private Function FindColumnByLineageID(ByVal bufferManager As IDTSBufferManager100, ByVal colLineageId As Integer, ByVal ComponentMetaData As IDTSComponentMetaData100) As Integer
        Return (bufferManager.FindColumnByLineageID(ComponentMetaData.OutputCollection(0).Buffer, colLineageId))
    End Function

    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        SetupInputColumnsFromVirtualInput(Me.ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

#Region "Members Accessor Methods"
    Private Function GetSourceCodeType() As ExpressionEngine.Enums.enumExpressionLanguage
        Return ExpressionEngine.Enums.enumExpressionLanguage.SSIS
    End Function
#End Region
    ''' <summary>
    ''' Matches on name only, case-insensitively. Returns the first matching index and sets
    ''' EntryResult, or returns -1 and leaves EntryResult unchanged.
    ''' </summary>
    Private Function FindExpressionEntryIndexByColNameOrLineageId(ByVal colNameOrLineageId As String, ByVal VInProps As List(Of ExpressionFieldInfo), ByRef EntryResult As ExpressionFieldInfo) As Integer
        Dim i As Integer
        For i = 0 To VInProps.Count - 1
            ' Loose comparison allow for scenarios of column selected from source and then upstream changed.
            If VInProps(i).Name.ToLower() = colNameOrLineageId.ToLower() Then
                EntryResult = VInProps(i)
                Return i
            End If
        Next i
        Return -1
    End Function

    ''' <summary>
    ''' Relays generator messages to the component log. Any failure is swallowed, so logging cannot
    ''' interrupt code generation.
    ''' </summary>
    Private Sub mAsm_OnInformation(ByVal sender As Object, ByVal e As MessageEventArgs) Handles mAsm.OnInformation
        Try
            If Me.ComponentMetaData IsNot Nothing Then
                Dim fireAgain As Boolean = False
                ComponentMetaData.FireInformation(0, Me.ComponentMetaData.Name, e.Message, "", 0, fireAgain)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub mAsm_OnWarning(ByVal sender As Object, ByVal e As MessageEventArgs) Handles mAsm.OnWarning
        Try
            If Me.ComponentMetaData IsNot Nothing Then ComponentMetaData.FireWarning(0, Me.ComponentMetaData.Name, e.Message, "", 0)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub mAsm_OnError(ByVal sender As Object, ByVal e As MessageEventArgs) Handles mAsm.OnError
        Try
            If Me.ComponentMetaData IsNot Nothing Then
                Dim cancel As Boolean = False
                Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, e.Message, "", 0, cancel)
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Error and truncation options and the warning limit are read only for aggregation and derived
    ''' columns; filter and conditional split keep their current values. The skip count, legacy mode
    ''' and processing flags are read in every mode. The error output is looked up at index 1, and
    ''' the exception raised when it is absent is ignored.
    ''' </summary>
    Private Sub InitializeCustomProperties()
        If Me.ComponentMetaData IsNot Nothing Then
            If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator OrElse Me.ExpressionMode = TaskFactory.ExpressionMode.DerivedColumn Then
                If Me.ExpressionMode = TaskFactory.ExpressionMode.Aggregator Then
                    m_isSortedInput = GetIsSortedInput()
                End If
                m_DefaultTruncationOption = getTruncationOptions()
                m_DefaultErrorOption = getErrorOptions()

                m_nWarnThrottleLimit = getMaximumWarnings()  ' to throw allowed # of warnings and be done
            End If
            m_lErrorsToSkip = getErrorsToSkip()
            m_bLegacyMode = getLegacyMode()

            m_ProcessingFlags = getProcessingOptions()
            m_ProcessingOptions_IsTruncateDecimalOn = IsProcessingOptionOn(m_ProcessingFlags, ExpressionProcessingFlags.TruncateDecimalOnOutput)
            m_ProcessingOptions_IsRoundAtPoint5OrGreaterOn = IsProcessingOptionOn(m_ProcessingFlags, ExpressionProcessingFlags.RoundAtPoint5OrGreater)
            m_ProcessingOptions_ConvertBooleanAsNumericOn = IsProcessingOptionOn(m_ProcessingFlags, ExpressionProcessingFlags.BooleanAsZeroOrOne)

            Try
                ' Check if output have ERROR OUTPUT Configured...
                Me.mIDTSOutput100ForErrorRows = Me.ComponentMetaData.OutputCollection(1)
            Catch
                ' Ignoring the error if error output is not configured
            End Try

            Me.mbHasCustomPropertiesBeenInitialized = True
        End If
    End Sub

    ''' <summary>
    ''' Reads TurncationOption and returns Fail_Component when the metadata or the property is
    ''' missing. getErrorOptions and getProcessingOptions follow the same pattern.
    ''' </summary>
    Friend Function getTruncationOptions() As ErrorAndTruncationOption
        ' Should only be called if metadata is ready to query!
        If Me.ComponentMetaData Is Nothing Then
            Return ErrorAndTruncationOption.Fail_Component
        Else
            Dim compProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "TurncationOption")

            If Not compProp Is Nothing Then
                Return CInt(compProp.Value)
            Else
                Return ErrorAndTruncationOption.Fail_Component
            End If
        End If
    End Function

    Friend Function getProcessingOptions() As ExpressionProcessingFlags
        ' Should only be called if metadata is ready to query!
        If Me.ComponentMetaData Is Nothing Then
            Return ExpressionProcessingFlags.None
        Else
            Dim compProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "ProcessingFlags")

            If Not compProp Is Nothing Then
                Return CInt(compProp.Value)
            Else
                Return ExpressionProcessingFlags.None
            End If
        End If
    End Function

    ''' <summary>
    ''' True only when every bit of optionToCheck is set in flags. With flags 101 and option 100,
    ''' 101 Or 100 = 101, which equals flags, so True. With option 010 the result is 111, which does
    ''' not, so False. An option of 0 returns False.
    ''' </summary>
    Public Function IsProcessingOptionOn(ByVal flags As ExpressionProcessingFlags, ByVal optionToCheck As ExpressionProcessingFlags) As Boolean
        If optionToCheck = 0 Then Return False
        Return flags = (flags Or optionToCheck)
    End Function

    Friend Function getErrorOptions() As ErrorAndTruncationOption
        ' Should only be called if metadata is ready to query!
        If Me.ComponentMetaData Is Nothing Then
            Return ErrorAndTruncationOption.Fail_Component
        Else
            Dim compProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "ErrorOption")

            If Not compProp Is Nothing Then
                Return CInt(compProp.Value)
            Else
                Return ErrorAndTruncationOption.Fail_Component
            End If
        End If
    End Function
    ''' <summary>
    ''' A missing metadata object or LegacyMode property reads as False. Otherwise Convert.ToBoolean
    ''' parses the stored value.
    ''' </summary>
    Friend Function getLegacyMode() As Boolean
        If Me.ComponentMetaData Is Nothing Then
            Return False
        Else
            Dim cmpProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "LegacyMode")

            If Not cmpProp Is Nothing Then
                Return Convert.ToBoolean(cmpProp.Value)
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Defaults to 10 warnings when the metadata or MaxWarnings is missing.
    ''' </summary>
    Friend Function getMaximumWarnings() As Integer
        If Me.ComponentMetaData Is Nothing Then
            Return 10
        Else
            Dim compProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "MaxWarnings")

            If Not compProp Is Nothing Then
                Return Convert.ToInt32(compProp.Value)
            Else
                Return 10
            End If
        End If
    End Function

    ''' <summary>
    ''' Defaults to 0, which turns error skipping off.
    ''' </summary>
    Friend Function getErrorsToSkip() As Integer
        If Me.ComponentMetaData Is Nothing Then
            Return 0
        Else
            Dim compProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "ErrorsToSkip")

            If Not compProp Is Nothing Then
                Return Convert.ToInt32(compProp.Value)
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Defaults to False, which turns off the sort test in CompareGroupByColumnsValue.
    ''' </summary>
    Friend Function GetIsSortedInput() As Boolean
        If Me.ComponentMetaData Is Nothing Then
            Return False
        Else
            Dim compProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "IsSortedInput")

            If Not compProp Is Nothing Then
                Return Convert.ToBoolean(compProp.Value)
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Skipping applies only when ErrorsToSkip is non-zero and the error option is Fail_Component
    ''' or the per-column setting. Setting the option globally to ignore or redirect disables it.
    ''' </summary>
    Private Function IsErrorSkippingEnabled() As Boolean
        If m_lErrorsToSkip <> 0 Then
            If Me.m_DefaultErrorOption = ErrorAndTruncationOption.Fail_Component OrElse Me.m_DefaultErrorOption = ErrorAndTruncationOption.Use_ErrorRowDispositionSetting_OnProperty Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Treats disabled skipping as a reached limit. Callers count the current error first, so
    ''' ErrorsToSkip 3 skips the first two errors: counts 1 and 2 are below 3, and count 3 is not.
    ''' </summary>
    Private Function IsErrorSkipLimitReached(ByVal ex As Exception) As Boolean
        If Not IsErrorSkippingEnabled() Then Return True

        'If minimum error count allows..
        'AND IF errors are allowed at all
        If m_nErrCnt < m_lErrorsToSkip OrElse m_lErrorsToSkip < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

End Class
