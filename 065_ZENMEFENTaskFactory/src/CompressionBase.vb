''' <summary>
''' Base for compression tasks that holds the settings a subclass reads when Execute runs: the
''' action (Compress by default), source and destination paths, password, overwrite flag and code
''' page. The string settings start as empty strings, so reading one before it is set gives an empty
''' string rather than Nothing. The password is marked for masked display in property grids. Each
''' subclass implements Execute, picks its work from TaskAction and raises warnings through the
''' component events passed in.
''' </summary>
Public MustInherit Class CompressionBase

#Region "Class level variables"
    Private _taskAction As Enums.CompressionTaskActionEnum = Enums.CompressionTaskActionEnum.Compress
    Private _password As String = String.Empty
    Private _source As String = String.Empty
    Private _destination As String = String.Empty

#End Region

#Region "Properties"

    <ComponentModel.PasswordPropertyText(True)>
    Public Property Password As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property

    Public Property TaskAction() As Enums.CompressionTaskActionEnum
        Get
            Return _taskAction
        End Get
        Set(ByVal value As Enums.CompressionTaskActionEnum)
            _taskAction = value
        End Set
    End Property

    Public Property OverwriteDestination() As Boolean
    Public Property Source As String
        Get
            Return _source
        End Get
        Set(value As String)
            _source = value
        End Set
    End Property
    Public Property Destination As String
        Get
            Return _destination
        End Get
        Set(value As String)
            _destination = value
        End Set
    End Property

    Public Property CodePage As Integer

#End Region

#Region "Overriden methods"
    Public MustOverride Sub Execute(componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)
#End Region

End Class
