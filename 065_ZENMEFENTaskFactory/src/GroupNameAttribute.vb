''' <summary>
''' An attribute that holds one group name string, applied to DataCleansingActionEnum members to
''' group them; ToString returns that name.
''' </summary>
Public Class GroupNameAttribute
    Inherits Attribute
    Private mGroupName As String = String.Empty

    Public Sub New(ByVal groupName As String)
        mGroupName = groupName
    End Sub
    Public Property GroupName() As String
        Get
            Return mGroupName
        End Get
        Set(ByVal value As String)
            mGroupName = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        Return mGroupName
    End Function
End Class
