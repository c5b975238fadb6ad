''' <summary>
''' Describes one column by name, data type, length, code page, scale, precision and description,
''' and turns that description into SQL Server column type text. The full constructor stores its
''' arguments through properties whose accessors only read and write backing fields. The shared
''' GetSQLServerDataType then reads DataType, plus Length or Precision and Scale for the sized
''' types, to build the result. The class is marked Serializable, so these fields travel with an
''' instance when it is serialized.
''' </summary>
<Serializable()> _
Public Class ColumnBase

    Private mName As String = String.Empty

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal avalue As String)
            mName = avalue
        End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its initializer: an empty Name, zero sizes, and a DataType of 0. No
    ''' DataTypeEnum member has the value 0, so GetSQLServerDataType returns an empty string for
    ''' such a column until DataType is set.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Description is not among the parameters and stays empty; the order of the assignments does
    ''' not matter because each setter only stores its value.
    ''' </summary>
    Public Sub New(ByVal pName As String, ByVal pDataType As Enums.DataTypeEnum, ByVal pLength As Integer, ByVal pCodePage As Integer, ByVal pScale As Integer, ByVal pPrecision As Integer)

        Name = pName
        Length = pLength
        DataType = pDataType
        CodePage = pCodePage
        Scale = pScale
        Precision = pPrecision

    End Sub

    ''' <summary>
    ''' Read only for DT_DECIMAL and DT_NUMERIC, as the first number in numeric(precision,scale).
    ''' </summary>
    Private mPrecision As Integer = 0
    Public Property Precision() As Integer
        Get
            Return mPrecision
        End Get
        Set(ByVal avalue As Integer)
            mPrecision = avalue
        End Set
    End Property

    Private mScale As Integer = 0
    Public Property Scale() As Integer
        Get
            Return mScale
        End Get
        Set(ByVal avalue As Integer)
            mScale = avalue
        End Set
    End Property

    Private mDataType As Enums.DataTypeEnum
    Public Property DataType() As Enums.DataTypeEnum
        Get
            Return mDataType
        End Get
        Set(ByVal avalue As Enums.DataTypeEnum)
            mDataType = avalue
        End Set
    End Property

    ''' <summary>
    ''' Read only for DT_BYTES, DT_STR and DT_WSTR and written into the type unchanged, so a DT_WSTR
    ''' column with Length 50 becomes nvarchar(50).
    ''' </summary>
    Private mLength As Integer = 0
    Public Property Length() As Integer
        Get
            Return mLength
        End Get
        Set(ByVal avalue As Integer)
            mLength = avalue
        End Set
    End Property

    ''' <summary>
    ''' GetSQLServerDataType does not read this value, so DT_STR maps to varchar(n) whatever the
    ''' code page.
    ''' </summary>
    Private mCodePage As Integer = 0
    Public Property CodePage() As Integer
        Get
            Return mCodePage
        End Get
        Set(ByVal avalue As Integer)
            mCodePage = avalue
        End Set
    End Property

    Private mDescription As String = String.Empty
    Public Property Description() As String
        Get

            ' Turns a Nothing stored through the setter into String.Empty, so readers never get
            ' Nothing back.
            If String.IsNullOrEmpty(mDescription) Then Return String.Empty
            Return mDescription

        End Get
        Set(ByVal avalue As String)
            mDescription = avalue
        End Set
    End Property

    ''' <summary>
    ''' col must not be Nothing, since its DataType is read at once.
    ''' </summary>
    Shared Function GetSQLServerDataType(ByVal col As ColumnBase) As String

        Dim result As String

        Select Case col.DataType
            Case Enums.DataTypeEnum.DT_BOOL
                result = "bit"
            Case Enums.DataTypeEnum.DT_BYTES
                result = String.Concat("varbinary(",
               col.Length.ToString(), ")")
            Case Enums.DataTypeEnum.DT_CY
                result = "money"
            Case Enums.DataTypeEnum.DT_DATE
                result = "datetime"
            Case Enums.DataTypeEnum.DT_DBDATE
                result = "date"
            Case Enums.DataTypeEnum.DT_DBTIME
                result = "time"
            Case Enums.DataTypeEnum.DT_DBTIMESTAMP
                result = "datetime"
            Case Enums.DataTypeEnum.DT_DBTIME2
                result = "time"
            Case Enums.DataTypeEnum.DT_DBTIMESTAMP2
                result = "datetime2"
            Case Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
                result = "datetimeoffset"
            Case Enums.DataTypeEnum.DT_DECIMAL
                ' Decimal and numeric share one mapping, so Precision 18 and Scale 2 give
                ' numeric(18,2).
                result = String.Concat("numeric(",
               col.Precision.ToString(), ",", col.Scale.ToString(), ")")
            Case Enums.DataTypeEnum.DT_GUID
                result = "uniqueidentifier"
            ' The signed one-byte type is widened to smallint because SQL Server's tinyint holds
            ' only 0 to 255. The unsigned types below likewise move up one size, except DT_UI8,
            ' which stays bigint because there is no wider integer type.
            Case Enums.DataTypeEnum.DT_I1
                result = "smallint"
            Case Enums.DataTypeEnum.DT_I2
                result = "smallint"
            Case Enums.DataTypeEnum.DT_I4
                result = "int"
            Case Enums.DataTypeEnum.DT_I8
                result = "bigint"
            Case Enums.DataTypeEnum.DT_IMAGE
                result = "image"
            Case Enums.DataTypeEnum.DT_NTEXT
                result = "ntext"
            Case Enums.DataTypeEnum.DT_NUMERIC
                result = String.Concat("numeric(",
               col.Precision.ToString(), ",", col.Scale.ToString(), ")")
            Case Enums.DataTypeEnum.DT_R4
                result = "real"
            Case Enums.DataTypeEnum.DT_R8
                result = "float"
            Case Enums.DataTypeEnum.DT_STR
                result = String.Concat("varchar(",
               col.Length.ToString(), ")")
            Case Enums.DataTypeEnum.DT_TEXT
                result = "text"
            Case Enums.DataTypeEnum.DT_UI1
                result = "tinyint"
            Case Enums.DataTypeEnum.DT_UI2
                result = "int"
            Case Enums.DataTypeEnum.DT_UI4
                result = "bigint"
            Case Enums.DataTypeEnum.DT_UI8
                result = "bigint"
            Case Enums.DataTypeEnum.DT_WSTR
                result = String.Concat("nvarchar(",
               col.Length.ToString(), ")")
            ' DT_FILETIME and any unlisted value, such as the 0 left by the parameterless
            ' constructor, give an empty string rather than an error.
            Case Else
                result = String.Empty
        End Select

        Return result
    End Function

End Class
