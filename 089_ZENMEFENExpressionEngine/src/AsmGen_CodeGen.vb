' Writes the VB or C# source of the dynamic expression class as text. GetSourceCode resets the
' function cache, emits imports and the namespace and class shell, then calls
' GetSourceCode_Methods. That method walks the output expressions once: each becomes a public
' function, and each referenced variable or connection becomes a private cache field plus a
' refresh line. The refresh lines collect in StringBuilders and are later spliced into the
' row-change or init routines. TestMode, IsDataFlowExpression, SupportAggregation and the SQL
' version decide signatures, field types and whether helpers use SSIS runtime objects or only
' return values, and AddAssemblyReferences mirrors these choices for the compiler.
Imports System.CodeDom.Compiler
Imports System.Text

Partial Public Class AsmGen

    ''' <summary>
    ''' Builds the three arguments a compiled test function is called with. Column values go into a
    ''' fixed array of 1001 slots at their position in UsedColumns. Variable columns and Nothing
    ''' entries leave their slot empty so later positions stay aligned, and a 1002nd column would
    ''' index past the array. Variable test values go into the hashtable under the normalised
    ''' variable name, overwriting existing keys, so a reused table gets fresh values.
    ''' </summary>
    Public Shared Function GetTestParameters(ByVal expressionInfo As ExpressionFieldInfo, Optional ByRef mArrVars As Hashtable = Nothing, Optional ByRef retBuffer() As Object = Nothing) As Object()

        If (mArrVars Is Nothing) Then mArrVars = New Hashtable
        Dim colIndex As Int32 = 0
        Dim cols(1000) As Object
        For Each c As ExpressionFieldInfo In expressionInfo.UsedColumns
            If c IsNot Nothing Then
                If Not c.IsVariableColumn Then
                    cols(colIndex) = c.GetTestValue
                End If
            End If
            colIndex = colIndex + 1
        Next
        colIndex = 0
        For Each v As ExpressionFieldInfo In expressionInfo.UsedVariables
            If v IsNot Nothing Then
                If Not mArrVars.ContainsKey(v.NameNormalizedForISVariable) Then
                    mArrVars.Add(v.NameNormalizedForISVariable, v.GetTestValue)
                Else
                    mArrVars(v.NameNormalizedForISVariable) = v.GetTestValue
                End If
            End If
            colIndex = colIndex + 1
        Next
        Dim flagRetBuff As Boolean = True
        ' The trailing True is passed as rowChanged, which makes the generated data-flow function
        ' run OnRowChange before evaluating.
        Return New Object() {mArrVars, cols, flagRetBuff}
    End Function

    ''' <summary>
    ''' With an errors list, it clears the list, adds one entry per compiler error and returns
    ''' normally; it throws one exception with the combined text only when errors is Nothing. Simple
    ''' mode keeps just each error's text. Detailed mode prefixes each entry with "Line: n - " and
    ''' starts the message with the error count.
    ''' </summary>
    Private Sub ProcessCompilerResult(ByVal lcCode As String, ByVal loCompiled As CompilerResults, ByVal errors As ArrayList)
        ' make sure we return an error if the compile fails!
        Dim lcErrorMsg As String = ""
        Dim loError As System.CodeDom.Compiler.CompilerError
        Dim lnat As Integer

        If errors IsNot Nothing Then errors.Clear()

        If (Not ShowSimpleErrors) Then
            lcErrorMsg = loCompiled.Errors.Count.ToString & " Errors:"
        End If

        For lnat = 0 To loCompiled.Errors.Count - 1
            loError = loCompiled.Errors(lnat)
            Dim errEntry As String
            If ShowSimpleErrors Then
                errEntry = loError.ErrorText
                lcErrorMsg = lcErrorMsg & errEntry & vbCrLf
            Else
                errEntry = "Line: " & loError.Line.ToString & " - " & loError.ErrorText
                lcErrorMsg = lcErrorMsg & vbCrLf & errEntry
            End If
            If (errors IsNot Nothing) Then errors.Add(errEntry)
        Next

        lcErrorMsg = lcErrorMsg.Trim

        If errors Is Nothing Then
            Throw New Exception(lcErrorMsg)
        End If
    End Sub

    ''' <summary>
    ''' Field name for a cached value, e.g. prefix "conn__" and name "Db" give "__conn__Db"; callers
    ''' wrap it in brackets.
    ''' </summary>
    Private Function GetFunctionVarName(ByVal varPrefix As String, ByVal varName As String) As String
        Return "__" & varPrefix & varName
    End Function
    ''' <summary>
    ''' Emits the private cache field into sb and its refresh line into sbColReset, then returns the
    ''' getter name "[get__…]", which the caller has to emit as a function. In test mode, a variable
    ''' column with a test value gets a typed literal initializer. Otherwise only string types
    ''' (String.Empty) and DT_OBJECT (Nothing) get one.
    ''' </summary>
    Private Function AddPrivateVariable(ByVal varPrefix As String, ByVal varName As String, ByVal sb As StringBuilder, ByVal sbColReset As StringBuilder, ByVal privatefldCol As ExpressionFieldInfo) As String

        Dim varNameFormatted As String = GetFunctionVarName(varPrefix, varName)
        Dim functionName As String
        functionName = "[get" & varNameFormatted & "]"


        Dim defaultValue As String = String.Empty

        If TestMode AndAlso privatefldCol.IsVariableColumn AndAlso privatefldCol.TestValue IsNot Nothing Then
            Select Case privatefldCol.ISDatatype
                Case Enums.SSISDataType.DT_STR, Enums.SSISDataType.DT_WSTR, Enums.SSISDataType.DT_TEXT, Enums.SSISDataType.DT_NTEXT
                    ' Quotes are doubled for the VB literal, so a test value He said "hi" becomes
                    ' ="He said ""hi""".
                    defaultValue = "=" & Chr(34) & Replace(privatefldCol.TestValue, Chr(34), Chr(34) & Chr(34)) & Chr(34)
                Case Enums.SSISDataType.DT_I2, Enums.SSISDataType.DT_I4, Enums.SSISDataType.DT_CY, Enums.SSISDataType.DT_DECIMAL, _
                    Enums.SSISDataType.DT_I1, Enums.SSISDataType.DT_UI1, Enums.SSISDataType.DT_UI2, Enums.SSISDataType.DT_UI4, _
                    Enums.SSISDataType.DT_I8, Enums.SSISDataType.DT_UI8, Enums.SSISDataType.DT_NUMERIC
                    defaultValue = "= " & privatefldCol.TestValue
                Case Enums.SSISDataType.DT_DATE, Enums.SSISDataType.DT_DBTIMESTAMP, Enums.SSISDataType.DT_DBTIMESTAMP2
                    ' Dates are wrapped as a #…# literal, so the test value has to be in a form
                    ' the VB compiler accepts there.
                    defaultValue = "= #" & privatefldCol.TestValue & "#"
                Case Enums.SSISDataType.DT_BOOL
                    defaultValue = "=CBool(" & privatefldCol.TestValue & ")"
                Case Else
                    defaultValue = "= " & privatefldCol.TestValue
            End Select
        Else
            If (privatefldCol.ISDatatype = Enums.SSISDataType.DT_STR) OrElse (privatefldCol.ISDatatype = Enums.SSISDataType.DT_WSTR) OrElse (privatefldCol.ISDatatype = Enums.SSISDataType.DT_TEXT) OrElse (privatefldCol.ISDatatype = Enums.SSISDataType.DT_NTEXT) Then
                defaultValue = "=String.Empty"
            ElseIf (privatefldCol.ISDatatype = Enums.SSISDataType.DT_OBJECT) Then
                defaultValue = "=Nothing"
            End If
        End If

        ' The refresh line is left out only for the variable column under test in test mode that
        ' has a test value, so that its literal initializer is kept.
        If Not TestMode OrElse Not privatefldCol.IsVariableColumn OrElse privatefldCol.TestValue Is Nothing OrElse Not privatefldCol.Equals(Me.currentTestField) Then
            ' Connection caches call GetConnectionByName directly with the unmodified name, so no
            ' getter function is emitted for them.
            If privatefldCol.IsConnection Then
                sbColReset.AppendLine("   " & "[" & varNameFormatted & "]" & " = GetConnectionByName(""" & privatefldCol.Name & """)")
            ElseIf TestMode OrElse IsDataFlowExpression Then
                ' Getters are called with rowChanged False because these lines run inside
                ' OnRowChange or an init routine; True would make a data-flow getter call
                ' OnRowChange again.
                sbColReset.AppendLine("   " & "[" & varNameFormatted & "]" & " = " & functionName & "(arrVars,buffer,false)")
            Else
                sbColReset.AppendLine("   " & "[" & varNameFormatted & "]" & " = " & functionName & "()")
            End If
        End If

        sb.AppendLine("  Private " & "[" & varNameFormatted & "] As Object" & defaultValue)

        Return functionName
    End Function

    ''' <summary>
    ''' Writes one public function that returns the expression. In data flow it first calls
    ''' OnRowChange when rowChanged is True, so cached values are refreshed before use. In test task
    ''' mode, a counter makes the first call run TaskInit once.
    ''' </summary>
    Private Sub AddExpressionFunction(ByVal sbCode As StringBuilder, ByVal exptWithPlaceholders As String, ByVal funName As String, ByVal signature As String, ByVal exptFld As ExpressionFieldInfo)

        sbCode.AppendLine("  Public Function " & funName & signature)
        If (Me.IsDataFlowExpression) Then
            sbCode.AppendLine("   If rowChanged Then")
            sbCode.AppendLine("     OnRowChange(arrVars,buffer)")
            sbCode.AppendLine("   End If")
        ElseIf Me.TestMode Then
            sbCode.AppendLine("   If __taskExecCount=0 Then")
            sbCode.AppendLine("    __taskExecCount =__taskExecCount + 1")
            sbCode.AppendLine("     TaskInit(arrVars,buffer,rowChanged)")
            sbCode.AppendLine("   End If")
        End If

        ' In test mode, a variable column other than the one under test returns its cached field
        ' "[__Name]" instead of its expression; this matches the field AddPrivateVariable created
        ' from NameWithoutInvalidChars.
        If Me.TestMode AndAlso exptFld IsNot Nothing AndAlso exptFld.IsVariableColumn AndAlso Not exptFld.Equals(Me.currentTestField) Then
            sbCode.AppendLine("   Return ([" & GetFunctionVarName("", exptFld.NameWithoutInvalidChars) & "])")
        Else
            ' Aggregation placeholders are numbered here, so the order in which expressions are
            ' emitted decides each aggregation's cache slot.
            If Me.SupportAggregation Then
                exptWithPlaceholders = ReplaceAggrPlaceHolder(exptWithPlaceholders)
            End If
            sbCode.AppendLine("   Return (" & exptWithPlaceholders & ")")
        End If

        sbCode.AppendLine("  End Function")
    End Sub
    ''' <summary>
    ''' Replaces placeholders one at a time from the left, using a running index kept across all
    ''' expressions in one generation. With _curAggrIdx at 2 and two placeholders, they become 2 and
    ''' 3, and the index ends at 4.
    ''' </summary>
    Private Function ReplaceAggrPlaceHolder(ByVal expr As String) As String
        If expr.Contains("___aggrfun___") Then
            While expr.Contains("___aggrfun___")
                expr = Replace(expr, "___aggrfun___", CStr(Me._curAggrIdx), 1, 1)
                _curAggrIdx += 1
            End While
        End If
        Return expr
    End Function
    ''' <summary>
    ''' Must be emitted after every expression so _curAggrIdx is final. The generated OnGroupChange
    ''' resets the per-group row count, then increments and returns the group count. It clears cache
    ''' slots 0 through _curAggrIdx inclusive, e.g. five slots when four placeholders were numbered
    ''' 0 to 3.
    ''' </summary>
    Private Sub AddGroupChangeFunction(ByVal sb As StringBuilder, ByVal bTestMode As Boolean)
        Dim signature As String = AsmGen.GetFunctionSignature(bTestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.NoArgs)
        sb.AppendLine("  Public Function OnGroupChange" & signature)
        sb.AppendLine("     __rowCountForGrp = 0")
        sb.AppendLine("     __grpCount = __grpCount + 1")
        For i As Int32 = 0 To Me._curAggrIdx
            sb.AppendLine("     __aggrcache(" & i & ") = Nothing")
            sb.AppendLine("     __aggrcache2(" & i & ") = Nothing")
        Next
        sb.AppendLine("     Return __grpCount")
        sb.AppendLine("  End Function")
    End Sub

    ''' <summary>
    ''' The generated OnTaskInit calls TaskInit with the test arguments in test mode, or with none
    ''' otherwise, matching the TaskInit signature AddFunctions_Common writes; it then returns
    ''' Nothing.
    ''' </summary>
    Private Sub AddTaskInitFunction(ByVal sb As StringBuilder, ByVal bTestMode As Boolean, ByVal sbVarColReset As StringBuilder, ByVal signature As String)
        sb.AppendLine("  Public Function OnTaskInit" & signature)
        If TestMode Then
            sb.AppendLine("         TaskInit(arrVars,buffer,rowChanged)")
        Else
            sb.AppendLine("         TaskInit()")
        End If

        sb.AppendLine("         Return Nothing")
        sb.AppendLine("  End Function")
    End Sub
    ''' <summary>
    ''' The generated OnRowChange counts rows, and rows per group with aggregation, and keeps the
    ''' buffer in __buffer for GetData. It runs TransformInit once on the first row, which also
    ''' starts group 1, then runs the per-row refresh lines from sbVarColReset.
    ''' </summary>
    Private Sub AddRowChangeFunction(ByVal sb As StringBuilder, ByVal bTestMode As Boolean, ByVal sbVarColReset As StringBuilder)
        Dim signature As String = AsmGen.GetFunctionSignature(bTestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.DataFlow2Args)
        sb.AppendLine("  Private Sub OnRowChange" & signature)
        sb.AppendLine("     __rowCount = __rowCount + 1")
        If (Me.SupportAggregation) Then
            sb.AppendLine("     __rowCountForGrp = __rowCountForGrp + 1")
        End If
        sb.AppendLine("     __buffer = buffer")
        sb.AppendLine("     If __rowCount = 1 Then")
        If Me.SupportAggregation Then
            sb.AppendLine("         __grpCount = __grpCount + 1")
        End If
        sb.AppendLine("         TransformInit(arrVars,buffer)")
        sb.AppendLine("     End If")
        sb.AppendLine(sbVarColReset.ToString)
        sb.AppendLine("  End Sub")
    End Sub
    ''' <summary>
    ''' Declares the shared fields of the generated class. In test mode or task mode the SSIS
    ''' objects are typed Object and used late-bound. The runtime data-flow build uses the real
    ''' pipeline types, with the XX aliases coming from the version-specific imports in
    ''' GetSourceCode.
    ''' </summary>
    Private Sub AddDeclare_Global(ByVal sb As StringBuilder, ByVal bTestMode As Boolean)
        If Me.TestMode AndAlso Not Me.IsDataFlowExpression Then
            sb.AppendLine("  Private __taskExecCount As Int64")
        End If
        sb.AppendLine("  Private __rowCount As Int64")
        If SupportAggregation Then
            sb.AppendLine("  Private __rowCountForGrp As Int64")
            sb.AppendLine("  Private __grpCount As Int64")
        End If

        If bTestMode OrElse (Not Me.IsDataFlowExpression) Then
            sb.AppendLine("  Private Vars As Object")
            sb.AppendLine("  Private MetaData As Object")
            sb.AppendLine("  Private ExprTrans As Object")
            sb.AppendLine("  Private Connections As Object")
            sb.AppendLine("  Private __buffer As Object")
        Else
            sb.AppendLine("  Private Connections As Microsoft.SqlServer.Dts.Runtime.Connections")
            If Me.IsDataFlowExpression Then
                sb.AppendLine("  Private Vars As IDTSVariableDispenserXX")
            Else
                sb.AppendLine("  Private Vars As Microsoft.SqlServer.Dts.Runtime.VariableDispenser")
            End If
            sb.AppendLine("  Private MetaData As IDTSComponentMetaDataXX")
            sb.AppendLine("  Private ExprTrans As Microsoft.SqlServer.Dts.Pipeline.PipelineComponent")
            sb.AppendLine("  Private __buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer")
        End If

        If bTestMode OrElse (Not Me.IsDataFlowExpression) Then
            ' Test buffers are object arrays, so a column is read by direct index.
            sb.AppendLine("  Private Function GetData(i As Int32) As Object")
            sb.AppendLine("     Return __buffer(i)")
            sb.AppendLine("  End Function")
        Else
            ' Runtime GetData returns Nothing for a null cell and otherwise calls the typed
            ' PipelineBuffer getter for the column's data type. Text and image blobs are read in
            ' full, and unlisted types fall back to the default indexer.
            sb.AppendLine("        Private Function GetData(ByVal colBufferIndex As Integer) As Object")
            sb.AppendLine("            If __buffer.IsNull(colBufferIndex) Then")
            sb.AppendLine("                Return Nothing")
            sb.AppendLine("            End If")
            sb.AppendLine("            Dim dt As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = __buffer.GetColumnInfo(colBufferIndex).DataType")
            sb.AppendLine("            Select Case dt")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_STR, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR")
            sb.AppendLine("                    Return __buffer.GetString(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I4")
            sb.AppendLine("                    Return __buffer.GetInt32(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP")
            sb.AppendLine("                    Return __buffer.GetDateTime(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DECIMAL, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NUMERIC, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_CY")
            sb.AppendLine("                    Return __buffer.GetDecimal(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I8")
            sb.AppendLine("                    Return __buffer.GetInt64(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I1")
            sb.AppendLine("                    Return __buffer.GetSByte(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_I2")
            sb.AppendLine("                    Return __buffer.GetInt16(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BOOL")
            sb.AppendLine("                    Return __buffer.GetBoolean(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE")
            sb.AppendLine("                    Return __buffer.GetDateTime(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_BYTES")
            sb.AppendLine("                    Return __buffer.GetBytes(colBufferIndex)")
            sb.AppendLine("")
            sb.AppendLine("            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE")
            sb.AppendLine("                Return __buffer.GetDate(colBufferIndex)")
            sb.AppendLine("            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME")
            sb.AppendLine("                Return __buffer.GetTime(colBufferIndex)")
            sb.AppendLine("            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIME2")
            sb.AppendLine("                Return __buffer.GetTime(colBufferIndex)")
            sb.AppendLine("            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP2")
            sb.AppendLine("                Return __buffer.GetDateTime(colBufferIndex)")
            sb.AppendLine("            Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMPOFFSET")
            sb.AppendLine("                Return __buffer.GetDateTimeOffset(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_FILETIME")
            sb.AppendLine("                    Return __buffer.GetDateTime(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_GUID")
            sb.AppendLine("                    Return __buffer.GetGuid(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_IMAGE, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_NTEXT")
            sb.AppendLine("                    Return __buffer.GetBlobData(colBufferIndex, 0, CInt(__buffer.GetBlobLength(colBufferIndex)))")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R4")
            sb.AppendLine("                    Return __buffer.GetSingle(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_R8")
            sb.AppendLine("                    Return __buffer.GetDouble(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_TEXT")
            sb.AppendLine("                    Return __buffer.GetBlobData(colBufferIndex, 0, CInt(__buffer.GetBlobLength(colBufferIndex)))")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI1")
            sb.AppendLine("                    Return __buffer.GetByte(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI2")
            sb.AppendLine("                    Return __buffer.GetUInt16(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI4")
            sb.AppendLine("                    Return __buffer.GetUInt32(colBufferIndex)")
            sb.AppendLine("                Case Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_UI8")
            sb.AppendLine("                    Return __buffer.GetUInt64(colBufferIndex)")
            sb.AppendLine("                Case Else")
            sb.AppendLine("                    Return __buffer(colBufferIndex)")
            sb.AppendLine("            End Select")
            sb.AppendLine("        End Function")
            sb.AppendLine("")
        End If
    End Sub
    ''' <summary>
    ''' SetMeta and SetVariablesAndConns are the entry points the host invokes by the Function_
    ''' constants. The init routine is named TransformInit in data flow and TaskInit otherwise,
    ''' matching what OnRowChange, OnTaskInit and the test-mode counter call. Its body is sbReset,
    ''' which holds the variable and connection refresh lines, so those caches are filled at init
    ''' rather than per row.
    ''' </summary>
    Private Sub AddFunctions_Common(ByVal sb As StringBuilder, ByVal bTestMode As Boolean, ByVal sbReset As StringBuilder)

        sb.AppendLine("  Public Sub SetMeta(meta As Object,trn As Object)")
        sb.AppendLine("     MetaData = meta")
        sb.AppendLine("     ExprTrans = trn")
        If (Not bTestMode) Then
            If IsDataFlowExpression Then
                ' At runtime in data flow, the variable dispenser comes from the pipeline
                ' component passed as trn.
                sb.AppendLine("     Vars = ExprTrans.VariableDispenser")
            End If
        End If
        sb.AppendLine("  End Sub")
        sb.AppendLine("  Public Sub SetVariablesAndConns(varsDisp As Object,conns As Object)")
        sb.AppendLine("     Vars = varsDisp")
        sb.AppendLine("     Connections = conns")
        sb.AppendLine("  End Sub")
        Dim signature As String

        If IsDataFlowExpression Then
            signature = GetFunctionSignature(bTestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.DataFlow2Args)
            sb.AppendLine("  Private Sub TransformInit" & signature)
        Else
            If TestMode Then
                signature = GetFunctionSignature(bTestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.Test3ArgsNoReturn)
                sb.AppendLine("  Private Sub TaskInit" & signature)
            Else
                sb.AppendLine("  Private Sub TaskInit()")
            End If

        End If
        sb.AppendLine(sbReset.ToString)
        sb.AppendLine("  End Sub")
        If (Not bTestMode) Then
            ' GetConnectionByName returns Nothing when nothing matches. Runtime data flow scans
            ' the component's runtime connections and compares each Name, wrapping each manager
            ' with ToConnectionManager for SQL2005 or GetWrapper otherwise. Other modes index the
            ' Connections collection set by SetVariablesAndConns.
            sb.AppendLine("  Private Function GetConnectionByName(connMgrName As String) As Microsoft.SqlServer.Dts.Runtime.ConnectionManager")
        Else
            sb.AppendLine("  Private Function GetConnectionByName(connMgrName As String) As Object")
        End If

        If (Not bTestMode) Then
            If Me.IsDataFlowExpression Then
                sb.AppendLine("     If MetaData Is Nothing Then")
                sb.AppendLine("         Return Nothing")
                sb.AppendLine("     End If")
                sb.AppendLine("     For Each runtimeconn As IDTSRuntimeConnectionXX In MetaData.RuntimeConnectionCollection")
                If mSqlVersion = Enums.enumSQLVersion.SQL2005 Then
                    sb.AppendLine("         Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.ToConnectionManager(runtimeconn.ConnectionManager)")
                Else
                    sb.AppendLine("         Dim cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetWrapper(runtimeconn.ConnectionManager)")
                End If

                sb.AppendLine("         If cm.Name = connMgrName Then")
                sb.AppendLine("             Return cm")
                sb.AppendLine("         End If")
                sb.AppendLine("     Next")
                sb.AppendLine("     Return Nothing")
            Else
                sb.AppendLine("     If Connections IsNot Nothing Then")
                sb.AppendLine("             Return Connections(connMgrName)")
                sb.AppendLine("     End If")
                sb.AppendLine("     Return Nothing")
            End If
        Else
            sb.AppendLine("     If Connections IsNot Nothing Then")
            sb.AppendLine("             Return Connections(connMgrName)")
            sb.AppendLine("     End If")
            sb.AppendLine("     Return Nothing")
        End If
        sb.AppendLine("  End Function")
    End Sub
    ''' <summary>
    ''' In test mode SetVariable only returns the value and writes nothing. At runtime the
    ''' two-argument form locks the variable for write and converts the value to the current value's
    ''' type with Convert.ChangeType, so "42" written to an Int32 variable becomes 42. It keeps the
    ''' raw value when conversion fails and unlocks in Finally; the conditional form writes only
    ''' when condition is True. Both return the original value so calls can sit inside an
    ''' expression.
    ''' </summary>
    Private Sub AddFunctions_SetVariable(ByVal sb As StringBuilder, ByVal bTestMode As Boolean)
        If bTestMode Then
            sb.AppendLine("  Private Function SetVariable(varName As String, value as Object) As Object")
            sb.AppendLine("     Return value")
            sb.AppendLine("  End Function")

            sb.AppendLine("  Private Function SetVariable(varName As String, value as Object,condition As Boolean) As Object")
            sb.AppendLine("     Return value")
            sb.AppendLine("  End Function")
        Else
            sb.AppendLine("  Private Function SetVariable(ByVal varName As String, ByVal value As Object,condition As Boolean) As Object")
            sb.AppendLine("     IF condition Then SetVariable(varName,value)")
            sb.AppendLine("     Return value")
            sb.AppendLine("  End Function")
            sb.AppendLine("    Private Function SetVariable(ByVal varName As String, ByVal value As Object) As Object")
            If Me.IsDataFlowExpression Then
                sb.AppendLine("        Dim variables As IDTSVariablesXX = Nothing")
            Else
                sb.AppendLine("        Dim variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing")
            End If
            sb.AppendLine("        Try")
            sb.AppendLine("            Vars.LockOneForWrite(varName, variables)")
            sb.AppendLine("            Dim valueConverted As Object=value")
            sb.AppendLine("            Try")
            sb.AppendLine("                If value IsNot Nothing Then")
            sb.AppendLine("                    valueConverted = Convert.ChangeType(value, variables(0).Value.GetType)")
            sb.AppendLine("                End If")
            sb.AppendLine("            Catch ex As Exception")
            sb.AppendLine("                valueConverted = value")
            sb.AppendLine("            End Try")
            sb.AppendLine("")
            sb.AppendLine("            variables(0).Value = valueConverted")
            sb.AppendLine("        Finally")
            sb.AppendLine("            variables.Unlock()")
            sb.AppendLine("        End Try")
            sb.AppendLine("        Return value")
            sb.AppendLine("    End Function")
        End If
    End Sub
    ''' <summary>
    ''' Outside runtime data flow the log functions only return True. In data flow they fire
    ''' information, warning or error events on MetaData under the subcomponent name
    ''' "TF-Expression", and the one-argument forms pass condition True. Returning True lets a log
    ''' call be used inside an expression.
    ''' </summary>
    Private Sub AddFunctions_Logging(ByVal sb As StringBuilder, ByVal bTestMode As Boolean)
        If bTestMode OrElse (Not Me.IsDataFlowExpression) Then
            sb.AppendLine("  Private Function LogInfo(msg As String) As Object")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogInfo(msg As String,condition as Boolean) As Object")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogWarning(msg As String) As Object")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogWarning(msg As String,condition as Boolean) As Object")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogError(msg As String) As Object")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogError(msg As String,condition as Boolean) As Object")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
        Else
            sb.AppendLine("  Private Function LogInfo(msg As String) As Object")
            sb.AppendLine("     Return LogInfo(msg,True)")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogInfo(msg As String,condition as Boolean) As Object")
            sb.AppendLine("     IF condition Then MetaData.FireInformation(0, ""TF-Expression"", msg, """", 0,False)")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")


            sb.AppendLine("  Private Function LogWarning(msg As String) As Object")
            sb.AppendLine("     Return LogWarning(msg,True)")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogWarning(msg As String,condition as Boolean) As Object")
            sb.AppendLine("     IF condition Then MetaData.FireWarning(0, ""TF-Expression"", msg, """", 0)")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")

            sb.AppendLine("  Private Function LogError(msg As String) As Object")
            sb.AppendLine("     Return LogError(msg,True)")
            sb.AppendLine("  End Function")
            sb.AppendLine("  Private Function LogError(msg As String,condition as Boolean) As Object")
            sb.AppendLine("     IF condition Then MetaData.FireError(0, ""TF-Expression"", msg, """", 0,False)")
            sb.AppendLine("     Return True")
            sb.AppendLine("  End Function")
        End If

    End Sub
    ''' <summary>
    ''' Emits the shared members after the expression functions; VB resolves members regardless of
    ''' order, so this sequence only sets their layout in the source.
    ''' </summary>
    Private Sub AddAsmFunctions(ByVal sb As StringBuilder, ByVal bTestMode As Boolean, ByVal sbReset As StringBuilder)
        AddDeclare_Global(sb, bTestMode)
        AddFunctions_Common(sb, bTestMode, sbReset)
        AddFunctions_Logging(sb, bTestMode)
        AddFunctions_ReadVariable(sb, bTestMode)
        AddFunctions_SetVariable(sb, bTestMode)
    End Sub
    ''' <summary>
    ''' Test and data-flow builds read variables from the arrVars hashtable passed to each call,
    ''' keyed by normalised name as GetTestParameters fills it. Runtime task builds lock the
    ''' variable for read on every call and unlock in Finally.
    ''' </summary>
    Private Sub AddFunctions_ReadVariable(ByVal sb As StringBuilder, ByVal bTestMode As Boolean)
        If bTestMode OrElse Me.IsDataFlowExpression Then
            sb.AppendLine("  Private Function ReadVariableCached(varName As String, arrVars as Hashtable) As Object")
            sb.AppendLine("     Return arrVars(varName)")
            sb.AppendLine("  End Function")
        Else
            sb.AppendLine("    Private Function ReadVariable(ByVal varName As String) As Object")
            sb.AppendLine("        Dim variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing")
            sb.AppendLine("        Try")
            sb.AppendLine("            Vars.LockOneForRead(varName, variables)")
            sb.AppendLine("            Return variables(0).Value")
            sb.AppendLine("        Finally")
            sb.AppendLine("            variables.Unlock()")
            sb.AppendLine("        End Try")
            sb.AppendLine("        Return Nothing")
            sb.AppendLine("    End Function")
        End If
    End Sub
    ''' <summary>
    ''' Adds one cache field per connection, with its refresh line in sbReset; names are compared
    ''' lower-cased across all expressions through addedConns.
    ''' </summary>
    Private Sub AddConnectionValueCacheFunctions(ByVal sb As StringBuilder, ByVal sbReset As StringBuilder, ByVal addedConns As Hashtable, ByVal outcol As ExpressionFieldInfo, ByVal signature As String)

        For Each connIdentifierCol As ExpressionFieldInfo In outcol.UsedConnections
            Dim connName = connIdentifierCol.Name.ToLower
            If Not addedConns.ContainsKey(connName) Then
                AddPrivateVariable("conn__", connIdentifierCol.NameWithoutInvalidChars, sb, sbReset, connIdentifierCol)
                addedConns.Add(connName, connIdentifierCol)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds a cache field and getter once per variable name, compared lower-cased and shared across
    ''' expressions through addedVars. Field names drop "::" and "$" from the normalised name. For
    ''' example, "User::Count" gives field [__UserCount] and getter [get__UserCount], which in test
    ''' or data-flow mode returns ReadVariableCached("User::Count", arrVars).
    ''' </summary>
    Private Sub AddVariableValueCacheFunctions(ByVal sbCode As StringBuilder, ByVal sbISVarReset As StringBuilder, ByVal addedVars As Hashtable, ByVal outcol As ExpressionFieldInfo, ByVal signature As String)
        For Each varIdentfierCol As ExpressionFieldInfo In outcol.UsedVariables
            Dim colName = varIdentfierCol.Name.ToLower
            If Not addedVars.ContainsKey(colName) Then

                Dim functionName = AddPrivateVariable("", varIdentfierCol.NameNormalizedForISVariable.Replace("::", "").Replace("$", ""), sbCode,
                                                      sbISVarReset, varIdentfierCol)

                Dim expr As String
                If Me.TestMode OrElse Me.IsDataFlowExpression Then
                    expr = "ReadVariableCached(" & Chr(34) & varIdentfierCol.NameNormalizedForISVariable &
                           Chr(34) & ", arrVars)"
                Else
                    expr = "ReadVariable(" & Chr(34) & varIdentfierCol.NameNormalizedForISVariable & Chr(34) & ")"
                End If
                ' exptFld is Nothing, so the getter returns the read expression rather than taking
                ' the cached-field shortcut.
                AddExpressionFunction(sbCode, expr, functionName, signature, Nothing)
                addedVars.Add(colName, varIdentfierCol)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Emits all members of the generated class in one pass. Per-run state (hashAddedPorts,
    ''' _curAggrIdx) is reset first, so regenerating starts clean. Data-flow and test builds use the
    ''' three-argument signature, and runtime task builds the no-argument one. Routines that depend
    ''' on collected state, such as refresh lines and the aggregation count, are written after the
    ''' loop.
    ''' </summary>
    Private Sub GetSourceCode_Methods(ByVal sb As StringBuilder, ByVal bTestMode As Boolean)
        hashAddedPorts.Clear()
        Me._curAggrIdx = 0
        Dim memberCount As Int32 = 0
        Dim sbReset As New StringBuilder
        Dim sbVariableReset As New StringBuilder
        Dim sbISVarReset As New StringBuilder
        Dim addedFuns As New Hashtable
        Dim addedVars As New Hashtable
        Dim addedConns As New Hashtable

        Dim signature As String
        If Me.IsDataFlowExpression OrElse bTestMode Then

            signature = GetFunctionSignature(bTestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.DataFlow3Args)
        Else
            signature = GetFunctionSignature(bTestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.NoArgs)
        End If

        For Each outcol As ExpressionFieldInfo In OutExpColList
            If (Not hashAddedPorts.ContainsKey(outcol.Name.ToLower)) Then
                Dim calculatedExpr As String = outcol.ExpressionWithBufferIndex
                ' An expression ending in a line feed is trimmed and given exactly one CRLF;
                ' AddCustomFunction relies on this ending to strip a trailing "_" continuation.
                If calculatedExpr.EndsWith(vbLf) Then
                    calculatedExpr = calculatedExpr.Trim & vbCrLf
                End If

                AddVariableValueCacheFunctions(sb, sbISVarReset, addedVars, outcol, signature)
                AddConnectionValueCacheFunctions(sb, sbISVarReset, addedConns, outcol, signature)

                Dim outColFunName As String
                ' Variable columns become a cache field plus getter; other columns use their entry
                ' point, and Hashtable.Add throws if two outputs share one entry-point name.
                If outcol.IsVariableColumn Then
                    outColFunName = AddPrivateVariable("", outcol.NameWithoutInvalidChars, sb, sbReset, outcol)
                Else
                    outColFunName = outcol.FunctionEntryPoint
                    addedFuns.Add(outColFunName.ToLower, Nothing)
                End If
                ' Expressions containing IIF or TRYEVAL calls are split into helper methods; plain
                ' ones become a single function.
                If outcol.CustomFunctionFound Then
                    AddCustomFunction(sb, calculatedExpr, outColFunName, signature, outcol)
                Else
                    AddExpressionFunction(sb, calculatedExpr, outColFunName, signature, outcol)
                End If
                memberCount = memberCount + 1
                hashAddedPorts.Add(outcol.Name.ToLower, outcol)
            End If
        Next
        ' Written after the loop so the refresh builders hold every line collected above.
        If (Me.IsDataFlowExpression) Then
            AddRowChangeFunction(sb, bTestMode, sbReset)
        Else
            AddTaskInitFunction(sb, bTestMode, sbReset, signature)
        End If

        If SupportAggregation Then AddGroupChangeFunction(sb, bTestMode)
        AddAsmFunctions(sb, bTestMode, sbISVarReset)

        ' CodeGenerator receives the final aggregation count, adds the shared helpers, then adds
        ' one implementation per function name the expressions use.
        Dim cd As CodeGenerator = CodeGenerator.CreateInstance(CType(SourceCodeLanguage, Enums.enumExpressionLanguage), Me.DefaultDateFormat, Me.IsDebugMode, IsDataFlowExpression, TestMode, SupportAggregation, _curAggrIdx)
        cd.Add_CommonFunctions(sb)
        Dim funcIterator As IDictionaryEnumerator = _addedFunctions.GetEnumerator
        While funcIterator.MoveNext
            Dim entry As DictionaryEntry = CType(funcIterator.Current, DictionaryEntry)
            cd.AddFunction(CStr(entry.Key), sb)
        End While
    End Sub
    ''' <summary>
    ''' Must run before generation and before AddAssemblyReferences, since both read the cache;
    ''' GetSourceCode calls it first.
    ''' </summary>
    Public Sub InitFunctionCache()
        Me._addedFunctions = New Hashtable
        For Each tkn As Token In Me.FunList
            Dim funname As String = CodeGenerator.NormalizeFunName(tkn.RawString).ToUpper
            If (Not _addedFunctions.ContainsKey(funname)) Then _addedFunctions.Add(funname, funname)
        Next
    End Sub
    ''' <summary>
    ''' True when a used column is a variable column whose name differs, ignoring case, from the
    ''' port's own name, so a port that refers only to itself counts as no usage.
    ''' </summary>
    Public Function HasVariableUsage(ByVal port As ExpressionFieldInfo) As Boolean
        For Each c As ExpressionFieldInfo In port.UsedColumns
            If c.IsVariableColumn Then
                If (Not c.IsVariableColumn) OrElse c.Name.ToLower <> port.Name.ToLower Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Test builds take the buffer as an object array, runtime builds as a PipelineBuffer. For
    ''' example, VB test mode with DataFlow3Args gives "(ByRef arrVars As Hashtable,ByRef buffer As
    ''' Object(),rowChanged As Boolean) As Object".
    ''' </summary>
    Public Shared Function GetFunctionSignature(ByVal bTestMode As Boolean, ByVal lang As Enums.enumExpressionLanguage, ByVal styleID As Integer) As String
        Dim bufferDataTypeName As String = "Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer"
        If bTestMode Then
            If (lang = Enums.enumExpressionLanguage.CSharp) Then
                bufferDataTypeName = "object[]"
            Else
                bufferDataTypeName = "Object()"
            End If
        End If
        If (styleID = enumStyleID.DataFlow3Args) Then
            Return String.Format("(ByRef arrVars As Hashtable,ByRef buffer As {0},rowChanged As Boolean) As Object", bufferDataTypeName)
        ElseIf (styleID = enumStyleID.Test2Args) Then
            Return String.Format("(ByRef arrVars As Hashtable,ByRef buffer As {0}) As Object", bufferDataTypeName)
        ElseIf (styleID = enumStyleID.Test1ArgsNoReturn) Then
            Return "(ByVal arrVars As Hashtable)"
        ElseIf (styleID = enumStyleID.Test3ArgsNoReturn) Then
            Return String.Format("(ByVal arrVars As Hashtable,ByRef buffer As {0},rowChanged As Boolean)", bufferDataTypeName)
        ElseIf (styleID = enumStyleID.NoArgs) Then
            Return "() As Object"
        Else
            Return String.Format("(ByRef arrVars As Hashtable,ByRef buffer As {0})", bufferDataTypeName)
        End If
    End Function

    ''' <summary>
    ''' InitFunctionCache comes first because IsDataReferenceNeeded below reads the cache.
    ''' </summary>
    Private Function GetSourceCode(ByVal bTestMode As Boolean) As String
        Dim sb As New StringBuilder
        InitFunctionCache()


        If (SourceCodeLanguage = Enums.enumLanguage.CSharp) Then
            sb.AppendLine("using System;")
            sb.AppendLine("using Microsoft.VisualBasic;")
            sb.AppendLine("")
            sb.AppendLine("namespace " & DynamicNameSpace & " {")
            sb.AppendLine("public class " & Me.DynamicClass & " {")

            GetSourceCode_Methods(sb, bTestMode)
            sb.AppendLine(" } ")
            sb.AppendLine("}")

        Else
            Dim assemblyVersion As String
            ' Aliases such as IDTSVariablesXX bind to version-suffixed wrapper interfaces: "90"
            ' for SQL2005 and "100" otherwise. The rest of the generated code can then name them
            ' without a version.
            If mSqlVersion = Enums.enumSQLVersion.SQL2005 Then
                assemblyVersion = "90"
            Else
                assemblyVersion = "100"
            End If
            sb.AppendLine("Imports IDTSVariablesXX = Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables" & assemblyVersion)
            sb.AppendLine("Imports IDTSVariableDispenserXX = Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariableDispenser" & assemblyVersion)
            If Me.IsDataFlowExpression Then
                sb.AppendLine("Imports IDTSComponentMetaDataXX = Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData" & assemblyVersion)
                sb.AppendLine("Imports IDTSRuntimeConnectionXX = Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSRuntimeConnection" & assemblyVersion)
                sb.AppendLine("Imports IDTSRuntimeConnectionCollectionXX = Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSRuntimeConnectionCollection" & assemblyVersion)
            End If

            sb.AppendLine("Imports ZENMEFEN.ExpressionEngine.EngineHelper")
            sb.AppendLine("Imports System")
            ' Imports System.Data under the same condition that makes AddAssemblyReferences add
            ' the System.Data reference.
            If (IsDataReferenceNeeded()) Then
                sb.AppendLine("Imports System.Data")
            End If
            sb.AppendLine("Imports System.IO.File")
            sb.AppendLine("Imports System.IO.Path")
            sb.AppendLine("Imports System.Collections")
            sb.AppendLine("Imports Microsoft.VisualBasic")

            sb.AppendLine("")
            sb.AppendLine("Namespace " & Me.DynamicNameSpace)
            sb.AppendLine(" Public Class " & Me.DynamicClass)
            ' Inserted right after the class line because VB requires Implements to come before
            ' all other members.
            sb.AppendLine(GetIDisposeCode())
            GetSourceCode_Methods(sb, bTestMode)
            sb.AppendLine(" End Class")
            sb.AppendLine("End NameSpace")
        End If

        Return sb.ToString
    End Function
    ''' <summary>
    ''' Generated dispose pattern. Its CleanUpResources disposes each non-null StreamWriter in
    ''' __fileWriters and is the method Function_CleanupResources invokes by name.
    ''' </summary>
    Public Function GetIDisposeCode() As String
        Dim sb As New StringBuilder
        sb.AppendLine("        Implements IDisposable")
        sb.AppendLine("")
        sb.AppendLine("#Region ""IDisposable Support""")
        sb.AppendLine("        Private disposedValue As Boolean ' To detect redundant calls")
        sb.AppendLine("        Protected Overridable Sub Dispose(ByVal disposing As Boolean)")
        sb.AppendLine("            If Not Me.disposedValue Then")
        sb.AppendLine("                If disposing Then")
        sb.AppendLine("                    ' TODO: dispose managed state (managed objects).")
        sb.AppendLine("                    CleanUpResources()")
        sb.AppendLine("                End If")
        sb.AppendLine("")
        sb.AppendLine("                ' TODO: free unmanaged resources (unmanaged objects) and override Finalize() below.")
        sb.AppendLine("                ' TODO: set large fields to null.")
        sb.AppendLine("            End If")
        sb.AppendLine("            Me.disposedValue = True")
        sb.AppendLine("        End Sub")
        sb.AppendLine("")
        sb.AppendLine("        Public Sub Dispose() Implements IDisposable.Dispose")
        sb.AppendLine("            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.")
        sb.AppendLine("            Dispose(True)")
        sb.AppendLine("            GC.SuppressFinalize(Me)")
        sb.AppendLine("        End Sub")
        sb.AppendLine("#End Region")
        sb.AppendLine("")
        sb.AppendLine("        Public Function CleanUpResources() As Boolean")
        sb.AppendLine("            If __fileWriters IsNot Nothing Then")
        sb.AppendLine("                For Each outfile  As System.IO.StreamWriter In __fileWriters.Values")
        sb.AppendLine("                    If outfile IsNot Nothing Then")
        sb.AppendLine("                        outfile.Dispose()")
        sb.AppendLine("                    End If")
        sb.AppendLine("                Next")
        sb.AppendLine("            End If")
        sb.AppendLine("            Return True")
        sb.AppendLine("        End Function")
        sb.AppendLine("")
        Return sb.ToString
    End Function
    Public Function GetAssemblyPath(ByVal desiredName As String) As String
        Dim asmList As Reflection.Assembly() = AppDomain.CurrentDomain.GetAssemblies()
        For Each item As Reflection.Assembly In asmList
            If (item.FullName.ToLower.Contains(desiredName.ToLower)) Then
                Return item.Location
            End If
        Next
        Return ""
    End Function
    Private Sub AddAssemblyReferences(ByVal compilerOptions As CompilerParameters)
        ' Add Reference for DTS Runtimes
        compilerOptions.ReferencedAssemblies.Add("System.dll")
        If (IsDataReferenceNeeded()) Then
            compilerOptions.ReferencedAssemblies.Add("System.Data.dll")
        End If

        Dim sqlVersionString As String = ""
        Dim assemblyVersion As String = ""
        If mSqlVersion = Enums.enumSQLVersion.SQL2005 Then
            sqlVersionString = "9.0.242.0"
            assemblyVersion = "90"
        ElseIf mSqlVersion = Enums.enumSQLVersion.SQL2008 Then
            sqlVersionString = "10.0.0.0"
            assemblyVersion = "100"
        ElseIf mSqlVersion = Enums.enumSQLVersion.SQL2012 Then
            sqlVersionString = "11.0.0.0"
            assemblyVersion = "110"
        ElseIf mSqlVersion = Enums.enumSQLVersion.SQL2014 Then
            sqlVersionString = "12.0.0.0"
            assemblyVersion = "120"
        ElseIf mSqlVersion = Enums.enumSQLVersion.SQL2016 Then
            sqlVersionString = "13.0.0.0"
            assemblyVersion = "130"
        End If

        AddDllReferenceWithFullPath("Microsoft.SqlServer.ManagedDTS", compilerOptions, sqlVersionString)
        AddDllReferenceWithFullPath("Microsoft.SqlServer.DTSRuntimeWrap", compilerOptions, sqlVersionString)
        ' The engine's own assembly is referenced because the generated source imports its
        ' EngineHelper module.
        AddDllReferenceWithFullPath("ZENMEFEN.ExpressionEngine", compilerOptions, "1.0.0.0")
        If IsTaskFactoryReferenceNeeded() Then
            AddDllReferenceWithFullPath("ZENMEFEN.TaskFactory" & assemblyVersion, compilerOptions, "1.0.0.0")
        End If

        ' The pipeline wrapper is referenced only for data flow, and PipelineHost only when not in
        ' test mode.
        If (Me.IsDataFlowExpression) Then
            AddDllReferenceWithFullPath("Microsoft.SQLServer.DTSPipelineWrap", compilerOptions, sqlVersionString)
            If TestMode Then
                If String.IsNullOrEmpty(GetAssemblyPath("Microsoft.SQLServer.PipelineHost")) Then
                End If
            Else
                AddDllReferenceWithFullPath("Microsoft.SQLServer.PipelineHost", compilerOptions, sqlVersionString)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Function names whose generated helpers need System.Data.
    ''' </summary>
    Private Function IsDataReferenceNeeded() As Boolean
        Return (Me._addedFunctions.ContainsKey("QUERYVALUE".ToUpper) OrElse Me._addedFunctions.ContainsKey("EXECUTESQL".ToUpper))
    End Function
    ''' <summary>
    ''' Function names whose generated helpers need the version-suffixed task assembly.
    ''' </summary>
    Private Function IsTaskFactoryReferenceNeeded() As Boolean
        Return (Me._addedFunctions.ContainsKey("LOOKUPDATA".ToUpper) OrElse Me._addedFunctions.ContainsKey("LOOKUPDATABYCOLUMN".ToUpper) OrElse Me._addedFunctions.ContainsKey("EXECUTESQL".ToUpper) OrElse Me._addedFunctions.ContainsKey("QUERYVALUE".ToUpper) OrElse Me._addedFunctions.ContainsKey("LOADREPOVALUE".ToUpper) OrElse Me._addedFunctions.ContainsKey("SAVEREPOVALUE".ToUpper))
    End Function
    ''' <summary>
    ''' Returns 0 without adding anything when no loaded assembly matches, otherwise the index that
    ''' Add returns.
    ''' </summary>
    Private Function AddDllReferenceWithFullPath(ByVal refAsmName As String, ByVal compilerOptions As CompilerParameters, ByVal STR_SQL_VERSION As String) As Int32
        Dim path As String = GetAssemblyPath(refAsmName & ", Version=" & STR_SQL_VERSION)
        If (String.IsNullOrEmpty(path)) Then Return 0
        Return compilerOptions.ReferencedAssemblies.Add(path)
    End Function

End Class
