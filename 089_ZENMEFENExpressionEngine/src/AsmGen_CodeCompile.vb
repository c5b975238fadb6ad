' Compiles the generated source into an assembly and wires the resulting object's events back to
' this class. CreateAssembly records the mode and the field under test, produces source through
' GetSourceCode and hands it to CompileAssembly. CompileAssembly picks a C# or VB provider and
' compiles in memory. It then either reports the compiler errors or instantiates the dynamic class
' and subscribes to its OnInformation, OnWarning and OnError events. The compilerResult field
' carries the outcome from the compile helper back to CompileAssembly.
Imports System.CodeDom.Compiler
Imports System.IO
Imports System.IO.Path
Imports System.Reflection

Partial Public Class AsmGen
    Private Sub CompileAssembly(ByVal srcCode As String, ByVal errors As ArrayList)
        Dim codeProvider As System.CodeDom.Compiler.CodeDomProvider
        If SourceCodeLanguage = Enums.enumLanguage.CSharp Then
            codeProvider = New Microsoft.CSharp.CSharpCodeProvider
        Else
            codeProvider = New Microsoft.VisualBasic.VBCodeProvider
        End If

        Dim compilerOptions As New CompilerParameters

        ' Compiles in memory with optimisation; the helper stores the outcome in compilerResult
        ' instead of returning it, and the next line depends on that.
        CompileAssembly_ReleaseMode(compilerOptions, srcCode, codeProvider)

        If compilerResult.Errors.HasErrors Then
            ProcessCompilerResult(srcCode, compilerResult, errors)
        Else
            Me.CompiledAssembly = compilerResult.CompiledAssembly
            ' The type name must match the namespace and class written by GetSourceCode; otherwise
            ' CreateInstance returns Nothing and the event wiring below fails.
            Me.ClassInstance = Me.CompiledAssembly.CreateInstance(String.Format("{0}.{1}", Me.DynamicNameSpace, Me.DynamicClass))
            ' The generated class must declare these events with a delegate that fits the
            ' one-String handlers below, otherwise CreateDelegate throws.
            AddDynamicEventHandler(ClassInstance, "OnInformation", "ClassInstance_OnInformation")
            AddDynamicEventHandler(ClassInstance, "OnWarning", "ClassInstance_OnWarning")
            AddDynamicEventHandler(ClassInstance, "OnError", "ClassInstance_OnError")
        End If
    End Sub

    Public Shared DebugAsmCounter As Int32 = 0
    ''' <summary>
    ''' Builds a file-based debug compile. The shared counter gives each compile a fresh name: the
    ''' second call, in task mode with aggregation, writes DynamicExpr_Tsk_Aggr2.vb and .dll under
    ''' the temp folder. Stale copies are deleted first, and the source file stays beside the full
    ''' debug symbols.
    ''' </summary>
    Private Sub CompileAssembly_DebugMode(ByVal compilerOptions As CompilerParameters, ByVal srcCode As String, ByVal codeProvider As System.CodeDom.Compiler.CodeDomProvider)

        AsmGen.DebugAsmCounter = AsmGen.DebugAsmCounter + 1
        Dim path As String = GetTempPath()
        Dim additional As String = ""
        If IsDataFlowExpression Then
            additional = "_Trn"
        Else
            additional = "_Tsk"
        End If
        If (Me.SupportAggregation) Then additional = additional & "_Aggr"

        additional = additional & AsmGen.DebugAsmCounter

        Dim dllPath As String = Combine(path, "DynamicExpr" & additional & ".dll")
        Dim sourceFilePath As String = Combine(path, "DynamicExpr" & additional & ".vb")
        If File.Exists(sourceFilePath) Then File.Delete(sourceFilePath)
        If File.Exists(dllPath) Then File.Delete(dllPath)
        compilerOptions.GenerateInMemory = False
        compilerOptions.OutputAssembly = dllPath

        compilerOptions.IncludeDebugInformation = True
        compilerOptions.CompilerOptions = "/debug:full"
        AddAssemblyReferences(compilerOptions)
        File.WriteAllText(sourceFilePath, srcCode)
        compilerResult = codeProvider.CompileAssemblyFromFile(compilerOptions, sourceFilePath)
    End Sub
    Private Sub CompileAssembly_ReleaseMode(ByVal compilerOptions As CompilerParameters, ByVal srcCode As String, ByVal codeProvider As System.CodeDom.Compiler.CodeDomProvider)
        compilerOptions.GenerateInMemory = True
        compilerOptions.IncludeDebugInformation = False
        compilerOptions.CompilerOptions = "/optimize"

        AddAssemblyReferences(compilerOptions)
        compilerResult = codeProvider.CompileAssemblyFromSource(compilerOptions, srcCode)
    End Sub
    Private Sub AddDynamicEventHandler(ByVal instance As Object, ByVal instanceEventName As String, ByVal localMethodName As String)
        Dim info As EventInfo = instance.GetType.GetEvent(instanceEventName)
        ' Binds a private handler of this instance, found by name, to the event, so each handler
        ' name passed by CompileAssembly must exist with a matching signature.
        Dim value As [Delegate] = [Delegate].CreateDelegate(info.EventHandlerType, Me, localMethodName)
        info.AddEventHandler(instance, value)
    End Sub
    <Reflection.Obfuscation(Exclude:=True)> _
    Private Sub ClassInstance_OnInformation(ByVal msg As String)
        RaiseEvent OnInformation(ClassInstance, New MessageEventArgs(msg))
    End Sub
    <Reflection.Obfuscation(Exclude:=True)> _
    Private Sub ClassInstance_OnWarning(ByVal msg As String)
        RaiseEvent OnWarning(ClassInstance, New MessageEventArgs(msg))
    End Sub
    <Reflection.Obfuscation(Exclude:=True)> _
    Private Sub ClassInstance_OnError(ByVal msg As String)
        RaiseEvent OnError(ClassInstance, New MessageEventArgs(msg))
    End Sub
    Private currentTestField As ExpressionFieldInfo
    ''' <summary>
    ''' currentTestField decides during generation which variable column is evaluated from its
    ''' expression and which ones return cached values; it and TestMode must be set before
    ''' GetSourceCode runs.
    ''' </summary>
    Public Sub CreateAssembly(ByVal bTestMode As Boolean, ByVal errors As ArrayList, ByVal curTestFld As ExpressionFieldInfo)
        Me.TestMode = bTestMode
        Me.currentTestField = curTestFld
        Me.SourceCode = GetSourceCode(bTestMode)
        CompileAssembly(Me.SourceCode, errors)
    End Sub

End Class
