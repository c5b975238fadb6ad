' Holds one column's lineage ID, name, data type name and length, and renders them as a compact
' delimited token.
Namespace ErrorOutputDescription
    Public Class ColumnInfo
        ''' <summary>
        ''' Strings start empty rather than Nothing, because ToString calls ToString on Name and
        ''' DataType.
        ''' </summary>
        Public Sub New()
            _LineageID = 0
            _Name = ""
            _DataType = ""
            _Length = 0
        End Sub

        Public Sub New(LineageID As Integer, Name As String, DataType As String, Length As Integer)
            _LineageID = LineageID
            _Name = Name
            _DataType = DataType
            _Length = Length
        End Sub

        Private _LineageID As Integer
        Private _Name As String
        Private _DataType As String
        Private _Length As Integer

        Public Property LineageID() As Integer
            Get
                Return _LineageID
            End Get
            Set(value As Integer)
                _LineageID = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(value As String)
                _Name = value
            End Set
        End Property

        Public Property DataType() As String
            Get
                Return _DataType
            End Get
            Set(value As String)
                _DataType = value
            End Set
        End Property

        Public Property Length() As Integer
            Get
                Return _Length
            End Get
            Set(value As Integer)
                _Length = value
            End Set
        End Property

        ''' <summary>
        ''' Produces "#lineage:name:type:length;". For example, lineage 12, name "Qty", type "DT_I4"
        ''' and length 0 give "#12:Qty:DT_I4:0;", and the trailing ";" separates entries when
        ''' several are concatenated.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "#" & _LineageID.ToString() & ":" & _Name.ToString() & ":" & _DataType.ToString() & ":" & _Length.ToString() & ";"
        End Function

    End Class
End Namespace
