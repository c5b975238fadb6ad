' Fixed strings for the advanced lookup transform: its editor's assembly-qualified type name, its
' icon resource, the names of its cache connection manager and connection property, the names of
' its mapping properties, and the labels for the choices offered for each output.
Namespace AdvancedLookupTransform
Public Class Constants

    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedLookupTransform.UI.AdvancedLookupTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedLookup.ico"

    Public Const CONNECTION_MANAGER_NAME As String = "AdvancedCacheConnectionManager"

    Public Const OUTPUT_CACHE_COLUMN_NAME As String = "CacheColumnName"
    Public Const INPUT_PARAMETER_MAPPING_NAME As String = "InputParameterName"

    Public Const PROPERTY_CONNECTION_NAME As String = "CacheConnection"

    Public Const ADD_NEW_OUTPUT As String = "Add New Output"
    Public Const IGNORE_OUTPUT As String = "Ignore Output"
    Public Const IGNORE As String = "<ignore>"

End Class
End Namespace
