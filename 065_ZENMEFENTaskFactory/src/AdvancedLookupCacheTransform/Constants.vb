' Holds the fixed strings for the lookup cache transform: the assembly-qualified type name used to
' load its editor, its display name, icon resource, description and contact text, and the property
' and connection manager names that are matched by string.
Namespace AdvancedLookupCacheTransform
Public Class Constants
    ''' <summary>
    ''' This is an assembly-qualified name, so the name, version, culture and key token must match
    ''' the editor assembly exactly for the type to resolve.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedLookupCacheTransform.UI.AdvancedLookupCacheTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const DisplayName As String = "TF Advanced Lookup Cache Transform"

    Public Const IconFile As String = "ZENMEFEN.TaskFactory.AdvancedLookupCache.ico"

    Public Const Description As String = "Used to populate a cache for the Advanced Lookup transformation."

    Public Const ContactInfo As String = "Advanced Lookup Cache Transform; Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.software.example;support@software.example"

    Public Const PropertyConnectionManager As String = "ConnectionManager"

    Public Const PropertyCacheTableName As String = "CacheTableName"

    Public Const PropertyColumnMappings As String = "ColumnMappings"

    Public Const PropertyCacheColumnName As String = "CacheColumnName"

    Public Const CONNECTION_MANAGER_NAME As String = "AdvancedLookupCache"
End Class
End Namespace
