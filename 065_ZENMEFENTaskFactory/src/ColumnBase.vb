Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime


#Region "Column Mapping Classes"
''' <summary>
'''     A base class for the column classes. Exists mainly to allow access to the common properties without
'''     regards to the specific type of column that is actually being used.
''' </summary>
<Serializable()> _
Public Class ColumnBase
	Private mName As String = String.Empty
	Private mDataType As Enums.DataTypeEnum
	Private mLength As Integer = 0
	Private mCodePage As Integer = 0
	Private mDescription As String = String.Empty
	Private mPrecision As Integer = 0
	Private mScale As Integer = 0
	''' <summary>
	'''     the default constructor
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	'''     Constructor
	''' </summary>
	Public Sub New(pName As String, pDataType As Enums.DataTypeEnum, pLength As Integer, pCodePage As Integer, pScale As Integer, pPrecision As Integer)
		' Scale comes before Precision in the parameter list, which is easy to swap by
		' mistake. Description is not set here and stays empty.
		Name = pName
		Length = pLength
		DataType = pDataType
		CodePage = pCodePage
		Scale = pScale
		Precision = pPrecision
	End Sub

	''' <summary>
	'''     The User supplied name for this column. This is shown to the user in a grid.
	''' </summary>
	Public Property Name() As String
		Get
			Return mName
		End Get
		Set(value As String)
			mName = value
		End Set
	End Property

	Public Property Precision() As Integer
		Get
			Return mPrecision
		End Get
		Set(value As Integer)
			mPrecision = value
		End Set
	End Property
	Public Property Scale() As Integer
		Get
			Return mScale
		End Get
		Set(value As Integer)
			mScale = value
		End Set
	End Property
	''' <summary>
	'''		DTS Data type: partially copied from the enumeration from DataTypeEnum
	'''		NOTE: Please do not change the values for the existing members. New members
	'''		with unique values may be added when deemed necessary, but we don't want to
	'''		break compatibility with old saved versions of FT
	''' </summary>
	Public Property DataType() As Enums.DataTypeEnum
		Get
			Return mDataType
		End Get
		Set(value As Enums.DataTypeEnum)
			mDataType = value
		End Set
	End Property

	''' <summary>
	'''     only applies to some datatypes.
	''' </summary>
	Public Property Length() As Integer
		Get
			Return mLength
		End Get
		Set(value As Integer)
			mLength = value
		End Set
	End Property

	''' <summary>
	'''     Code page of string/text columns
	''' </summary>
	Public Property CodePage() As Integer
		Get
			Return mCodePage
		End Get
		Set(value As Integer)
			mCodePage = value
		End Set
	End Property

	''' <summary>
	'''     Used to allow the user to describe what they are doing with this column. This has no effect on operations,
	'''     just helps alot.
	''' </summary>
	Public Property Description() As String
		Get
			' Description never returns Nothing, even after being set to Nothing.
			If String.IsNullOrEmpty(mDescription) Then
				Return String.Empty
			End If
			Return mDescription
		End Get
		Set(value As String)
			mDescription = value
		End Set
	End Property

	''' <summary>
	''' Returns the SQL Server type name for the column's DataType. Sized types take their size
	''' from the column: DT_WSTR with Length 50 gives "nvarchar(50)", and DT_DECIMAL with
	''' Precision 18 and Scale 2 gives "numeric(18,2)". Any type not listed gives an empty
	''' string, so callers must check for it. col must not be Nothing.
	''' </summary>
	Public Shared Function GetSQLServerDataType(col As ColumnBase) As String
		Select Case col.DataType
			Case Enums.DataTypeEnum.DT_BOOL
				Return "bit"
			Case Enums.DataTypeEnum.DT_BYTES
				' Length is written into the type text unchecked, so it must already hold the
				' intended size.
				Return String.Concat("varbinary(", col.Length.ToString(), ")")
			Case Enums.DataTypeEnum.DT_CY
				Return "money"
			Case Enums.DataTypeEnum.DT_DATE
				Return "datetime"
			Case Enums.DataTypeEnum.DT_DBDATE
				Return "date"
			Case Enums.DataTypeEnum.DT_DBTIME
				Return "time"
			Case Enums.DataTypeEnum.DT_DBTIMESTAMP
				Return "datetime"
			Case Enums.DataTypeEnum.DT_DECIMAL
				Return String.Concat("numeric(", col.Precision.ToString(), ",", col.Scale.ToString(), ")")
			Case Enums.DataTypeEnum.DT_GUID
				Return "uniqueidentifier"
			' SQL Server tinyint is unsigned (0 to 255), so a signed one-byte value needs
			' smallint to hold its negative range.
			Case Enums.DataTypeEnum.DT_I1
				Return "smallint"
			Case Enums.DataTypeEnum.DT_I2
				Return "smallint"
			Case Enums.DataTypeEnum.DT_I4
				Return "int"
			Case Enums.DataTypeEnum.DT_I8
				Return "bigint"
			Case Enums.DataTypeEnum.DT_NUMERIC
				Return String.Concat("numeric(", col.Precision.ToString(), ",", col.Scale.ToString(), ")")
			Case Enums.DataTypeEnum.DT_R4
				Return "real"
			Case Enums.DataTypeEnum.DT_R8
				Return "float"
			Case Enums.DataTypeEnum.DT_STR
				Return String.Concat("varchar(", col.Length.ToString(), ")")
			' Unsigned types go to a SQL type that holds their full range: DT_UI1 to tinyint,
			' DT_UI2 (up to 65535) to int, and DT_UI4 to bigint.
			Case Enums.DataTypeEnum.DT_UI1
				Return "tinyint"
			Case Enums.DataTypeEnum.DT_UI2
				Return "int"
			Case Enums.DataTypeEnum.DT_UI4
				Return "bigint"
			Case Enums.DataTypeEnum.DT_UI8
				Return "bigint"
			Case Enums.DataTypeEnum.DT_WSTR
				Return String.Concat("nvarchar(", col.Length.ToString(), ")")
			Case Enums.DataTypeEnum.DT_DBTIME2
				Return "time"
			Case Enums.DataTypeEnum.DT_DBTIMESTAMP2
				Return "datetime2"
			Case Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
				Return "datetimeoffset"
			Case Enums.DataTypeEnum.DT_IMAGE
				Return "image"
			Case Enums.DataTypeEnum.DT_NTEXT
				Return "ntext"
			Case Enums.DataTypeEnum.DT_TEXT
				Return "text"
			Case Else
				Return String.Empty
		End Select
	End Function
End Class
#End Region
