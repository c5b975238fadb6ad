' Holds the lineage ID, name, data type text and length of one column. ToString renders these in a
' compact form that can be concatenated.
Namespace ErrorOutputDescription
    Public Class ColumnInfo
        #Region " Attributes "
        ''' <summary>
        ''' Defaults are zero and empty strings, so the parameterless constructor gives a ColumnInfo
        ''' whose ToString is "#0:::0;".
        ''' </summary>
        Private _lineageId As Integer = 0
		Private _name As String = ""
		Private _dataType As String = ""
		Private _length As Integer = 0
        #End Region

        #Region " Constructors "
        Public Sub New() 
		End Sub

        ''' <summary>
        ''' Copies the four values as given, with no checks.
        ''' </summary>
        Public Sub New(ByVal LineageID As Integer, ByVal Name As String, ByVal DataType As String, ByVal Length As Integer)
            _lineageId = LineageID
            _name = Name
            _dataType = DataType
            _length = Length
        End Sub
        #End Region

        #Region " Public Properties "
        Public Property LineageID() As Integer
            Get
                Return _lineageId
            End Get
            Set(ByVal Value As Integer)
                _lineageId = Value
            End Set
        End Property
        Public Property [Name]() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property
        Public Property [DataType]() As String
            Get
                Return _dataType
            End Get
            Set(ByVal Value As String)
                _dataType = Value
            End Set
        End Property
        Public Property [Length]() As Integer
            Get
                Return _length
            End Get
            Set(ByVal Value As Integer)
                _length = Value
            End Set
        End Property
        #End Region

        #Region " Public Methods "
        ''' <summary>
        ''' Produces "#lineage:name:type:length;". For example, 12, "City", "DT_STR" and 50 give
        ''' "#12:City:DT_STR:50;". Name or DataType set to Nothing makes this throw, and a name
        ''' containing ":" or ";" makes the text ambiguous.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "#" & _lineageId.ToString() & ":" & _name.ToString() & ":" & _dataType.ToString() & ":" & _length.ToString() & ";"
        End Function
        #End Region
    End Class
End Namespace
