''' <summary>
''' Groups task properties under the specified group name in the PropertyGrid
''' </summary>
''' <remarks>Should be applied to public properties of the Task class</remarks>
Public Class GroupNameAttribute
    Inherits Attribute
    ''' <summary>
    ''' Starts empty, but a Nothing passed to the constructor or setter is stored as Nothing.
    ''' </summary>
    Private mGroupName As String = String.Empty

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="groupName">Name of the group to place the property under</param>
    Public Sub New(ByVal groupName As String)
        mGroupName = groupName
    End Sub

    ''' <summary>
    ''' Group name
    ''' </summary>
    Public Property GroupName() As String
        Get
            Return mGroupName
        End Get
        Set(ByVal value As String)
            mGroupName = value
        End Set
    End Property


    ''' <summary>
    ''' ToString override
    ''' </summary>
    ''' <returns>Value of GroupName</returns>
    Public Overrides Function ToString() As String
        ' The attribute prints as its group name.
        Return mGroupName
    End Function
End Class
