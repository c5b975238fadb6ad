''' <summary>
''' Holds one mapping from an input column to a destination column as plain settable values, with
''' two flags that mark the pair as a key and the destination as an identity column; nothing is
''' validated or derived.
''' </summary>
Public Class ColumnMapping
    ' SSIS 2008 doesnt have a way to access the virtual
    ' input columns so we have to replicate that hierarchy.

    Private _inputColumn As String = String.Empty
    Private _destinationColumn As String = String.Empty
    Private _isKey As Boolean = False
    Private _isDestinationIdentity As Boolean = False
    ''' <summary>
    ''' Unlike the other string fields, this one has no initializer, so it reads as Nothing until it
    ''' is assigned.
    ''' </summary>
    Private _inputColumnID As String

    Public Property InputColumn() As String
        Get
            Return _inputColumn
        End Get
        Set(ByVal value As String)
            _inputColumn = value
        End Set
    End Property


    Public Property DestinationColumn() As String
        Get
            Return _destinationColumn
        End Get
        Set(ByVal value As String)
            _destinationColumn = value
        End Set
    End Property
    ''' <summary>
    ''' The ID is typed as a string rather than a number, so any conversion is left to the caller.
    ''' </summary>
    Public Property InputColumnID() As String
        Get
            Return _inputColumnID
        End Get
        Set(ByVal value As String)
            _inputColumnID = value
        End Set
    End Property

    Public Property IsKey() As Boolean
        Get
            Return _isKey
        End Get
        Set(ByVal value As Boolean)
            _isKey = value
        End Set
    End Property

    Public Property IsDestinationIdentity() As Boolean
        Get
            Return _isDestinationIdentity
        End Get
        Set(ByVal value As Boolean)
            _isDestinationIdentity = value
        End Set
    End Property

End Class
