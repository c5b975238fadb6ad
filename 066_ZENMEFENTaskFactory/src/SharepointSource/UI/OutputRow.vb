Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace SharepointSource.UI
    ''' <summary>
    ''' One row of the output columns grid: an external column of the list and whether it is output.
    ''' </summary>
    Public Class OutputRow
        Public Property Name As String
        Public Property IdentificationString As String
        Public Property DataType As DataType
        Public Property IncludeInOutput As Boolean
        Public Property Description As String
    End Class
End Namespace
