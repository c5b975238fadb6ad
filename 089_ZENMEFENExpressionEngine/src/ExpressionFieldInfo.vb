' Holds the description of one field in an expression (a column, variable, connection or output)
' together with its parsed token tree and a test value for evaluating the expression.
' GetFlatTokenList walks the nested tokens depth-first to collect tokens of one type. The
' test-value members work as a chain: TestValueStr converts input to the field's data type,
' GetTestValue makes up a sample value when none is set, and GetTrimmedValue cuts it to Length.
' Naming members derive the bracket-quoted, sanitised and "User::" forms of Name used to build
' generated code and identifiers.
Imports System.Text.RegularExpressions
Imports System.Linq
Public Class ExpressionFieldInfo
    Public Property IsDataFlowExpr As Boolean = True
    Public Property NoReturnValue As Boolean
    Public Property CodePage As Integer
    Public Property ExpressionWithPlaceholders As String = String.Empty
    Public Property ExpressionWithBufferIndex As String = String.Empty
    Public Property ExpressionNew As String = String.Empty
    Public Property SourceComponent As String = String.Empty
    Public Property Expression As String
    Public Property Name As String = String.Empty
    Public Property IsUsed As Boolean
    Public Property IsConnection As Boolean
    Public Property IsOutput As Boolean
    Public Property IsVariableColumn As Boolean
    Public Property BufferIndex As Integer
    Public Property ErrorRowDisposition As Integer
    Public Property TruncateRowDisposition As Integer
    Public Property LineageID As Integer
    Public Property ISDatatype As Enums.SSISDataType
    Public Property Length As Integer
    Public Property Precision As Integer
    Public Property Scale As Integer
    Public Property OutputID As Integer
    Public Property SortOrder As Integer
    Public Property GroupBy As Boolean
    ''' <summary>
    ''' Like Tokens below, these dictionaries are never assigned here and stay Nothing unless the
    ''' caller sets them.
    ''' </summary>
    Public Property TokensVariables As Dictionary(Of String, Token)
    Public Property TokensFunctions As Dictionary(Of String, Token)
    Public Property TokensIdentifier As Dictionary(Of String, Token)
    Public Property TokensConnections As Dictionary(Of String, Token)

    ''' <summary>
    ''' Returns every identifier token at any nesting depth, in the same order as GetFlatTokenList.
    ''' </summary>
    Public Function GetFlatTokenListIdentifiers() As List(Of Token)
        Return Me.GetFlatTokenList(Enums.enumTokenType.value_identifier)
    End Function
    Public Property UsedConnections As List(Of ExpressionFieldInfo)
    Public Property UsedColumns As List(Of ExpressionFieldInfo)
    Public Property UsedVariables As List(Of ExpressionFieldInfo)
    Public Property Tokens As List(Of Token)
    ''' <summary>
    ''' Passing enumTokenType.None collects every token. The walk is pre-order: each parent is added
    ''' before its children. Tokens and every ChildTokens list must be non-null, while Nothing
    ''' entries inside a list are skipped.
    ''' </summary>
    Public Function GetFlatTokenList(ByVal tknType As Enums.enumTokenType) As List(Of Token)
        Dim list As New List(Of Token)
        For Each tkn As Token In Me.Tokens
            If tkn Is Nothing Then Continue For
            If tknType = Enums.enumTokenType.None OrElse tkn.TokenType = tknType Then
                list.Add(tkn)
            End If
            If tkn.ChildTokens.Count > 0 Then
                PopulateTokenListRecursive(list, tknType, tkn.ChildTokens)
            End If
        Next
        Return list
    End Function
    ''' <summary>
    ''' Appends into the caller's list instead of returning a new one, so all levels of the tree end
    ''' up in a single list.
    ''' </summary>
    Private Sub PopulateTokenListRecursive(ByVal list As List(Of Token), ByVal tknType As Enums.enumTokenType, ByVal childTokens As List(Of Token))
        For Each tkn As Token In childTokens
            If tkn Is Nothing Then Continue For
            If tknType = Enums.enumTokenType.None OrElse tkn.TokenType = tknType Then
                list.Add(tkn)
            End If
            If tkn.ChildTokens.Count > 0 Then
                PopulateTokenListRecursive(list, tknType, tkn.ChildTokens)
            End If
        Next
    End Sub

    Public Property NewSyntaxLanguage As Enums.enumExpressionLanguage
    Public Property CustomFunctionFound As Boolean
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Sets only the naming, type and expression members. The other flags keep their defaults,
    ''' including IsDataFlowExpr = True, which turns on length trimming in GetTrimmedValue.
    ''' </summary>
    Public Sub New(ByVal pName As String, ByVal pLineageID As Integer, ByVal pDatatype As Enums.SSISDataType, ByVal pLength As Integer, ByVal pPrecision As Integer, ByVal pScale As Integer, ByVal pExpression As String)
        Name = pName
        LineageID = pLineageID
        ISDatatype = pDatatype
        Length = pLength
        Precision = pPrecision
        Scale = pScale
        Expression = pExpression
    End Sub

    Private _TestValue As Object
    ''' <summary>
    ''' Setting this directly skips type conversion and leaves _IsNullSet unchanged, unlike
    ''' TestValueStr.
    ''' </summary>
    Public Property TestValue As Object
        Get
            Return _TestValue
        End Get
        Set(ByVal value As Object)
            _TestValue = value
        End Set
    End Property
    Public Function TestValue_IsNull() As Boolean
        Return If(_TestValue Is Nothing, True, False)
    End Function
    ''' <summary>
    ''' True only after TestValueStr was given the text NULL. It makes GetTestValue return Nothing
    ''' instead of generating a sample value.
    ''' </summary>
    Private _IsNullSet As Boolean
    ''' <summary>
    ''' Reads back "NULL" for a missing value. On write, any casing of "null" marks an explicit
    ''' NULL, while Nothing clears the value so a sample is generated later. Any other input is
    ''' converted by ISDatatype, so set ISDatatype first.
    ''' </summary>
    Public Property TestValueStr As Object
        Get
            If Me.TestValue_IsNull Then
                Return "NULL"
            Else
                Return _TestValue
            End If
        End Get
        Set(ByVal value As Object)
            _IsNullSet = False
            If value IsNot Nothing AndAlso value.ToString.ToUpper = "NULL" Then
                _IsNullSet = True
                _TestValue = Nothing
            ElseIf value Is Nothing Then
                _TestValue = Nothing
            Else
                _TestValue = GetSSISTypedValue(value, ISDatatype)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The target type comes from Me.ISDatatype. Its TypeCode name is prefixed with "System.", so
    ''' for example TypeCode.Int32 becomes "System.Int32" before it is passed to GetTypedValue.
    ''' </summary>
    Public Function GetSSISTypedValue(ByVal oVal As Object, ByVal isDtType As Enums.SSISDataType) As Object
        Dim clrType As TypeCode = ZENMEFEN.ExpressionEngine.ParserUtil.ConvertSSISBufferDataTypeToManagedType(Me.ISDatatype)
        Return ZENMEFEN.ExpressionEngine.ParserUtil.GetTypedValue(oVal, "System." & clrType.ToString)
    End Function
    Public ReadOnly Property DatatypeStr As String
        Get
            Return ISDatatype.ToString
        End Get
    End Property
    Public ReadOnly Property ISDatatypeStr As String
        Get
            Return ISDatatype.ToString
        End Get
    End Property
    ''' <summary>
    ''' A name with any character outside A-Za-z0-9_ is bracketed, for example "Order Date" becomes
    ''' "[Order Date]". With a SourceComponent such as "Src", the result is "[Src].[Order Date]",
    ''' and both parts are always bracketed.
    ''' </summary>
    Public ReadOnly Property QualifiedName As String
        Get
            Dim quotedName As String
            If Me.NameWithoutInvalidChars <> Name Then
                quotedName = "[" & Name & "]"
            Else
                quotedName = Name
            End If
            If String.IsNullOrEmpty(Me.SourceComponent) Then
                Return quotedName
            Else
                Return String.Format("[{0}].[{1}]", SourceComponent, Name)
            End If
        End Get
    End Property
    ''' <summary>
    ''' The Used* lists are copied by reference, so the clone and the original share the same list
    ''' objects. Tokens, the token dictionaries, IsUsed and IsConnection are not copied, and GroupBy
    ''' and the row dispositions are not either.
    ''' </summary>
    Public Function Clone() As ExpressionFieldInfo
        Return New ExpressionFieldInfo With _
                       {.BufferIndex = BufferIndex, _
                        .Expression = Me.Expression, _
                        .ExpressionNew = Me.ExpressionNew, _
                        .ExpressionWithPlaceholders = Me.ExpressionWithPlaceholders, _
                        .ExpressionWithBufferIndex = Me.ExpressionWithBufferIndex, _
                        .ISDatatype = Me.ISDatatype, _
                        .Length = Me.Length, _
                        .LineageID = Me.LineageID, _
                        .Name = Me.Name, _
                        .Precision = Me.Precision, _
                        .Scale = Me.Scale, _
                        .IsVariableColumn = Me.IsVariableColumn, _
                        .SourceComponent = Me.SourceComponent, _
                        .UsedColumns = Me.UsedColumns, _
                        .UsedVariables = Me.UsedVariables, _
                        .UsedConnections = Me.UsedConnections, _
                        .TestValue = Me._TestValue, _
                       .IsOutput = Me.IsOutput, _
                       .OutputID = Me.OutputID, _
                       .IsDataFlowExpr = Me.IsDataFlowExpr, _
                       .NoReturnValue = Me.NoReturnValue, _
                       .SortOrder = Me.SortOrder, _
                       .CustomFunctionFound = Me.CustomFunctionFound
                       }
    End Function


    ''' <summary>
    ''' Variables, outputs and connections get "get__" plus the sanitised name, so "My Var" becomes
    ''' "get__MyVar". Other fields become "col" plus LineageID, or "col" plus SortOrder when
    ''' LineageID is 0.
    ''' </summary>
    Public ReadOnly Property FunctionEntryPoint() As String
        Get
            If Me.IsVariableColumn OrElse Me.IsOutput OrElse Me.IsConnection Then
                Return "get__" & Me.NameWithoutInvalidChars
            Else
                If Me.LineageID = 0 Then
                    Return "col" & Me.SortOrder
                Else
                    Return "col" & Me.LineageID
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property NameWithoutInvalidChars As String
        Get
            If String.IsNullOrEmpty(Me.Name) Then Return String.Empty
            ' Removes every character that is not an ASCII letter, digit or underscore, so the
            ' result can be compared with Name to detect such characters.
            Return Regex.Replace(Me.Name, "[^A-Za-z0-9_]", "")
        End Get
    End Property

    Public ReadOnly Property NameNormalizedForISVariable As String
        Get
            Return GetNormalizedISVarName(Me.Name)
        End Get
    End Property
    ''' <summary>
    ''' Names that already contain a namespace separator are returned unchanged. Others get the User
    ''' namespace, so "Count" becomes "User::Count" while "System::StartTime" stays as it is.
    ''' </summary>
    Public Shared Function GetNormalizedISVarName(ByVal varName As String) As String
        If String.IsNullOrEmpty(varName) Then Return String.Empty
        If varName.Contains("::") Then
            Return varName
        Else
            Return "User::" & varName
        End If
    End Function

    Public Function HasNonAlphaNumericInName() As Boolean
        If Me.Name <> Me.NameWithoutInvalidChars Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Byte arrays are cut to Length bytes in every case. Other values are left as they are when
    ''' they are Nothing, an empty string, or when IsDataFlowExpr is False. Only DT_STR and DT_WSTR
    ''' strings are length-checked.
    ''' </summary>
    Public Function GetTrimmedValue(ByVal s As Object, ByVal treatTrimAsWarningRatherThanError As Boolean) As Object
        If s IsNot Nothing AndAlso TypeOf s Is Byte() Then
            Dim a() As Byte = DirectCast(s, Byte())
            Dim Truncated As Boolean
            Dim ret() As Byte
            ' For example, a 5-byte array with Length 3 keeps its first 3 bytes in a new array,
            ' while the input array itself is left intact.
            If a.Length > Me.Length Then
                Dim newB(Me.Length - 1) As Byte
                Array.Copy(a, newB, Me.Length)
                ret = newB
                Truncated = True
            Else
                ret = a
            End If
            If Truncated Then
                Return ret
            Else
                Return ret
            End If
        End If

        If s Is Nothing OrElse (TypeOf s Is String AndAlso String.IsNullOrEmpty(CType(s, String))) OrElse Me.IsDataFlowExpr = False Then Return s
        Select Case Me.ISDatatype
            Case Enums.SSISDataType.DT_STR, Enums.SSISDataType.DT_WSTR
                Dim str As String = CType(s, String)
                If str.Length > Me.Length Then
                    ' In warning mode, Length 5 and "abcdefgh" give "abcde ...[3 Chars
                    ' Truncated]", so the result can be longer than Length. Otherwise an exception
                    ' is thrown that includes the full value.
                    If treatTrimAsWarningRatherThanError Then
                        Dim Result As String = str.Substring(0, Me.Length)
                        Result &= String.Format(" ...[{0} Chars Truncated]", str.Length - Me.Length)
                        Return Result
                    Else
                        Throw New System.Exception(String.Format("Value for column [{0}] is too large for current buffer size. Length of column value is [{1}] chars but buffer only allows [{2}] chars.{3}Value: {4}", Me.Name, str.Length, Me.Length, vbCrLf, str))
                    End If
                End If
            Case Else
                Return s
        End Select
        Return s
    End Function
    ''' <summary>
    ''' An explicit NULL returns Nothing right away. A non-empty string goes only through trimming
    ''' and throws if it is too long. Any other value, or a generated sample when none is set, is
    ''' trimmed and stored back in _TestValue. Because of that, later calls return the same sample
    ''' instead of a new random one.
    ''' </summary>
    Public Function GetTestValue() As Object
        If _IsNullSet Then Return _TestValue
        If TypeOf _TestValue Is String AndAlso Not String.IsNullOrEmpty(CType(_TestValue, String)) Then
            Return GetTrimmedValue(_TestValue, False)
        End If
        Dim oVal As Object = _TestValue
        If _TestValue Is Nothing Then
            Select Case Me.ISDatatype
                Case Enums.SSISDataType.DT_STR, Enums.SSISDataType.DT_WSTR, Enums.SSISDataType.DT_TEXT, Enums.SSISDataType.DT_NTEXT
                    oVal = GetRandaomString(Me.Length)
                Case Enums.SSISDataType.DT_I4, Enums.SSISDataType.DT_I2, Enums.SSISDataType.DT_I1, Enums.SSISDataType.DT_I8 _
                    , Enums.SSISDataType.DT_UI1, Enums.SSISDataType.DT_UI2, Enums.SSISDataType.DT_UI4, Enums.SSISDataType.DT_UI8 _
                    , Enums.SSISDataType.DT_DECIMAL, Enums.SSISDataType.DT_NUMERIC, Enums.SSISDataType.DT_CY
                    oVal = GetRandaomNumber(Me.ISDatatype, Me.Precision, Me.Scale)
                Case Enums.SSISDataType.DT_DATE, Enums.SSISDataType.DT_DBDATE
                    oVal = GetRandaomDateTime(False)
                Case Enums.SSISDataType.DT_DBTIME, Enums.SSISDataType.DT_DBTIME2
                    ' The time of day comes from the current clock, since only the date part is
                    ' randomised, and it is truncated to whole seconds.
                    Dim tempTmstmp As DateTime = GetRandaomDateTime(True)
                    oVal = New TimeSpan(tempTmstmp.Hour, tempTmstmp.Minute, tempTmstmp.Second)
                Case Enums.SSISDataType.DT_DBTIMESTAMPOFFSET
                    oVal = New DateTimeOffset(GetRandaomDateTime(True))
                Case Enums.SSISDataType.DT_FILETIME, Enums.SSISDataType.DT_DBTIMESTAMP, Enums.SSISDataType.DT_DBTIMESTAMP2
                    oVal = GetRandaomDateTime(True)
                Case Enums.SSISDataType.DT_BOOL
                    oVal = True
                Case Enums.SSISDataType.DT_BYTES, Enums.SSISDataType.DT_IMAGE
                    ' A fixed three-byte sample. Trimming can shorten it when Length is below 3.
                    oVal = New Byte() {&H40, &H41, &H42}
                Case Enums.SSISDataType.DT_GUID
                    oVal = Guid.NewGuid
                Case Else
                    oVal = ZENMEFEN.ExpressionEngine.ExpressionFieldInfo.GetRandom(1, 255)
            End Select
        End If
        _TestValue = GetTrimmedValue(oVal, False)
        Return _TestValue
    End Function

    ''' <summary>
    ''' Rnd() is in [0,1). For bounds 1 and 255, 255*Rnd()+1 lies in [1,256), and Int gives a whole
    ''' number from 1 to 255 inclusive. It is returned as a Double.
    ''' </summary>
    Public Shared Function GetRandom(ByVal lowerbound As Integer, ByVal upperbound As Integer) As Double
        Return CInt(Int((upperbound - lowerbound + 1) * Rnd() + lowerbound))
    End Function
    ''' <summary>
    ''' The result lies 1 to 255 days after now, or after midnight today when no time part is
    ''' wanted.
    ''' </summary>
    Public Shared Function GetRandaomDateTime(ByVal addtimepart As Boolean) As Date
        If addtimepart Then
            Return Now.AddDays(GetRandom(1, 255))
        Else
            Return Today.AddDays(GetRandom(1, 255))
        End If
    End Function
    ''' <summary>
    ''' The fixed integer types return their type's maximum value, which exercises overflow paths.
    ''' Every other numeric type gets a whole number from 1 to 255, and prec and scale are not used.
    ''' </summary>
    Public Shared Function GetRandaomNumber(ByVal dt As Enums.SSISDataType, ByVal prec As Integer, ByVal scale As Integer) As Object
        If dt = Enums.SSISDataType.DT_I4 Then
            Return Integer.MaxValue
        ElseIf dt = Enums.SSISDataType.DT_I8 Then
            Return Long.MaxValue
        ElseIf dt = Enums.SSISDataType.DT_I1 Then
            Return 127
        ElseIf dt = Enums.SSISDataType.DT_I2 Then
            Return 32767
        ElseIf dt = Enums.SSISDataType.DT_NUMERIC Then
            Return GetRandom(1, 255)
        Else
            Return GetRandom(1, 255)
        End If
    End Function
    ''' <summary>
    ''' The sample text is repeated until it is at least len characters long and then cut to exactly
    ''' len. The Do loop runs at least once, so a len of 0 still returns an empty string.
    ''' </summary>
    Public Shared Function GetRandaomString(ByVal len As Integer) As String
        Dim longstr As String = "the 123 quick @ brown fox jumped jo@sample.example over the lazy dog (555)-010-0199 >> "
        Dim str As String = ""
        Do
            str &= longstr
        Loop While str.Length < len
        Return Microsoft.VisualBasic.Left$(str, len)
    End Function

End Class
