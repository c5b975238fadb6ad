' Holds one source-to-target pair of names as two string properties.
Namespace DynamicData
Public Class SimpleMapping

    Public Property SourceObject() As String
    Public Property TargetObject() As String


End Class
End Namespace
