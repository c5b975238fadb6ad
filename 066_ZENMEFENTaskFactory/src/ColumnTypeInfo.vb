' Pairs a column name with its SSIS buffer data type.
Imports ZENMEFEN.TaskFactory
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Friend Class ColumnTypeInfo

    Public Property Name As String
    Public Property DataType As DataType

End Class
