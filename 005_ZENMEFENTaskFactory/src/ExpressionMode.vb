''' <summary>
''' Defines the signature for expression methods, which take a variable table and pipeline buffer
''' ByRef plus a row-changed flag, and the modes and combinable processing flags that go with it.
''' </summary>
Public Delegate Function ExpressionMethodSignature(ByRef arrVars As Hashtable, ByRef buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer, ByVal rowChanged As Boolean) As Object

Public Enum ExpressionMode
    DerivedColumn = 0
    ConditionalSplit
    Aggregator
    FilterRows
    ''' <summary>
    ''' The jump to 10 leaves 4 through 9 unused after FilterRows.
    ''' </summary>
    ExpressionTask = 10
End Enum

<Flags()> _
Public Enum ExpressionProcessingFlags
    ''' <summary>
    ''' Each flag is a distinct power of two, so values combine with Or; for example 1 Or 4 gives 5.
    ''' </summary>
    None = 0
    TruncateDecimalOnOutput = 1
    BooleanAsZeroOrOne = 2
    RoundAtPoint5OrGreater = 4
    '8 for next one, then binary shift following.
End Enum
