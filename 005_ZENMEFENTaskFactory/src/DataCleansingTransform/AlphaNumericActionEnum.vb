' Lists seven character-replacement actions with explicit values 0 through 6, so None is zero and
' is the default for an unset field.
Imports ZENMEFEN.TaskFactory.DataCleansingTransform.Common
Imports ZENMEFEN.TaskFactory.DataCleansingTransform

Namespace DataCleansingTransform

    Public Enum AlphaNumericActionEnum
        None = 0
        ReplaceAlpha = 1
        ReplaceNumeric = 2
        ReplaceAlphaNumeric = 3
        ReplaceNonAlpha = 4
        ReplaceNonNumeric = 5
        ReplaceNonAlphaNumeric = 6
    End Enum

End Namespace
