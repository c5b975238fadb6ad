Namespace DynamicData
''' <summary>
''' Holds a source name paired with a target name. Neither property is validated, and Nothing is
''' accepted.
''' </summary>
Public Class SimpleMapping
    Private _sourceObject As String
    Private _targetObject As String

    'Property definition for the chosen source object.
    Public Property SourceObject() As String
        Get
            Return _sourceObject
        End Get
        Set(ByVal value As String)
            _sourceObject = value
        End Set
    End Property

    'Property definition for the chosen target object.
    Public Property TargetObject() As String
        Get
            Return _targetObject
        End Get
        Set(ByVal value As String)
            _targetObject = value
        End Set
    End Property

End Class
End Namespace
