''' <summary>
''' Carries one test run's settings, timing stamps, pass flags and buffers. It also relays progress
''' from the attached AsmGen.
''' </summary>
Public Class TestingArg

    Sub New()


    End Sub

    Public Property DontTrimReturnValue As Boolean
    Public Property CompileCheckOK As Boolean
    Public Property ExecutionCheckOK As Boolean
    Public Property SetTestSourceLanguage As Boolean = False
    Public Property SourceLanguage As Enums.enumExpressionLanguage = Enums.enumExpressionLanguage.Unknown
    Public Property CurrentCount As Long
    ''' <summary>
    ''' Defaults to a single iteration.
    ''' </summary>
    Public Property IterationCount As Long = 1
    Public Property CompileStart As DateTime
    Public Property CompileEnd As DateTime
    Public Property TestStart As DateTime
    Public Property TestEnd As DateTime
    Public Property Cancel As Boolean
    Public Property CurrentArrVars As Hashtable
    Public Property CurrentArrConns As Object
    Public Property CurrentBuffer() As Object()

    Public Event OnProgress(ByVal current As Long)

    ''' <summary>
    ''' Because the field is declared WithEvents, the handlers below attach to whichever generator
    ''' is assigned and detach from the one it replaces.
    ''' </summary>
    Public WithEvents Asm As AsmGen

    Private Sub Asm_OnTestComplete(sender As Object, e As EventArgs) Handles Asm.OnTestComplete
    End Sub

    ''' <summary>
    ''' Only Current is forwarded to subscribers, and Max is dropped.
    ''' </summary>
    Private Sub Asm_OnTestProgress(sender As Object, e As ProgressEventArgs) Handles Asm.OnTestProgress
        RaiseEvent OnProgress(e.Current)
    End Sub

    Private Sub Asm_OnTestStart(sender As Object, e As EventArgs) Handles Asm.OnTestStart
    End Sub
End Class
