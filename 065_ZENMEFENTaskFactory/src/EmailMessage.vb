''' <summary>
''' Holds the data of one email message as plain get/set properties that store whatever they are
''' given, with no checks or conversions. String fields start empty, numbers at 0 and both dates at
''' the DateTime default. The Attachments and RelatedItems dictionaries, keyed by Integer with
''' String values, are Nothing until a caller assigns them. EmailDateUTC and EmailDateLocal are
''' separate fields, and neither is computed from the other. OriginalMessage keeps an untyped
''' reference next to the extracted fields.
''' </summary>
Public Class EmailMessage
    Private _originalMessage As Object = Nothing
    Private _messageId As String = String.Empty


    Private _body As String = String.Empty
    Private _bodyHTML As String = String.Empty
    Private _emailDateUtc As DateTime
    Private _from As String = String.Empty
    Private _fromAddress As String = String.Empty
    Private _fromName As String = String.Empty
    Private _messageTo As String = String.Empty

    Private _attachments As Dictionary(Of Integer, String)
    Private _relatedItems As Dictionary(Of Integer, String)
    Private _priority As Integer = 0
    Private _header As String = String.Empty
    Private _subject As String = String.Empty
    Private _messageSize As Integer = 0
    Private _emailDateLocal As DateTime


    Public Property MessageID() As String
        Get
            Return _messageId
        End Get
        Set(value As String)
            _messageId = value
        End Set
    End Property
    Public Property OriginalMessage() As Object
        Get
            Return _originalMessage
        End Get
        Set(value As Object)
            _originalMessage = value
        End Set
    End Property
    Public Property Attachments() As Dictionary(Of Integer, String)
        Get
            Return _attachments
        End Get
        Set(value As Dictionary(Of Integer, String))
            _attachments = value
        End Set
    End Property
    Public Property RelatedItems() As Dictionary(Of Integer, String)
        Get
            Return _relatedItems
        End Get
        Set(value As Dictionary(Of Integer, String))
            _relatedItems = value
        End Set
    End Property
    Public Property Priority() As Integer
        Get
            Return _priority
        End Get
        Set(value As Integer)
            _priority = value
        End Set
    End Property
    Public Property MessageTo() As String
        Get
            Return _messageTo
        End Get
        Set(value As String)
            _messageTo = value
        End Set
    End Property
    Public Property Body() As String
        Get
            Return _body
        End Get
        Set(value As String)
            _body = value
        End Set
    End Property
    Public Property BodyHTML() As String
        Get
            Return _bodyHTML
        End Get
        Set(value As String)
            _bodyHTML = value
        End Set
    End Property
    Public Property EmailDateUTC() As DateTime
        Get
            Return _emailDateUtc
        End Get
        Set(value As DateTime)
            _emailDateUtc = value
        End Set
    End Property
    Public Property EmailDateLocal() As DateTime
        Get
            Return _emailDateLocal
        End Get
        Set(value As DateTime)
            _emailDateLocal = value
        End Set
    End Property
    Public Property From() As String
        Get
            Return _from
        End Get
        Set(value As String)
            _from = value
        End Set
    End Property
    Public Property FromAddress() As String
        Get
            Return _fromAddress
        End Get
        Set(value As String)
            _fromAddress = value
        End Set
    End Property
    Public Property FromName() As String
        Get
            Return _fromName
        End Get
        Set(value As String)
            _fromName = value
        End Set
    End Property
    Public Property Header() As String
        Get
            Return _header
        End Get
        Set(value As String)
            _header = value
        End Set
    End Property
    Public Property Subject() As String
        Get
            Return _subject
        End Get
        Set(value As String)
            _subject = value
        End Set
    End Property
    Public Property Size() As Integer
        Get
            Return _messageSize
        End Get
        Set(value As Integer)
            _messageSize = value
        End Set
    End Property
End Class
