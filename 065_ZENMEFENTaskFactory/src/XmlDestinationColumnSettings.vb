' Describes one input column for the XML destination. Its name, data type, length, lineage ID, key
' flag and element flag are fixed at construction. Output choices such as inclusion, XML name,
' order, null handling and character cleaning can be changed afterwards. The five-argument
' constructor forwards to the six-argument one, so both set the same fields.
Imports ZENMEFEN.TaskFactory
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Friend Class XmlDestinationColumnSettings

    ''' <summary>
    ''' Forwards with keyFlag False, so columns built this way are never keys.
    ''' </summary>
    Public Sub New(name As String,
                   columnType As DataType,
                   columnLength As Integer,
                   elementFlag As Boolean,
                   lineage As Integer)
        Me.New(name, columnType, columnLength, elementFlag, lineage, False)
    End Sub

    ''' <summary>
    ''' Only the identity fields are set here; IncludeInOutput, Selected and CleanCharacters start
    ''' False, OutputOrder 0, XmlName empty and NullOption at the enum's zero value until assigned.
    ''' </summary>
    Public Sub New(name As String,
                   columnType As DataType,
                   columnLength As Integer,
                   elementFlag As Boolean,
                   lineage As Integer,
                   keyFlag As Boolean)

        _columnName = name
        _columnDataType = columnType
        _isElement = elementFlag
        _length = columnLength
        _isKey = keyFlag
        _lineageId = lineage
    End Sub

    ''' <summary>
    ''' Starts empty and is not derived from the column name.
    ''' </summary>
    Private _xmlName As String = String.Empty

    Private _lineageId As Integer = 0

    Public ReadOnly Property LineageId(
                           ) As Integer
        Get
            Return _lineageId
        End Get
    End Property

    Public Property IncludeInOutput() As Boolean
        Get
            Return _includeInOutput
        End Get
        Set(value As Boolean)
            _includeInOutput = value
        End Set
    End Property
    Public Property CleanCharacters() As Boolean
        Get
            Return _cleanCharacters
        End Get
        Set(value As Boolean)
            _cleanCharacters = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(value As Boolean)
            _selected = value
        End Set
    End Property

    Public Property NullOption(
                           ) As ZENMEFEN.TaskFactory.Enums.XmlDestinationNullOption
        Get
            Return _nullOption
        End Get
        Set(value As ZENMEFEN.TaskFactory.Enums.XmlDestinationNullOption)
            _nullOption = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0, so columns never given an order all share the same value.
    ''' </summary>
    Public Property OutputOrder() As Integer
        Get
            Return _outputOrder
        End Get
        Set(value As Integer)
            _outputOrder = value
        End Set
    End Property

    Public Property XmlName As String
        Get
            Return _xmlName
        End Get
        Set(value As String)
            _xmlName = value
        End Set
    End Property

    Public ReadOnly Property IsKey() As Boolean
        Get
            Return _isKey
        End Get
    End Property

    ''' <summary>
    ''' ReadOnly fields like this one are assigned only by the constructor, so a changed name or
    ''' type needs a new instance.
    ''' </summary>
    Private ReadOnly _columnName As String
    Public ReadOnly Property ColumnName() As String
        Get
            Return _columnName
        End Get
    End Property

    Private ReadOnly _columnDataType As DataType
    Public ReadOnly Property ColumnDataType() As DataType
        Get
            Return _columnDataType
        End Get
    End Property

    Private ReadOnly _isElement As Boolean
    Public ReadOnly Property IsElement() As Boolean
        Get
            Return _isElement
        End Get
    End Property

    Private ReadOnly _length As Integer
    Public ReadOnly Property Length() As Integer
        Get
            Return _length
        End Get
    End Property

    Private _includeInOutput As Boolean
    Private _selected As Boolean
    Private _cleanCharacters As Boolean


    Private _nullOption As ZENMEFEN.TaskFactory.Enums.XmlDestinationNullOption

    Private _outputOrder As Integer

    ''' <summary>
    ''' Set only by the six-argument constructor.
    ''' </summary>
    Private ReadOnly _isKey As Boolean

End Class
