' Character-class replacement choices: alpha, numeric, both, each class's complement, or None.
Namespace DataCleansingTransform
Public Enum AlphaNumericActionEnum
    [None]
    ReplaceAlpha
    ReplaceNumeric
    ReplaceAlphaNumeric
    ReplaceNonAlpha
    ReplaceNonNumeric
    ReplaceNonAlphaNumeric
End Enum
End Namespace
