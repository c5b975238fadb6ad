''' <summary>
''' A plain holder for one output column's name, data type, alias and action, all stored as strings.
''' </summary>
Public Class OutputColumnCacheCopy
    Public Property ColumnName As String
    Public Property DataType As String
    Public Property ColumnAlias As String
    Public Property ColumnAction As String
End Class
