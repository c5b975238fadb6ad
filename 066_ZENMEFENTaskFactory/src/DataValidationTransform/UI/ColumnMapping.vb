' Pairs an input column with a regular expression, its ID and name, plus buffer index, lineage ID
' and validator output ID.
Namespace DataValidationTransform.UI
    Friend Class ColumnMapping
        Public Property ColumnName As String
        Public Property RegularExpression As String
        Public Property RegExID As Guid
        Public Property ValidatorColumnOutputID As Integer
        Public Property BufferIndex As Integer
        Public Property LineageID As Integer
        Public Property ExpressionName As String = String.Empty
    End Class
End Namespace
