' Describes one output column of the address parse component as a plain mutable record: the
' address field it takes data from, the action to apply, the output name, the SSIS data type with
' its length and code page, and the pipeline ID. Fields start empty, with Add_New_Column as the
' action, zero length and code page, and an ID of -1 until one is supplied through the constructor
' or the ID setter. No property checks or converts the value it is given.
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace AddressParseTransform

    ''' <summary>
    ''' The Serializable mark lets runtime serializers copy instances field by field, and the empty
    ''' constructor lets an instance be created first and then filled through the setters.
    ''' </summary>
    <Serializable()> _
    Public Class OutputColumn
        Private mAddressColumnName As String = System.String.Empty
        Private mAction As Enums.AddressOutputColumnAction = Enums.AddressOutputColumnAction.Add_New_Column
        Private mOutputColumnName As String = System.String.Empty
        ''' <summary>
        ''' Has no initializer, so this holds the DataType enum's zero value until the constructor
        ''' or the setter assigns one.
        ''' </summary>
        Private mColumnDataType As DataType
        Private mColumnLength As Integer = 0
        Private mCodePage As Integer = 0
        Private mID As Integer = -1

        Public Sub New()

        End Sub

        ''' <summary>
        ''' The arguments come in a different order from the fields: length and code page precede
        ''' the data type, and the column ID is last, so positional callers must follow this
        ''' signature.
        ''' </summary>
        Public Sub New(ByVal addressColumnName As String, ByVal action As Enums.AddressOutputColumnAction, ByVal outputColumnName As String, _
                       ByVal columnLength As Integer, ByVal codePage As Integer, ByVal columnDataType As DataType, _
                       ByVal columnID As Integer)
            MyBase.New()
            mAddressColumnName = addressColumnName
            mAction = action
            mOutputColumnName = outputColumnName
            mColumnLength = columnLength
            mCodePage = codePage
            mColumnDataType = columnDataType
            mID = columnID
        End Sub

        Public Property ID() As Integer
            Get
                Return mID
            End Get
            Set(ByVal value As Integer)
                mID = value
            End Set
        End Property

        Public Property AddressColumnName() As String
            Get
                Return mAddressColumnName
            End Get
            Set(ByVal value As String)
                mAddressColumnName = value
            End Set
        End Property

        Public Property [Action]() As Enums.AddressOutputColumnAction
            Get
                Return mAction
            End Get
            Set(ByVal value As Enums.AddressOutputColumnAction)
                mAction = value
            End Set
        End Property

        Public Property OutputColumnName() As String
            Get
                Return mOutputColumnName
            End Get
            Set(ByVal value As String)
                mOutputColumnName = value
            End Set
        End Property
        Public Property ColumnDataType() As DataType
            Get
                Return mColumnDataType
            End Get
            Set(ByVal value As DataType)
                mColumnDataType = value
            End Set
        End Property
        Public Property ColumnLength() As Integer
            Get
                Return mColumnLength
            End Get
            Set(ByVal value As Integer)
                mColumnLength = value
            End Set
        End Property
        Public Property CodePage() As Integer
            Get
                Return mCodePage
            End Get
            Set(ByVal value As Integer)
                mCodePage = value
            End Set
        End Property

    End Class

End Namespace
