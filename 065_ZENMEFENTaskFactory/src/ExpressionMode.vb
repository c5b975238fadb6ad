''' <summary>
''' Contexts an expression runs in; ExpressionTask is pinned to 10, leaving values 4 to 9
''' unassigned.
''' </summary>
Public Enum ExpressionMode
    DerivedColumn
    ConditionalSplit
    Aggregator
    FilterRows
    ExpressionTask = 10
End Enum
