''' <summary>
''' Named values of ExpressionColumn.ColumnAction, which holds 0 for a new output column, -1 for a
''' column that writes a variable and, above 0, the lineage ID of the input column it replaces.
''' The expression editor names the first two None and UseVariable; the expression task names them
''' Existing_VariableColumn and New_VariableColumn (a new variable row has no return value).
''' </summary>
Public Enum ColumnActionType
    UseVariable = -1
    None = 0
    New_VariableColumn = -1
    Existing_VariableColumn = 0
End Enum
