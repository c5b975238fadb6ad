' Describes one parameter of a cleansing action: its binding type, name, data type, value, blank
' rule and lookup display settings, and it can be cloned field by field. The shared helpers build
' and split strings of the form "id|name", and GetColID and GetColName apply them to the
' instance's own Value.
Namespace DataCleansingTransform
    <Serializable()> _
    Public Class DataCleansingActionParameter
        Implements ICloneable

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
        ''' These are defaults for fields the constructors do not set: no allowed binding types
        ''' listed, and values cached.
        ''' </summary>
        Public AllowedBindingTypes As String = ""
        Public IsValueCached As Boolean = True


        ''' <summary>
        ''' Separates the column ID from the column name in a value string.
        ''' </summary>
        Private Const ValueSap As Char = "|"c

        ''' <summary>
        ''' Copies every field, passing five values to the constructor and setting the remaining
        ''' eight through the initializer, so a new field must be added here to survive cloning.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return New DataCleansingActionParameter(Me.BindingType, Me.Name, Me.DataType, Me.Value, Me.AllowBlank) With {.BufferColumnIndex = Me.BufferColumnIndex, .Description = Me.Description, .DisplayName = Me.DisplayName, .IsLookupReadOnly = Me.IsLookupReadOnly, .AllowedBindingTypes = Me.AllowedBindingTypes, .IsValueCached = Me.IsValueCached, .LookupDel = Me.LookupDel, .LookupValues = Me.LookupValues}
        End Function

        ''' <summary>
        ''' Value must not be Nothing, since ToString is called on it directly.
        ''' </summary>
        Public Function GetColID() As Integer
            Return GetColumnIDFromValueString(Me.Value.ToString)
        End Function
        Public Function GetColName() As String
            Return GetColumnNameFromValueString(Me.Value.ToString)
        End Function

        ''' <summary>
        ''' Chains to the four-argument constructor, then sets AllowBlank, which otherwise stays
        ''' False.
        ''' </summary>
        Public Sub New(pBindingType As Enums.ParameterTypeEnum, pName As String, pDataType As String, pValue As Object, pAllowBlank As Boolean)
            Me.New(pBindingType, pName, pDataType, pValue)
            AllowBlank = pAllowBlank


        End Sub
        Public Sub New(pBindingType As Enums.ParameterTypeEnum, pName As String, pDataType As String, pValue As Object)
            Me.BindingType = pBindingType
            Me.DataType = pDataType
            Me.Name = pName
            Me.Value = pValue
        End Sub

        Public Property BindingType() As Enums.ParameterTypeEnum
            Get
                Return _mBindingType
            End Get
            Set(value As Enums.ParameterTypeEnum)
                _mBindingType = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the part before the first | as an integer: "12|Amount" gives 12, "7" gives 7,
        ''' and empty or "Unknown" gives 0. A non-numeric first part makes Convert.ToInt32 throw.
        ''' </summary>
        Public Shared Function GetColumnIDFromValueString(sValueString As String) As Integer

            If String.IsNullOrEmpty(sValueString) OrElse sValueString = "Unknown" Then
                Return 0
            End If
            Return Convert.ToInt32(sValueString.Split(ValueSap)(0))
        End Function
        ''' <summary>
        ''' Returns the second |-separated part, or the whole string when there is no separator:
        ''' "12|Amount" gives "Amount", "Amount" gives "Amount", and "1|a|b" gives "a". Empty input
        ''' gives Nothing.
        ''' </summary>
        Public Shared Function GetColumnNameFromValueString(sValueString As String) As String
            If String.IsNullOrEmpty(sValueString) Then
                Return Nothing
            End If

            Dim sSplit() As String = sValueString.Split(ValueSap)

            If sSplit.Length > 1 Then

                Return sSplit(1)
            Else
                Return sSplit(0)
            End If

        End Function
        ''' <summary>
        ''' Inverse of the two parsers: 12 and "Amount" give "12|Amount". A name containing | is cut
        ''' at that character when read back.
        ''' </summary>
        Public Shared Function GetColumnValueFromNameAndID(pLineageID As Integer, pColumnName As String) As String

            Return pLineageID & "|" & pColumnName
        End Function
        Public Property Description() As String
            Get
                Return _mDescription
            End Get
            Set(value As String)
                _mDescription = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return _mName
            End Get
            Set(value As String)
                _mName = value
            End Set
        End Property
        Public Property AllowBlank() As Boolean
            Get
                Return _mAllowBlank
            End Get
            Set(value As Boolean)
                _mAllowBlank = value
            End Set
        End Property
        Public Property DataType() As String
            Get
                Return _mDataType
            End Get
            Set(value As String)
                _mDataType = value
            End Set
        End Property

        Public Property Value() As Object
            Get
                Return _mValue
            End Get
            Set(value As Object)
                _mValue = value
            End Set
        End Property
    End Class
End Namespace
