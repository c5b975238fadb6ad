' Holds the name of the connection manager, an assembly-qualified name for its UI type, and the
' string keys for its configurable properties. Code that reads or writes these settings uses these
' keys.
Namespace AdvancedLookupCacheConnectionManager
    Public Class Constants
        ''' <summary>
        ''' This is an assembly-qualified type name. If it is resolved by name, the type, assembly,
        ''' version and key token must all match exactly.
        ''' </summary>
        Public Const PROPERTY_FILE_UI_DESCRIPTION As String = "GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.AdvancedLookupCacheConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        Public Const CONNECTION_MANAGER_NAME As String = "AdvancedLookupCache"
        Public Const PROPERTY_USE_CUSTOM_CACHE_PATH As String = "UseCustomCachePath"
        Public Const PROPERTY_USE_LEGACY_INSERT_MODE As String = "UseLegacyInsertMode"
        Public Const PROPERTY_COLUMNS As String = "Columns"
        ''' <summary>
        ''' The stored key does not follow the constant's name. PROPERTY_CACHE_LOCATION maps to
        ''' "CacheDatabaseFileName".
        ''' </summary>
        Public Const PROPERTY_CACHE_LOCATION As String = "CacheDatabaseFileName"
        Public Const PROPERTY_INPUT_PARAMETERS As String = "InputParameters"
        Public Const PROPERTY_INPUT_PARAMETER_CONDITIONS As String = "InputParameterConditions"
        Public Const PROPERTY_MULTIPLE_MATCH_POLICY As String = "MultipleMatchPolicy"
        Public Const PROPERTY_CASE_SENSITIVE_COMPARISON As String = "CaseSensitiveComparison"
        Public Const PROPERTY_USE_MEMORY_CACHE As String = "UseMemoryCache"
        Public Const PROPERTY_USE_CUSTOM_QUERY As String = "UseCustomQuery"
        Public Const PROPERTY_CUSTOM_QUERY As String = "CustomQuery"
        Public Const PROPERTY_FILTER_CRITERIA As String = "FilterCriteria"


    End Class
End Namespace
