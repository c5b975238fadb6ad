''' <summary>
''' Bundles conversion switches as public, writable fields that callers set directly before use.
''' Only four fields start True, and VariableNameSpace starts as an empty string; the rest keep
''' their type defaults.
''' </summary>
Public Class ConverterOptions
    Public StringConcatNullYeildsString As Boolean
    Public StopOnError As Boolean
    Public ReplaceTokensWithPlaceHolders As Boolean = True
    Public AutoFixSyntaxForTaskVariable As Boolean
    Public ReplacePlaceHoldersWithTestBufferIndex As Boolean = False
    Public ValidateIdentifiers As Boolean = False
    Public KeepOldTestValues As Boolean = True
    Public VariableNameSpace As String = String.Empty
    Public ConvertConstToVariableIfNeeded As Boolean
    Public DataFlowName As String
    ''' <summary>
    ''' Stays Nothing until a caller assigns a dictionary, as InputPortsFullNameLookup does too.
    ''' </summary>
    Public VariableListToNormalize As Dictionary(Of String, String)
    Public UseFriendlyExpressionForValidation As Boolean = True
    Public CompileAssembly As Boolean
    Public InputPortsFullNameLookup As Dictionary(Of String, String)
    Public AutoCorrectColumnNameToFullName As Boolean
End Class
