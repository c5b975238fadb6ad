''' <summary>
''' Describes one parameter of an OLE DB command: its command text, output column and variables,
''' type, direction, input value and value mapping. Each value sits in a plain field behind a
''' property. Items compare by input value alone.
''' </summary>
Public Class OpenRowsetParameterItem
	Implements IComparable(Of OpenRowsetParameterItem)

#Region "Member Variables"
	Private mOleDBCommand As String
	Private mOutputColumnName As String
	Private mOutputVariables As String
	Private mParameterType As String
	Private mInputValue As String
	Private mTypeMapping As String
	Private mParameterDirection As OpenRowsetParameterDirection

#End Region

#Region "Initialization"
	''' <summary>
	''' Every string field except mOutputColumnName is set to empty, so that one stays Nothing until
	''' assigned. mParameterDirection keeps the enum's zero value.
	''' </summary>
	Public Sub New()
		mOleDBCommand = String.Empty
		mOutputVariables = String.Empty
		mParameterType = String.Empty
		mInputValue = String.Empty
		mTypeMapping = String.Empty
	End Sub
#End Region

#Region "Properties"
	Public Property OleDBCommand() As String
		Get
			Return (mOleDBCommand)
		End Get
		Set(ByVal value As String)
			mOleDBCommand = value
		End Set
	End Property

	Public Property OutputColumnName() As String
		Get
			Return (mOutputColumnName)
		End Get
		Set(ByVal Value As String)
			mOutputColumnName = Value
		End Set
	End Property

	Public Property OutputVariables() As String
		Get
			Return (mOutputVariables)
		End Get
		Set(ByVal Value As String)
			mOutputVariables = Value
		End Set
	End Property

	Public Property ParameterDirection() As OpenRowsetParameterDirection
		Get
			Return (mParameterDirection)
		End Get
		Set(ByVal value As OpenRowsetParameterDirection)
			mParameterDirection = value
		End Set
	End Property

	Public Property ParameterType() As String
		Get
			Return (mParameterType)
		End Get
		Set(ByVal Value As String)
			mParameterType = Value
		End Set
	End Property

	''' <summary>
	''' ValueMapping reads and writes mTypeMapping, so the field and the property differ in name.
	''' </summary>
	Public Property ValueMapping() As String
		Get
			Return (mTypeMapping)
		End Get
		Set(ByVal value As String)
			mTypeMapping = value
		End Set
	End Property

	Public Property InputValue() As String
		Get
			Return (mInputValue)
		End Get
		Set(ByVal Value As String)
			mInputValue = Value
		End Set
	End Property

#End Region

#Region "Methods"

	''' <summary>
	''' Returns only 0 or 1, never a negative number. Input values are compared ignoring case under
	''' the current culture, so "abc" against "ABC" gives 0 and "abc" against "abd" gives 1 in
	''' either direction. A Nothing input value and an empty one count as different. Passing Nothing
	''' as other throws a NullReferenceException when its InputValue is read.
	''' </summary>
	Public Overloads Function CompareTo(ByVal other As OpenRowsetParameterItem) As Integer Implements IComparable(Of OpenRowsetParameterItem).CompareTo
		Dim retVal As Integer = 0

		If (String.Compare(mInputValue, other.InputValue, StringComparison.CurrentCultureIgnoreCase) <> 0) Then
			retVal = 1
		End If

		Return retVal

	End Function

#End Region

End Class
