' Holds three settable values for one output column, a name, an expression flag and a query index,
' each property storing and returning its field unchecked.
Namespace SalesForceSource

    Friend Class SalesForceOutputColumn
        ''' <summary>
        ''' Starts empty, not Nothing, so an unset ColumnName reads as an empty string.
        ''' </summary>
        Private mColumnName As String = String.Empty
        Private mIsExpression As Boolean = False
        ''' <summary>
        ''' Stays 0 until set; the setter takes any integer, negatives included, with no range
        ''' check.
        ''' </summary>
        Private mIndexInQuery As Integer = 0

        Public Property ColumnName() As String
            Get
                Return (Me.mColumnName)
            End Get
            Set(ByVal Value As String)
                Me.mColumnName = Value
            End Set
        End Property

        Public Property IsExpression() As Boolean
            Get
                Return Me.mIsExpression
            End Get
            Set(ByVal Value As Boolean)
                Me.mIsExpression = Value
            End Set
        End Property

        Public Property IndexInQuery() As Integer
            Get
                Return Me.mIndexInQuery
            End Get
            Set(ByVal Value As Integer)
                Me.mIndexInQuery = Value
            End Set
        End Property

    End Class
End Namespace
