' Pairs a display name with one of three payloads (an integer, a string or an SSIS connection
' manager) so the object can sit in a list control. ToString returns only the name, so the list
' shows text while the payload travels with the item.
Namespace FilePropertiesTask
Public Class FileHelper

    Private _Name As String
    Private _iID As Integer
    Private _sID As String
    Private _connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager

    ''' <summary>
    ''' Constructs an empty object
    ''' </summary>
    Public Sub New()
        ' _sID and _connectionManager are left Nothing here.
        _Name = ""
        _iID = 0

    End Sub

    Public Sub New(ByVal Name As String, ByVal ID As Integer)
        _Name = Name
        _iID = ID
    End Sub

    ''' <summary>
    ''' Each overload sets only its own payload; the others keep their defaults: _iID 0, _sID and
    ''' _connectionManager Nothing.
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal sID As String)
        _Name = Name
        _sID = sID
    End Sub

    Public Sub New(ByVal Name As String, ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
        _Name = Name
        _connectionManager = connectionManager
    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property ItemData() As Integer
        Get
            Return _iID
        End Get
        Set(ByVal value As Integer)
            _iID = value
        End Set
    End Property

    Public Property ItemDataString() As String
        Get
            Return _sID
        End Get
        Set(ByVal value As String)
            _sID = value
        End Set
    End Property

    Public Property ItemDataConnectionManager() As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
        Get
            Return _connectionManager
        End Get
        Set(ByVal value As Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
            _connectionManager = value
        End Set
    End Property
    ''' <summary>
    ''' Method to override the ToString method to return only 
    ''' the name, which is used in the various listbox controls
    ''' </summary>
    Public Overrides Function ToString() As String
        ' A helper built with New() therefore shows as an empty entry.
        Return _Name
    End Function

End Class
End Namespace
