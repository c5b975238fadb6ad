''' <summary>
''' Carries the data of one email message as a set of read-write properties, each backed by a
''' private field, with no logic in any accessor. Text properties start as String.Empty, the two
''' dictionaries and OriginalMessage start as Nothing, and the dates start at Date's default value.
''' Code that fills an instance must therefore create the dictionaries before adding to them. No
''' property is derived from another: the sender parts and the two dates are each set and kept
''' separately.
''' </summary>
Public Class EmailMessage
#Region " Public Properties "

    ''' <summary>
    ''' Typed Object, so it can hold any value and readers must cast it back to the type that was
    ''' stored.
    ''' </summary>
    Private mOriginalMessage As Object = Nothing
    Public Property OriginalMessage() As Object
        Get
            Return mOriginalMessage
        End Get
        Set(ByVal value As Object)
            mOriginalMessage = value
        End Set
    End Property

    Private mMessageID As String = String.Empty
    Public Property MessageID() As String
        Get
            Return mMessageID
        End Get
        Set(ByVal value As String)
            mMessageID = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing until assigned; the setter keeps the reference passed in, so later changes to that
    ''' dictionary show through this property.
    ''' </summary>
    Private mAttachments As Dictionary(Of Integer, String) = Nothing
    Public Property Attachments() As Dictionary(Of Integer, String)
        Get
            Return mAttachments
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mAttachments = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as Attachments: it is Nothing by default, and the assigned dictionary
    ''' is shared rather than copied.
    ''' </summary>
    Private mRelatedItems As Dictionary(Of Integer, String) = Nothing
    Public Property RelatedItems() As Dictionary(Of Integer, String)
        Get
            Return mRelatedItems
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mRelatedItems = value
        End Set
    End Property

    ''' <summary>
    ''' A plain Integer not tied to Enums.MessagePriority, whose members are 1, 3 and 5, so the
    ''' default 0 matches none of them.
    ''' </summary>
    Private mPriority As Integer = 0
    Public Property Priority() As Integer
        Get
            Return mPriority
        End Get
        Set(ByVal Value As Integer)
            mPriority = Value
        End Set
    End Property

    Private mMessageTo As String = String.Empty
    Public Property MessageTo() As String
        Get
            Return mMessageTo
        End Get
        Set(ByVal value As String)
            mMessageTo = value
        End Set
    End Property

    Private mBody As String = String.Empty
    Public Property Body() As String
        Get
            Return mBody
        End Get
        Set(ByVal value As String)
            mBody = value
        End Set
    End Property

    Private mBodyHTML As String = String.Empty
    Public Property BodyHTML() As String
        Get
            Return mBodyHTML
        End Get
        Set(ByVal Value As String)
            mBodyHTML = Value
        End Set
    End Property

    ''' <summary>
    ''' Not kept in step with EmailDateLocal; each date must be set on its own.
    ''' </summary>
    Private mEmailDateUTC As Date
    Public Property EmailDateUTC As Date
        Get
            Return mEmailDateUTC
        End Get
        Set(ByVal value As Date)
            mEmailDateUTC = value
        End Set
    End Property

    Private mEmailDateLocal As Date
    Public Property EmailDateLocal As Date
        Get
            Return mEmailDateLocal
        End Get
        Set(ByVal value As Date)
            mEmailDateLocal = value
        End Set
    End Property

    ''' <summary>
    ''' From, FromAddress and FromName are independent, so setting one does not fill in or split the
    ''' others.
    ''' </summary>
    Private mFrom As String = String.Empty
    Public Property From() As String
        Get
            Return mFrom
        End Get
        Set(ByVal Value As String)
            mFrom = Value
        End Set
    End Property

    Private mFromAddress As String = String.Empty
    Public Property FromAddress() As String
        Get
            Return mFromAddress
        End Get
        Set(ByVal Value As String)
            mFromAddress = Value
        End Set
    End Property

    Private mFromName As String = String.Empty
    Public Property FromName() As String
        Get
            Return mFromName
        End Get
        Set(ByVal Value As String)
            mFromName = Value
        End Set
    End Property

    Private mHeader As String = String.Empty
    Public Property Header As String
        Get
            Return mHeader
        End Get
        Set(ByVal value As String)
            mHeader = value
        End Set
    End Property

    Private mSubject As String = String.Empty
    Public Property Subject() As String
        Get
            Return Me.mSubject
        End Get
        Set(ByVal value As String)
            Me.mSubject = value
        End Set
    End Property

    Public Property Size() As Integer
        Get
            Return mSize
        End Get
        Set(ByVal value As Integer)
            mSize = value
        End Set
    End Property
    ''' <summary>
    ''' Declared after the property that uses it, which Visual Basic allows; it starts at 0.
    ''' </summary>
    Private mSize As Integer = 0

#End Region
End Class
