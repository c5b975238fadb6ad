''' <summary>
''' Holds one pairing of an input column with a destination column, plus flags for whether the pair
''' is part of the key and whether the destination column is an identity column. Names start empty
''' and flags start False, so an unset mapping reads as empty text rather than Nothing.
''' </summary>
Public Class ColumnMapping

    Private mInputColumn As String = String.Empty
    Private mDestinationColumn As String = String.Empty
    Private mIsKey As Boolean = False
    Private mIsDestinationIdentify As Boolean = False

    Property InputColumn() As String
        Get
            Return mInputColumn
        End Get
        Set(ByVal value As String)
            mInputColumn = value
        End Set
    End Property
    Property DestinationColumn() As String
        Get
            Return mDestinationColumn
        End Get
        Set(ByVal value As String)
            mDestinationColumn = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other properties, this auto-property has no initializer, so it stays Nothing
    ''' until assigned.
    ''' </summary>
    Property InputColumnID() As String

    Property IsKey() As Boolean
        Get
            Return mIsKey
        End Get
        Set(ByVal value As Boolean)
            mIsKey = value

        End Set
    End Property


    Property IsDestinationIdentity() As Boolean
        Get
            Return mIsDestinationIdentify
        End Get
        Set(ByVal value As Boolean)
            mIsDestinationIdentify = value
        End Set
    End Property

End Class
