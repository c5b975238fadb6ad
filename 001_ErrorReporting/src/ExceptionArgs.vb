''' <summary>
''' Immutable bundle of what an error dialog needs: the prompt to show, a title, the application's
''' name, version, edition, trial status, serial number and registered owner, and whether the
''' submit-error button appears. Both constructors set every field once, and the properties only
''' read them back. Because it is a Structure, a default instance has Nothing strings and False
''' flags, which means a hidden submit button.
''' </summary>
Public Structure ExceptionArgs
    Private ReadOnly _prompt As Object
    Private ReadOnly _title As String
    Private ReadOnly _appName As String
    Private ReadOnly _appVersion As String
    Private ReadOnly _appEdition As String
    Private ReadOnly _appIsTrial As Boolean
    Private ReadOnly _serialNumber As String
    Private ReadOnly _appRegisteredTo As String
    Private ReadOnly _isSubmitErrorButtonVisible As Boolean


    ''' <summary>
    ''' Shorter form for callers that always allow submitting; button visibility defaults to True.
    ''' </summary>
    Public Sub New(ByVal prompt As Object, ByVal title As String, ByVal appName As String, ByVal appVersion As String, ByVal appEdition As String, ByVal appIsTrial As Boolean, ByVal serialNumber As String, ByVal appRegisteredTo As String)

        _prompt = prompt
        _title = title
        _appName = appName
        _appVersion = appVersion
        _appEdition = appEdition
        _appIsTrial = appIsTrial
        _serialNumber = serialNumber
        _appRegisteredTo = appRegisteredTo
        _isSubmitErrorButtonVisible = True
    End Sub

    ''' <summary>
    ''' Same fields as the other constructor, but the caller decides whether the button shows.
    ''' </summary>
    Public Sub New(ByVal prompt As Object, ByVal title As String, ByVal appName As String, ByVal appVersion As String, ByVal appEdition As String, ByVal appIsTrial As Boolean, ByVal serialNumber As String, ByVal appRegisteredTo As String, ByVal isSubmitErrorButtonVisible As Boolean)

        _prompt = prompt
        _title = title
        _appName = appName
        _appVersion = appVersion
        _appEdition = appEdition
        _appIsTrial = appIsTrial
        _serialNumber = serialNumber
        _appRegisteredTo = appRegisteredTo
        'If submitting error feature is disabled, don't show submit error button
        _isSubmitErrorButtonVisible = isSubmitErrorButtonVisible
    End Sub


    ''' <summary>
    ''' Typed Object rather than String, so whatever value was passed in is returned unchanged.
    ''' </summary>
    Public ReadOnly Property Prompt() As Object
        Get
            Return _prompt
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return _title
        End Get
    End Property


    Public ReadOnly Property AppName() As String
        Get
            Return _appName
        End Get
    End Property

    Public ReadOnly Property AppVersion() As String
        Get
            Return _appVersion
        End Get
    End Property

    Public ReadOnly Property AppEdition() As String
        Get
            Return _appEdition
        End Get
    End Property

    Public ReadOnly Property AppIsTrial() As Boolean
        Get
            Return _appIsTrial
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As String
        Get
            Return _serialNumber
        End Get
    End Property

    Public ReadOnly Property AppRegisteredTo() As String
        Get
            Return _appRegisteredTo
        End Get
    End Property

    Public ReadOnly Property IsSubmitErrorButtonVisible() As Boolean
        Get
            Return _isSubmitErrorButtonVisible
        End Get
    End Property


End Structure
