''' <summary>
''' Expression task actions: set variables in several ways, replace placeholders, execute functions,
''' or set connection and variable properties.
''' </summary>
Public Enum enumExpressionTaskAction
    None
    SetVarFromDirectValue
    SetVarFromExpression
    SetVarFromValueAndPlaceholder
    ReplacePlaceholder
    ExecuteFunction
    SetConnectionProperty
    SetVariableProperty
End Enum
