''' <summary>
''' Marks a property with a PersistAs string kept in a private field; applies only to properties.
''' </summary>
<AttributeUsage(AttributeTargets.Property)> _
Public Class TaskPropertyAttribute
    Inherits Attribute
    Public Sub New()
    End Sub

    Public Property PersistAs() As String
        Get
            Return _name
        End Get
        Set(value As String)
            _name = value
        End Set
    End Property
    Private _name As String
End Class
