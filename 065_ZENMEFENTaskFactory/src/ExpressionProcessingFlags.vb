''' <summary>
''' Bit flags that combine with Or; TruncateDecimalOnOutput Or RoundAtPoint5OrGreater gives 5.
''' </summary>
<Flags()>
Public Enum ExpressionProcessingFlags
    None = 0
    TruncateDecimalOnOutput = 1
    BooleanAsZeroOrOne = 2
    RoundAtPoint5OrGreater = 4
End Enum
