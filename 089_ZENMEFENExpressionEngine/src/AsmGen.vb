' Compiles user expressions into a dynamic class, runs them for testing and checks the results.
' The constructor stores the output expressions, the function tokens and the date format.
' CreateAssembly must then run to fill ClassInstance, which TestExpression, CleanupResources and
' Dispose all reach through a delegate or a reflection call. TestExpression builds test arguments
' and binds a delegate to the compiled entry-point method. It calls that delegate the requested
' number of times, raising progress events, and collects exceptions into the caller's error list.
' CheckForDataTypeWarnings then compares the returned value with the target column's type and
' length.
Imports System.CodeDom.Compiler
Imports System.IO.Path

Partial Public Class AsmGen
    Implements IDisposable

    ''' <summary>
    ''' Result of the last compile; the compile helpers assign it and CompileAssembly reads it
    ''' straight after, so it reflects the most recent attempt.
    ''' </summary>
    Private compilerResult As CompilerResults
    ''' <summary>
    ''' Target SQL Server version. It defaults to SQL2008 but the constructor overwrites it. It
    ''' selects the version-suffixed imports in the generated source and which DTS assembly versions
    ''' are referenced.
    ''' </summary>
    Private mSqlVersion As Enums.enumSQLVersion = Enums.enumSQLVersion.SQL2008
    Public SourceCodeLanguage As Enums.enumLanguage = Enums.enumLanguage.VB
    Public SourceCode As String
    Public CompiledAssembly As Reflection.Assembly
    Public ClassInstance As Object
    ''' <summary>
    ''' Namespace and class written into the generated source. CompileAssembly instantiates
    ''' "TF.ExpressionTrn" by default from these same two values, so changing one side alone makes
    ''' CreateInstance find nothing.
    ''' </summary>
    Public DynamicNameSpace As String = "TF"
    Public DynamicClass As String = "ExpressionTrn"
    Public TestMode As Boolean
    Public IsDebugMode As Boolean = True
    Public ShowSimpleErrors As Boolean = True
    Public IsDataFlowExpression As Boolean = True
    Public SupportAggregation As Boolean
    Public NullTreatOption As Integer = 0
    ''' <summary>
    ''' Method names in the generated class that callers invoke by reflection; each must match the
    ''' emitted name exactly, e.g. Function_CleanupResources matches the CleanUpResources function
    ''' written by GetIDisposeCode.
    ''' </summary>
    Public Const Function_SetMeta As String = "SetMeta"
    Public Const Function_SetBuffInfo As String = "SetBuffInfo"
    Public Const Function_OnTaskInit As String = "OnTaskInit"
    Public Const Function_SetVarsAndConns As String = "SetVariablesAndConns"

    Public Const Function_CleanupResources As String = "CleanUpResources"
    Public Const Function_OnGroupChange As String = "OnGroupChange"
    ''' <summary>
    ''' Date format handed to CodeGenerator; it starts from the shared default and the constructor
    ''' replaces it only when a non-empty format is supplied.
    ''' </summary>
    Public DefaultDateFormat As String = GetDefaultExpressionEngineDateFormat()
    Private OutExpColList As List(Of ExpressionFieldInfo)
    Private FunList As List(Of Token)
    Private _privateVars As New Dictionary(Of String, String)
    Private _curAggrIdx As Integer
    ''' <summary>
    ''' Output expressions already emitted, keyed by lower-cased name; GetSourceCode_Methods clears
    ''' it each run and uses it to emit a function only once per name.
    ''' </summary>
    Private hashAddedPorts As New Dictionary(Of String, ExpressionFieldInfo)
    ''' <summary>
    ''' Upper-cased, normalised names of the functions the expressions use, rebuilt by
    ''' InitFunctionCache; it decides which helpers CodeGenerator adds and which extra assembly
    ''' references and imports are needed.
    ''' </summary>
    Private _addedFunctions As Hashtable
    'Events

    Public Sub New(ByVal pExprList As List(Of ExpressionFieldInfo), ByVal pFunList As List(Of Token), ByVal pDefaultDateFormat As String, ByVal bTestMode As Boolean, ByVal sqlVersion As Enums.enumSQLVersion)
        mSqlVersion = sqlVersion
        OutExpColList = pExprList
        FunList = pFunList
        TestMode = bTestMode
        If Not String.IsNullOrEmpty(pDefaultDateFormat) Then
            DefaultDateFormat = pDefaultDateFormat
        End If
    End Sub

    Public Shared Function GetDefaultExpressionEngineDateFormat() As String
        Return "MM/dd/yyyy hh:mm:ss.fff"
    End Function
    ''' <summary>
    ''' Asks the compiled object to release its resources through a late-bound call; it does nothing
    ''' before a successful compile, because ClassInstance is still Nothing.
    ''' </summary>
    Public Sub CleanupResources()
        If ClassInstance IsNot Nothing Then
            ClassInstance.GetType.InvokeMember(Function_CleanupResources, Reflection.BindingFlags.InvokeMethod, Nothing, ClassInstance, Nothing)
        End If
    End Sub
    Public Event OnInformation(ByVal sender As Object, ByVal e As MessageEventArgs)
    Public Event OnWarning(ByVal sender As Object, ByVal e As MessageEventArgs)
    Public Event OnError(ByVal sender As Object, ByVal e As MessageEventArgs)
    Public Event OnTestStart(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnTestProgress(ByVal sender As Object, ByVal e As ProgressEventArgs)
    Public Event OnTestComplete(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Signature styles for GetFunctionSignature, passed as integers; DataFlow2Args has no branch
    ''' of its own and gets the two-parameter form without a return type from the final Else.
    ''' </summary>
    Private Enum enumStyleID
        DataFlow3Args = 0
        Test2Args = 1   'Variables,PipelineBuffer
        DataFlow2Args = 2
        Test1ArgsNoReturn = 3
        Test3ArgsNoReturn = 4
        NoArgs = 10
    End Enum

    Public Function TestExpression(ByVal expressionInfo As ExpressionFieldInfo, ByVal errors As ArrayList, ByVal warnings As ArrayList, ByVal testArg As TestingArg) As Object
        RaiseEvent OnTestStart(Me, Nothing)

        Dim mArrVars As Hashtable = Nothing
        Dim retBuffer() As Object = Nothing
        ' _params holds {variables hashtable, column values array, True}. mArrVars is filled ByRef
        ' with the test values, while retBuffer is not assigned by GetTestParameters and stays
        ' Nothing.
        Dim _params() = GetTestParameters(expressionInfo, mArrVars, retBuffer)
        Dim retVal As Object = Nothing
        Try
            ' Entry points may be bracketed, e.g. "[Total]" becomes "Total", because
            ' CreateDelegate needs the bare method name.
            Dim methodname As String = expressionInfo.FunctionEntryPoint.Trim("[]".ToCharArray)
            ' Binding throws when no matching method exists on ClassInstance; the Catch below
            ' turns that into an entry in errors.
            Dim callee As GlobalDeclare.ExpressionTestMethodSignature = CType([Delegate].CreateDelegate(GetType(GlobalDeclare.ExpressionTestMethodSignature), Me.ClassInstance, methodname), GlobalDeclare.ExpressionTestMethodSignature)
            If (testArg Is Nothing) Then
                testArg = New TestingArg
                testArg.IterationCount = 1
            End If
            testArg.CurrentArrVars = mArrVars
            testArg.CurrentBuffer = retBuffer
            testArg.Asm = Me
            testArg.TestStart = Now
            Dim i As Long = 0
            ' After a full run i equals IterationCount, so the final progress event reports
            ' completion. For 3 iterations the calls happen at 0, 1 and 2, and i ends at 3. On
            ' cancel, i stays at the index where the loop stopped.
            For i = 0 To testArg.IterationCount - 1
                If testArg.Cancel Then Exit For
                retVal = callee(_params(0), _params(1), _params(2))
                testArg.CurrentCount = i
                RaiseEvent OnTestProgress(Me, New ProgressEventArgs(testArg.IterationCount, i))
            Next
            testArg.CurrentCount = i
            RaiseEvent OnTestProgress(Me, New ProgressEventArgs(testArg.IterationCount, i))
            testArg.TestEnd = Now
        Catch ex As Exception
            Dim err As String = ex.Message
            If (ex.InnerException IsNot Nothing) Then
                err = ex.Message & "-->" & ex.InnerException.Message
            End If
            errors.Add(err)
        End Try
        If (retVal IsNot Nothing) Then
            CheckForDataTypeWarnings(expressionInfo, retVal, warnings)
        End If

        RaiseEvent OnTestComplete(Me, Nothing)

        ' testArg can still be Nothing here when the exception came before the default was
        ' created, hence the check. Otherwise the value is trimmed by the column's rules unless
        ' the caller asked not to.
        If (testArg IsNot Nothing AndAlso testArg.DontTrimReturnValue) Then
            Return retVal
        Else
            Return expressionInfo.GetTrimmedValue(retVal, True)
        End If
    End Function
    ''' <summary>
    ''' Adds warnings, never errors. String length is checked only for data-flow expressions, and
    ''' integer ranges for every expression. The comparisons are late-bound, so a value that cannot
    ''' be compared as a number raises InvalidCastException and yields the conversion warning. For
    ''' example, DT_I2 with 40000 exceeds 32767 and produces a data-loss warning. Any other
    ''' exception message is added as a warning.
    ''' </summary>
    Private Sub CheckForDataTypeWarnings(ByVal expressionInfo As ExpressionFieldInfo, ByVal oVal As Object, ByVal warnings As ArrayList)
        Try
            If (expressionInfo.IsDataFlowExpr) Then
                If (expressionInfo.ISDatatype = Enums.SSISDataType.DT_STR) OrElse (expressionInfo.ISDatatype = Enums.SSISDataType.DT_WSTR) Then
                    If (oVal.ToString.Length > expressionInfo.Length) Then
                        warnings.Add(String.Format("Potential data loss may occur. Test value returned [{0}] characters but column allows upto [{1}] characters", oVal.ToString.Length, expressionInfo.Length))
                    End If
                End If
            End If
            If expressionInfo.ISDatatype = Enums.SSISDataType.DT_I4 Then
                If (oVal < Int32.MinValue OrElse oVal > Int32.MaxValue) Then
                    warnings.Add(String.Format("Potential data loss may occur. Test value returned [{0}] characters but column can only hold upto [{1}] characters", EngineHelper.FormatNumber(oVal, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), "(" & EngineHelper.FormatNumber(Int32.MinValue, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & " to " & EngineHelper.FormatNumber(Int32.MaxValue, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ")"))
                End If
            ElseIf expressionInfo.ISDatatype = Enums.SSISDataType.DT_I2 Then
                If (oVal < Int16.MinValue OrElse oVal > Int16.MaxValue) Then
                    warnings.Add(String.Format("Potential data loss may occur. Test value returned [{0}] characters but column can only hold upto [{1}] characters", EngineHelper.FormatNumber(oVal, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), "(" & EngineHelper.FormatNumber(Int16.MinValue, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & " to " & EngineHelper.FormatNumber(Int16.MaxValue, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault) & ")"))
                End If
            ElseIf expressionInfo.ISDatatype = Enums.SSISDataType.DT_I1 Then
                If (oVal < -128 OrElse oVal > 127) Then
                    warnings.Add(String.Format("Potential data loss may occur. Test value returned [{0}] characters but column can only hold upto [{1}] characters", EngineHelper.FormatNumber(oVal, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), "(-128 to +127)"))
                End If
            End If
        Catch ex As InvalidCastException
            warnings.Add(String.Format("Data conversion error may occur at runtime while converting output of expression from DataType={0} to DataType={1}. Make sure correct datatype/length/precision and scale selected for column [{2}]", oVal.GetType.FullName, expressionInfo.ISDatatype.ToString, expressionInfo.Name))
        Catch ex As Exception
            warnings.Add(ex.Message)
        End Try
    End Sub

    Private mDisposedValue As Boolean ' To detect redundant calls
    ''' <summary>
    ''' Runs CleanupResources only for an explicit Dispose and only the first time; the flag is set
    ''' on every call, so repeats do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If (Not Me.mDisposedValue) Then
            If (disposing) Then
                Me.CleanupResources()
            End If
        End If
        Me.mDisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
