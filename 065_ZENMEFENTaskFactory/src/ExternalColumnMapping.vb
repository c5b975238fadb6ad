''' <summary>
''' Holds one mapping between an input column and an external column, with the input's type, length
''' and precision and relationship and reference fields. The two identifiers are typed Object and
''' start as empty strings, and the two IDs start at 0.
''' </summary>
Public Class ExternalColumnMapping
    Public Property InputDataType As String
    Public Property InputLength As Integer
    Public Property InputPrecision As Integer
    Public Property ExternalColumnIdentifer As Object = String.Empty
    Public Property InputColumnIdentifier As Object = String.Empty
    Public Property ExternalColumnID As Integer = 0
    Public Property InputColumnID As Integer = 0
    Public Property ExternalColumnName As String = String.Empty
    Public Property InputColumnName As String = String.Empty

    Public Property RelationshipExternalID As String = String.Empty
    Public Property ReferenceObject As String = String.Empty
    Public Property RelationshipName As String = String.Empty
    Public Property ReferenceAvailableFields As String = String.Empty
End Class
