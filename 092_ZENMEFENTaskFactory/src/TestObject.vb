' Holds a name and a DTS runtime data type over private fields. The parameterless constructor
' leaves Name as Nothing and DataType at the enum's default value.
Imports DTSRuntimeWraper = Microsoft.SqlServer.Dts.Runtime.Wrapper

Class TestObject
    Private _Name As String
    Private _DataType As DTSRuntimeWraper.DataType
    Public Sub New()

    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property DataType() As DTSRuntimeWraper.DataType
        Get
            Return _DataType
        End Get
        Set(ByVal value As DTSRuntimeWraper.DataType)
            _DataType = value
        End Set
    End Property
End Class
