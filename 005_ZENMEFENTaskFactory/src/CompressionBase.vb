''' <summary>
''' Abstract base for the compression wrappers. It holds the settings one run needs (action, source
''' and destination paths, overwrite flag, password and code page) and declares Execute, which each
''' wrapper implements for its format. CompressionTask creates a wrapper, fills these properties in
''' HydrateObject and then calls Execute. While running, the wrappers read Source, Destination,
''' OverwriteDestination and TaskAction and may rewrite Source or Destination.
''' </summary>
Public MustInherit Class CompressionBase

    ''' <summary>
    ''' The action defaults to Compress, and the text settings start as empty strings rather than
    ''' Nothing.
    ''' </summary>
    Private _mTaskAction As Enums.CompressionTaskActionEnum = Enums.CompressionTaskActionEnum.Compress
    Private _mPassword As String = String.Empty

    Private _mSource As String = String.Empty
    Private _mDestination As String = String.Empty
    ''' <summary>
    ''' When not set, overwrite is False and the code page is 0.
    ''' </summary>
    Private _mOverwriteDestination As Boolean
    Private _mCodePage As Integer

    ''' <summary>
    ''' Implementations receive the event sink so that they can raise warnings; they report failure
    ''' by throwing.
    ''' </summary>
    Public MustOverride Sub Execute(ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)

    <System.ComponentModel.PasswordPropertyText(True)> _
    Public Property Password() As String
        Get
            Return Me._mPassword
        End Get
        Set(ByVal value As String)
            Me._mPassword = value
        End Set
    End Property

    Public Property TaskAction() As Enums.CompressionTaskActionEnum
        Get
            Return Me._mTaskAction
        End Get
        Set(ByVal value As Enums.CompressionTaskActionEnum)
            Me._mTaskAction = value
        End Set
    End Property


    Public Property OverwriteDestination() As Boolean
        Get
            Return Me._mOverwriteDestination
        End Get
        Set(ByVal Value As Boolean)
            Me._mOverwriteDestination = Value
        End Set
    End Property

    Public Property Source() As String
        Get
            Return Me._mSource
        End Get
        Set(ByVal value As String)
            Me._mSource = value
        End Set
    End Property

    Public Property Destination() As String
        Get
            Return Me._mDestination
        End Get
        Set(ByVal value As String)
            Me._mDestination = value
        End Set
    End Property

    Public Property CodePage() As Integer
        Get
            Return Me._mCodePage
        End Get
        Set(ByVal Value As Integer)
            Me._mCodePage = Value
        End Set
    End Property

End Class
