' Describes one configurable parameter of a cleansing action: its binding type, name, data type
' and value, plus UI hints such as display name and lookup lists. A value bound to a column is a
' string of the form "#<lineageID>|<name>". GetColumnValueFromNameAndID builds that string, and
' the two shared parsers split it apart again. GetColID and GetColName apply those parsers to the
' instance's Value. Clone assigns every field to a new instance, but Value stays the same object
' reference.
Namespace DataCleansingTransform
	<Serializable()> _
	Public Class DataCleansingActionParameter
		Implements ICloneable

#Region " Members "

		Private _mBindingType As Enums.ParameterTypeEnum = Enums.ParameterTypeEnum.Direct
		Private _mName As String
		Private _mDataType As String
		Private _mValue As Object
		Private _mDescription As String
		Private _mAllowBlank As Boolean
		Public BufferColumnIndex As Integer
		Public LookupValues As String
		Public LookupDel As String
		Public DisplayName As String
		Public IsLookupReadOnly As Boolean
		''' <summary>
		''' Starts as an empty string, while the other public string fields start as Nothing.
		''' </summary>
		Public AllowedBindingTypes As String = ""
		Public IsValueCached As Boolean = True
		''' <summary>
		''' Separator between the lineage ID and the column name in a column value string.
		''' </summary>
		Private Const PIPESTR As Char = "|"c

#End Region

#Region " Constructor "

		''' <summary>
		''' Chains to the four-argument constructor and then sets AllowBlank; the shorter overload
		''' leaves AllowBlank False.
		''' </summary>
		Public Sub New(ByVal pBindingType As Enums.ParameterTypeEnum, ByVal pName As String, ByVal pDataType As String, ByVal pValue As Object, ByVal pAllowBlank As Boolean)
			Me.New(pBindingType, pName, pDataType, pValue)
			AllowBlank = pAllowBlank
		End Sub

		Public Sub New(ByVal pBindingType As Enums.ParameterTypeEnum, ByVal pName As String, ByVal pDataType As String, ByVal pValue As Object)
			Me.BindingType = pBindingType
			Me.DataType = pDataType
			Me.Name = pName
			Me.Value = pValue
		End Sub

#End Region

#Region " Methods "

		Public Function Clone() As Object Implements System.ICloneable.Clone
			Dim o As New DataCleansingActionParameter(Me.BindingType, Me.Name, Me.DataType, Me.Value, Me.AllowBlank)
			o.BufferColumnIndex = Me.BufferColumnIndex
			o.Description = Me.Description
			o.DisplayName = Me.DisplayName
			o.IsLookupReadOnly = Me.IsLookupReadOnly
			o.AllowedBindingTypes = Me.AllowedBindingTypes
			o.IsValueCached = Me.IsValueCached
			o.LookupDel = Me.LookupDel
			o.LookupValues = Me.LookupValues
			Return o
		End Function


		''' <summary>
		''' Reads the lineage ID from a value such as "#42|Amount": it splits at the pipe, takes
		''' "#42", removes every '#' and converts the rest, giving 42. Null, empty or "Unknown" give
		''' 0. Any other text before the pipe that is not an integer makes Convert.ToInt32 throw.
		''' </summary>
		Public Shared Function GetColumnIDFromValueString(ByVal sValueString As String) As Integer
			If String.IsNullOrEmpty(sValueString) OrElse sValueString = "Unknown" Then
				Return 0
			Else
				Return Convert.ToInt32(sValueString.Split(PIPESTR)(0).Replace("#", ""))
			End If
		End Function

		''' <summary>
		''' Returns the text after the first pipe, so "#42|Amount" gives "Amount". A string with no
		''' pipe comes back whole, and text after a second pipe is dropped. Null or empty input
		''' gives Nothing.
		''' </summary>
		Public Shared Function GetColumnNameFromValueString(ByVal sValueString As String) As String
			If String.IsNullOrEmpty(sValueString) Then
				Return Nothing
			Else
				Dim arrStr() As String = sValueString.Split(PIPESTR)
				If arrStr.Length > 1 Then
					Return arrStr(1)
				Else
					Return arrStr(0)
				End If
			End If
		End Function

		''' <summary>
		''' Inverse of the two parsers: 42 and "Amount" give "#42|Amount". Invariant culture keeps
		''' the number free of culture-specific formatting.
		''' </summary>
		Public Shared Function GetColumnValueFromNameAndID(ByVal pLineageID As Integer, ByVal pColumnName As String) As String
			Return String.Format(Globalization.CultureInfo.InvariantCulture, "#{0}{1}{2}", pLineageID, PIPESTR, pColumnName)
		End Function

		''' <summary>
		''' Value must not be Nothing here, because calling ToString on it would throw; GetColName
		''' has the same precondition.
		''' </summary>
		Public Function GetColID() As Integer
			Return DataCleansingActionParameter.GetColumnIDFromValueString(Me.Value.ToString)
		End Function

		Public Function GetColName() As String
			Return DataCleansingActionParameter.GetColumnNameFromValueString(Me.Value.ToString)
		End Function

#End Region

#Region " Properites "

		Public Property Description() As String
			Get
				Return _mDescription
			End Get
			Set(ByVal value As String)
				_mDescription = value
			End Set
		End Property

		Public Property Name() As String
			Get
				Return _mName
			End Get
			Set(ByVal value As String)
				_mName = value
			End Set
		End Property

		Public Property AllowBlank() As Boolean
			Get
				Return _mAllowBlank
			End Get
			Set(ByVal value As Boolean)
				_mAllowBlank = value
			End Set
		End Property

		Public Property DataType() As String
			Get
				Return _mDataType
			End Get
			Set(ByVal value As String)
				_mDataType = value
			End Set
		End Property

		Public Property Value() As Object
			Get
				Return _mValue
			End Get
			Set(ByVal value As Object)
				_mValue = value
			End Set
		End Property

		Public Property BindingType() As Enums.ParameterTypeEnum
			Get
				Return _mBindingType
			End Get
			Set(ByVal value As Enums.ParameterTypeEnum)
				_mBindingType = value
			End Set
		End Property
#End Region

	End Class

End Namespace
