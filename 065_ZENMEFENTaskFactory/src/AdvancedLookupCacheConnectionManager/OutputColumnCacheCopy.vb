' Holds four string fields that describe one output column copied from the cache.
Namespace AdvancedLookupCacheConnectionManager
    Public Class OutputColumnCacheCopy
        Public Property ColumnName As String
        Public Property DataType As String
        Public Property ColumnAlias As String
        Public Property ColumnAction As String
    End Class
End Namespace
