' Carries one pairing between an input column and an external column as plain data: an identifier,
' a numeric ID and a name for each side, the input's data type, length and precision, and four
' free strings named for a relationship and a reference object. Every member is a get/set property
' with no logic, so values are stored exactly as assigned. Nothing in the class keeps the two
' sides consistent, so whoever builds a mapping must fill in both ends.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

''' <summary>
''' ExternalColumnMapping
''' </summary>
Public Class ExternalColumnMapping

    ''' <summary>
    ''' Auto-implemented, so it starts as Nothing, unlike the backed string properties below, which
    ''' start empty; InputLength and InputPrecision start at 0.
    ''' </summary>
    Property InputDataType As String
    Property InputLength As Int32
    Property InputPrecision As Int32
   
    ''' <summary>
    ''' ExternalColumnIdentifer
    ''' </summary>
    Private mExternalColumnIdentifer As Object = String.Empty
    ''' <summary>
    ''' Typed Object so any kind of identifier can be stored; it starts as an empty string, and the
    ''' setter keeps whatever it is given without checks.
    ''' </summary>
    Public Property ExternalColumnIdentifer() As Object
        Get
            Return mExternalColumnIdentifer
        End Get
        Set(ByVal value As Object)
            mExternalColumnIdentifer = value
        End Set
    End Property

    ''' <summary>
    ''' InputColumnIdentifier
    ''' </summary>
    Private mInputColumnIdentifier As Object = String.Empty
    Public Property InputColumnIdentifier() As Object
        Get
            Return mInputColumnIdentifier
        End Get
        Set(ByVal value As Object)
            mInputColumnIdentifier = value
        End Set
    End Property

    ''' <summary>
    ''' ExernalColumnID
    ''' </summary>
    Private mExternalColumnID As Int32 = 0
    ''' <summary>
    ''' Starts at 0, so an ID that was never set cannot be told apart from one set to 0;
    ''' InputColumnID behaves the same way.
    ''' </summary>
    Public Property ExternalColumnID() As Int32
        Get
            Return mExternalColumnID
        End Get
        Set(ByVal value As Int32)
            mExternalColumnID = value
        End Set
    End Property

    ''' <summary>
    ''' InputColumnID
    ''' </summary>
    Private mInputColumnID As Int32 = 0
    Public Property InputColumnID() As Int32
        Get
            Return mInputColumnID
        End Get
        Set(ByVal value As Int32)
            mInputColumnID = value
        End Set
    End Property

    ''' <summary>
    ''' ExternalColumnName
    ''' </summary>
    Private mExternalColumnName As String = String.Empty
    Public Property ExternalColumnName() As String
        Get
            Return mExternalColumnName
        End Get
        Set(ByVal value As String)
            mExternalColumnName = value
        End Set
    End Property

    ''' <summary>
    ''' InputColumnName
    ''' </summary>
    Private mInputColumnName As String = String.Empty
    Public Property InputColumnName() As String
        Get
            Return mInputColumnName
        End Get
        Set(ByVal value As String)
            mInputColumnName = value
        End Set
    End Property

   
    ''' <summary>
    ''' RelationshipExternalID
    ''' </summary>
    Private _RelationshipExternalID As String = String.Empty
    ''' <summary>
    ''' This property and the next three start as empty strings and, like the rest, are not tied to
    ''' the column fields by any code here.
    ''' </summary>
    Public Property RelationshipExternalID() As String
        Get
            Return _RelationshipExternalID
        End Get
        Set(ByVal value As String)
            _RelationshipExternalID = value
        End Set
    End Property

    ''' <summary>
    ''' ReferenceObject
    ''' </summary>
    Private _ReferenceObject As String = String.Empty
    Public Property ReferenceObject() As String
        Get
            Return _ReferenceObject
        End Get
        Set(ByVal value As String)
            _ReferenceObject = value
        End Set
    End Property

    ''' <summary>
    ''' RelationshipName
    ''' </summary>
    Private _RelationshipName As String = String.Empty
    Public Property RelationshipName() As String
        Get
            Return _RelationshipName
        End Get
        Set(ByVal value As String)
            _RelationshipName = value
        End Set
    End Property

    ''' <summary>
    ''' ReferenceAvailableFields
    ''' </summary>
    Private _ReferenceAvailableFields As String = String.Empty
    Public Property ReferenceAvailableFields() As String
        Get
            Return _ReferenceAvailableFields
        End Get
        Set(ByVal value As String)
            _ReferenceAvailableFields = value
        End Set
    End Property
End Class
