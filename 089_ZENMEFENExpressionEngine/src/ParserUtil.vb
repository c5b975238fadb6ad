' Provides the helpers the expression engine uses to find column placeholders in expression text,
' classify data-type and token-type enum values, and convert between the SSISDataType, TypeCode
' and ExpressionFieldDataType systems. Tokens form a tree through ChildTokens and ParentToken, and
' the navigation helpers work on one level's list by position. A caller first resolves a token's
' position with GetTokenIndex, then passes it to GetPreviousToken, GetNextToken or the
' operator-side scans; IsTokenUnary chains exactly these steps. The only shared state is the tab
' joiner, which keeps MakeQualifiedColumnName and SplitQualifiedColumnName symmetric.
' GetTokenListAsString flattens a token tree back into text.
Imports System.Text
Imports System.Text.RegularExpressions
Public Module ParserUtil
    ''' <summary>
    ''' Separates component and column in a qualified name; the split only recovers the original
    ''' parts when neither part contains a tab.
    ''' </summary>
    Private Const COL_NAME_JOINER_CHAR As Char = CChar(vbTab)

    ''' <summary>
    ''' The lazy .*? makes "&lt;&lt;%A%&gt;&gt; + &lt;&lt;%B%&gt;&gt;" give two matches whose group
    ''' 1 is "A" and "B", instead of one match spanning both; since dot does not match a newline, a
    ''' placeholder broken across lines is not found.
    ''' </summary>
    Public Function FindAllColumnPlaceholders(ByVal expression As String) As MatchCollection
        Dim regExp As New Regex("<<%(.*?)%>>", RegexOptions.IgnoreCase)
        Return regExp.Matches(expression)
    End Function

    ''' <summary>
    ''' The connection name for FIS lookup can not contain '.'
    ''' </summary>
    ''' <remarks>LKP_DFT.LKP</remarks>
    Public Function GetCacheConnectionName(ByVal dftName As String, ByVal lkpName As String)
        ' For example, dftName "Flow1" and lkpName "Lookup" give "LKP_Flow1_Lookup"; characters
        ' inside either argument, dots included, pass through unchanged.
        Return String.Concat("LKP_", dftName, "_", lkpName)
    End Function

    ''' <summary>
    ''' A Case with no body leaves b at True and Case Else clears it, so only the listed integer,
    ''' currency, decimal, numeric and floating types give True; DT_BOOL, strings and dates give
    ''' False.
    ''' </summary>
    Public Function IsSSISDataTypeNumeric(ByVal dt As Enums.SSISDataType) As Boolean
        Dim b As Boolean = True
        Select Case dt
            Case Enums.SSISDataType.DT_I2, Enums.SSISDataType.DT_I4, Enums.SSISDataType.DT_CY, Enums.SSISDataType.DT_DECIMAL, Enums.SSISDataType.DT_I1, Enums.SSISDataType.DT_UI1, Enums.SSISDataType.DT_UI2, Enums.SSISDataType.DT_UI4, Enums.SSISDataType.DT_I8, Enums.SSISDataType.DT_UI8, Enums.SSISDataType.DT_NUMERIC, Enums.SSISDataType.DT_R4, Enums.SSISDataType.DT_R8
            Case Else
                b = False
        End Select
        Return b
    End Function

    ''' <summary>
    ''' Same True-by-default pattern; only DT_BOOL passes.
    ''' </summary>
    Public Function IsSSISDataTypeBoolean(ByVal dt As Enums.SSISDataType) As Boolean
        Dim b As Boolean = True
        Select Case dt
            Case Enums.SSISDataType.DT_BOOL
            Case Else
                b = False
        End Select
        Return b
    End Function

    ''' <summary>
    ''' The integer subset of IsSSISDataTypeNumeric: the same list without DT_CY, DT_DECIMAL,
    ''' DT_NUMERIC, DT_R4 and DT_R8.
    ''' </summary>
    Public Function IsSSISDataTypeInteger(ByVal dt As Enums.SSISDataType) As Boolean
        Dim b As Boolean = True
        Select Case dt
            Case Enums.SSISDataType.DT_I2, Enums.SSISDataType.DT_I4, Enums.SSISDataType.DT_I8, Enums.SSISDataType.DT_UI1, Enums.SSISDataType.DT_UI2, Enums.SSISDataType.DT_UI4, Enums.SSISDataType.DT_I1, Enums.SSISDataType.DT_UI8
            Case Else
                b = False
        End Select
        Return b
    End Function

    ''' <summary>
    ''' Covers the narrow and wide string and text types; every other value gives False.
    ''' </summary>
    Public Function IsSSISDataTypeString(ByVal dt As Enums.SSISDataType) As Boolean
        Dim b As Boolean = True
        Select Case dt
            Case Enums.SSISDataType.DT_STR, Enums.SSISDataType.DT_WSTR, Enums.SSISDataType.DT_TEXT, Enums.SSISDataType.DT_NTEXT
            Case Else
                b = False
        End Select
        Return b
    End Function

    ''' <summary>
    ''' DT_DBTIME is not in the list, so it gives False even though
    ''' ConvertPowerCenterDataTypeToSSISBufferDataType can return it.
    ''' </summary>
    Public Function IsSSISDataTypeDateTime(ByVal dt As Enums.SSISDataType) As Boolean
        Dim b As Boolean = True
        Select Case dt
            Case Enums.SSISDataType.DT_DBTIMESTAMP, Enums.SSISDataType.DT_DATE, Enums.SSISDataType.DT_DBTIMESTAMP2, Enums.SSISDataType.DT_DBDATE
            Case Else
                b = False
        End Select
        Return b
    End Function


    ''' <summary>
    ''' Token types that can stand as an operand. An open parenthesis counts because it carries its
    ''' group's contents as child tokens, so at the parent level "(a+b)" is one operand.
    ''' IsTokenUnary and GetOperatorSideToken rely on this list to tell operands from operators,
    ''' commas and whitespace.
    ''' </summary>
    Public Function IsTokenWithDataType(ByVal tkn As Token) As Boolean
        Dim b As Boolean = True
        Select Case tkn.TokenType
            Case Enums.enumTokenType.open_parenthesis, Enums.enumTokenType.value_null, Enums.enumTokenType.value_identifier, Enums.enumTokenType.value_function, Enums.enumTokenType.value_constant, Enums.enumTokenType.value_number, Enums.enumTokenType.value_string, Enums.enumTokenType.value_date, Enums.enumTokenType.value_variable
            Case Else
                b = False
        End Select
        Return b
    End Function

    ''' <summary>
    ''' Returns the zero-based position of the first entry equal to mCurToken, or -1. Nothing
    ''' entries are skipped but still counted, so the result indexes tknList directly. mCurToken
    ''' itself must not be Nothing, since Equals is called on it.
    ''' </summary>
    Public Function GetTokenIndex(ByVal tknList As List(Of Token), ByVal mCurToken As Token) As Integer
        Dim ix As Integer
        For Each tkn As Token In tknList
            If tkn IsNot Nothing AndAlso mCurToken.Equals(tkn) Then
                Return ix
            End If
            ix += 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Includes both the binary and the unary forms of plus and minus, so the answer does not
    ''' depend on whether unary resolution has happened yet.
    ''' </summary>
    Public Function IsTokenOperator(ByVal tkn As Token) As Boolean
        Dim b As Boolean = True
        Select Case tkn.TokenType
            Case Enums.enumTokenType.operator_plus_unary, Enums.enumTokenType.operator_minus_unary, Enums.enumTokenType.operator_plus, Enums.enumTokenType.operator_minus, Enums.enumTokenType.operator_mul, Enums.enumTokenType.operator_div, Enums.enumTokenType.operator_mod, Enums.enumTokenType.operator_gt, Enums.enumTokenType.operator_gtgt, Enums.enumTokenType.operator_gte, Enums.enumTokenType.operator_eq, Enums.enumTokenType.operator_ne, Enums.enumTokenType.operator_lt, Enums.enumTokenType.operator_ltlt, Enums.enumTokenType.operator_lte, Enums.enumTokenType.operator_and, Enums.enumTokenType.operator_or, Enums.enumTokenType.operator_not, Enums.enumTokenType.operator_like, Enums.enumTokenType.operator_xor, Enums.enumTokenType.operator_concat
            Case Else
                b = False
        End Select
        Return b
    End Function

    ''' <summary>
    ''' The decision rests on context: an operator that directly follows an operand (ignoring
    ''' whitespace and comments) is binary; anything else makes it unary. In "a - -b" the first
    ''' minus follows identifier a and gives False, while the second follows a minus and gives True.
    ''' An operator at the start of the list, or one not found in it, leaves tkn as Nothing and
    ''' gives True.
    ''' </summary>
    Public Function IsTokenUnary(ByVal list As List(Of Token), ByVal tknOp As Token) As Boolean
        ' if the previous token of the operator token, is an operator then treat the current token as unary
        Dim idx As Integer
        Dim retIdx As Integer
        Dim tkn As Token = Nothing
        Dim lst As List(Of Token) = list
        ' Without a list, the operator is looked up among its siblings in the parent's
        ' ChildTokens.
        If lst Is Nothing Then
            If tknOp.ParentToken Is Nothing Then
                lst = list
            Else
                lst = tknOp.ParentToken.ChildTokens
            End If
        End If
        If tknOp IsNot Nothing Then
            idx = ParserUtil.GetTokenIndex(lst, tknOp)
            If idx >= 0 Then
                tkn = ParserUtil.GetPreviousToken(lst, idx, retIdx, True)
            End If
        End If

        If tkn IsNot Nothing AndAlso ParserUtil.IsTokenWithDataType(tkn) Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Binary plus and minus qualify because context may turn them unary; types that are already
    ''' unary, including not, also qualify.
    ''' </summary>
    Public Function IsOperatorCanBeUnaryType(ByVal tknType As Enums.enumTokenType) As Boolean
        If tknType = Enums.enumTokenType.operator_plus OrElse tknType = Enums.enumTokenType.operator_minus Then
            Return True
        ElseIf ParserUtil.IsUnaryOperator(tknType) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsUnaryOperator(ByVal tknType As Enums.enumTokenType) As Boolean
        Select Case tknType
            Case Enums.enumTokenType.operator_plus_unary, Enums.enumTokenType.operator_minus_unary, Enums.enumTokenType.operator_not
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns False only for a parenthesis that opens a function's argument list: the first child
    ''' of a value_function parent, or its second child when the first is whitespace, so one space
    ''' between the name and "(" is tolerated. Every other open parenthesis, including ones nested
    ''' inside an argument, counts as grouping; any token that is not an open parenthesis returns
    ''' False.
    ''' </summary>
    Public Function IsScopeParenthesis(ByVal tknOpen As Token) As Boolean
        If tknOpen.TokenType <> Enums.enumTokenType.open_parenthesis Then
            Return False
        End If
        ' is this parenthesis scope parenthesis or function args parenthesis
        If tknOpen.ParentToken IsNot Nothing Then
            If tknOpen.ParentToken.TokenType = Enums.enumTokenType.value_function Then
                If tknOpen.ParentToken.ChildTokens(0) Is tknOpen Then
                    Return False
                ElseIf tknOpen.ParentToken.ChildTokens(0).TokenType = Enums.enumTokenType.whitespace Then
                    If tknOpen.ParentToken.ChildTokens.Count > 1 Then
                        If tknOpen.ParentToken.ChildTokens(1) Is tknOpen Then
                            Return False
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Walks back from tokenIndex - 1 to 0 and returns the first entry that is not Nothing (and,
    ''' with skipWhiteSpace, not whitespace or a comment), writing its position to retIndex. When
    ''' Nothing is returned, retIndex keeps whatever value the caller passed; tokenIndex is read
    ''' only.
    ''' </summary>
    Public Function GetPreviousToken(ByVal tknList As List(Of Token), ByRef tokenIndex As Integer, ByRef retIndex As Integer, ByVal skipWhiteSpace As Boolean) As Token
        Dim cloneCnt As Integer = tokenIndex
        cloneCnt = tokenIndex - 1
        Do While cloneCnt >= 0
            If tknList(cloneCnt) IsNot Nothing Then ' THIS IS WRONG STRING TOKEN IS NULL
                If skipWhiteSpace Then
                    If tknList(cloneCnt).TokenType <> Enums.enumTokenType.whitespace AndAlso tknList(cloneCnt).TokenType <> Enums.enumTokenType.comment Then
                        retIndex = cloneCnt
                        Return tknList(cloneCnt)
                    Else
                        ' do nothing
                    End If
                Else
                    retIndex = cloneCnt
                    Return tknList(cloneCnt)
                End If
            End If
            cloneCnt -= 1
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Forward mirror of GetPreviousToken, scanning operatorTokenIndex + 1 to the end; here
    ''' skipWhiteSpace skips only whitespace, so a comment is returned as the next token.
    ''' </summary>
    Public Function GetNextToken(ByVal tknList As List(Of Token), ByRef operatorTokenIndex As Integer, ByRef retIndex As Integer, ByVal skipWhiteSpace As Boolean) As Token
        Dim cloneCnt As Integer = operatorTokenIndex
        cloneCnt = operatorTokenIndex + 1
        Do While cloneCnt <= tknList.Count - 1
            If tknList(cloneCnt) IsNot Nothing Then ' THIS IS WRONG STRING TOKEN IS NULL
                If skipWhiteSpace Then
                    If tknList(cloneCnt).TokenType <> Enums.enumTokenType.whitespace Then
                        retIndex = cloneCnt
                        Return tknList(cloneCnt)
                    Else
                        ' do nothing
                    End If
                Else
                    retIndex = cloneCnt
                    Return tknList(cloneCnt)
                End If
            End If
            cloneCnt = cloneCnt + 1
        Loop
        Return Nothing
    End Function


    ''' <summary>
    ''' For [a, ws, +, ws, b] with the operator at 2, the scan checks index 1 (whitespace), then
    ''' index 0, and returns a with retIndexOfLeftToken = 0. Operators and other non-operand tokens
    ''' are passed over, not treated as a stop.
    ''' </summary>
    Public Function GetOperatorLeftSideToken(ByVal tknList As List(Of Token), ByRef operatorTokenIndex As Integer, ByRef retIndexOfLeftToken As Integer) As Token
        Return GetOperatorSideToken(tknList, operatorTokenIndex, retIndexOfLeftToken, operatorTokenIndex - 1, 0, -1)
    End Function

    ''' <summary>
    ''' Scans from startCnt to endCnt by incr and returns the first non-Nothing operand per
    ''' IsTokenWithDataType. If the start already lies past the end in the scan direction, for
    ''' example an operator at index 0 scanned leftwards (-1 to 0, step -1), the loop body never
    ''' runs and Nothing is returned with the out index unchanged.
    ''' </summary>
    Public Function GetOperatorSideToken(ByVal tknList As List(Of Token), ByRef operatorTokenIndex As Integer, ByRef retIndexOfLeftToken As Integer, ByVal startCnt As Integer, ByVal endCnt As Integer, ByVal incr As Integer) As Token
        Dim cloneCnt As Integer = operatorTokenIndex
        For cloneCnt = startCnt To endCnt Step incr
            If tknList(cloneCnt) IsNot Nothing Then ' THIS IS WRONG STRING TOKEN IS NULL
                If ParserUtil.IsTokenWithDataType(tknList(cloneCnt)) Then
                    retIndexOfLeftToken = cloneCnt
                    Return tknList(cloneCnt)
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Function GetOperatorRightSideToken(ByVal tknList As List(Of Token), ByRef operatorTokenIndex As Integer, ByRef retIndexOfRightToken As Integer) As Token
        ' For [a, ws, +, ws, b] with the operator at 2, the scan checks index 3, then 4, and
        ' returns b with index 4; an operator in the last position returns Nothing.
        Return GetOperatorSideToken(tknList, operatorTokenIndex, retIndexOfRightToken, operatorTokenIndex + 1, tknList.Count - 1, +1)
    End Function

    Public Function GetFunctionNameAndArgs(ByVal funName As String, ByVal argsWithCommas As String) As String
        ' For example, "ABS" and "x" give "ABS(x)"; the arguments are inserted exactly as passed,
        ' commas included.
        Return String.Format("{0}({1})", funName, argsWithCommas)
    End Function

    ''' <summary>
    ''' Dispatches on the uppercased full type name, so "System.Int32" or "system.int32" both reach
    ''' Convert.ToInt32. Names not in the list fall back to a string conversion. DBNull ignores oVal
    ''' and returns DBNull.Value, "System.Empty" returns Nothing, and a value that cannot convert,
    ''' such as "abc" for Int32, raises Convert's exception. sTypeName must not be Nothing.
    ''' </summary>
    Public Function GetTypedValue(ByVal oVal As Object, ByVal sTypeName As String) As Object
        'will handle numeric types 
        Select Case sTypeName.ToUpper
            Case "SYSTEM.BOOLEAN"
                Return Convert.ToBoolean(oVal)
            Case "SYSTEM.BYTE"
                Return Convert.ToByte(oVal)
            Case "SYSTEM.CHAR"
                Return Convert.ToChar(oVal)
            Case "SYSTEM.DATETIME"
                Return Convert.ToDateTime(oVal)
            Case "SYSTEM.DBNULL"
                Return DBNull.Value
            Case "SYSTEM.DECIMAL"
                Return Convert.ToDecimal(oVal)
            Case "SYSTEM.DOUBLE"
                Return Convert.ToDouble(oVal)
            Case "SYSTEM.EMPTY"
                Return Nothing
            Case "SYSTEM.INT16"
                Return Convert.ToInt16(oVal)
            Case "SYSTEM.INT32"
                Return Convert.ToInt32(oVal)
            Case "SYSTEM.INT64"
                Return Convert.ToInt64(oVal)
            Case "SYSTEM.SBYTE"
                Return Convert.ToSByte(oVal)
            Case "SYSTEM.SINGLE"
                Return Convert.ToSingle(oVal)
            Case "SYSTEM.STRING"
                Return Convert.ToString(oVal)
            Case "SYSTEM.UINT16"
                Return Convert.ToUInt16(oVal)
            Case "SYSTEM.UINT32"
                Return Convert.ToUInt32(oVal)
            Case "SYSTEM.UINT64"
                Return Convert.ToUInt64(oVal)
            Case Else
                Return Convert.ToString(oVal)
        End Select
    End Function


    ''' <summary>
    ''' DT_DECIMAL becomes Decimal, but DT_NUMERIC and DT_CY become Double. DT_R4, DT_DBTIMESTAMP2
    ''' and any other unlisted value fall to Object.
    ''' </summary>
    Public Function ConvertSSISBufferDataTypeToManagedType(ByVal isDatatype As Enums.SSISDataType) As System.TypeCode
        Dim returnDataType As System.TypeCode
        Select Case isDatatype
            Case Enums.SSISDataType.DT_STR
                returnDataType = TypeCode.String
            Case Enums.SSISDataType.DT_WSTR
                returnDataType = TypeCode.String
            Case Enums.SSISDataType.DT_I1
                returnDataType = TypeCode.SByte
            Case Enums.SSISDataType.DT_I2
                returnDataType = TypeCode.Int16
            Case Enums.SSISDataType.DT_I4
                returnDataType = TypeCode.Int32
            Case Enums.SSISDataType.DT_I8
                returnDataType = TypeCode.Int64
            Case Enums.SSISDataType.DT_UI1
                returnDataType = TypeCode.Byte
            Case Enums.SSISDataType.DT_UI2
                returnDataType = TypeCode.UInt16
            Case Enums.SSISDataType.DT_UI4
                returnDataType = TypeCode.UInt32
            Case Enums.SSISDataType.DT_UI8
                returnDataType = TypeCode.UInt64

            Case Enums.SSISDataType.DT_NTEXT
                returnDataType = TypeCode.String

            Case Enums.SSISDataType.DT_TEXT
                returnDataType = TypeCode.String

            Case Enums.SSISDataType.DT_DECIMAL
                returnDataType = TypeCode.Decimal
            Case Enums.SSISDataType.DT_NUMERIC
                returnDataType = TypeCode.Double

            Case Enums.SSISDataType.DT_CY
                returnDataType = TypeCode.Double

            Case Enums.SSISDataType.DT_R8
                returnDataType = TypeCode.Double

            Case Enums.SSISDataType.DT_DBTIMESTAMP
                returnDataType = TypeCode.DateTime

            Case Enums.SSISDataType.DT_DATE
                returnDataType = TypeCode.DateTime
            Case Enums.SSISDataType.DT_DBDATE
                returnDataType = TypeCode.DateTime

            Case Enums.SSISDataType.DT_BOOL
                returnDataType = TypeCode.Boolean

            Case Else
                returnDataType = TypeCode.Object
        End Select

        Return returnDataType

    End Function

    ''' <summary>
    ''' Covers every named TypeCode member, so the exception is reached only for an integer cast to
    ''' TypeCode outside the defined values. Char and String both map to DT_WSTR, so Char comes back
    ''' as String when converted back through ConvertSSISBufferDataTypeToManagedType.
    ''' </summary>
    Public Function ConvertManagedDataTypeToSSISBufferDataType(ByVal dotnetType As System.TypeCode) As Enums.SSISDataType
        Dim returnDataType As Enums.SSISDataType
        Select Case dotnetType
            Case System.TypeCode.Boolean
                returnDataType = Enums.SSISDataType.DT_BOOL
            Case System.TypeCode.Byte
                returnDataType = Enums.SSISDataType.DT_UI1
            Case System.TypeCode.Char
                returnDataType = Enums.SSISDataType.DT_WSTR
            Case System.TypeCode.DateTime
                returnDataType = Enums.SSISDataType.DT_DBTIMESTAMP
            Case System.TypeCode.DBNull
                returnDataType = Enums.SSISDataType.DT_NULL
            Case System.TypeCode.Decimal
                returnDataType = Enums.SSISDataType.DT_DECIMAL
            Case System.TypeCode.Double
                returnDataType = Enums.SSISDataType.DT_R8
            Case System.TypeCode.Int16
                returnDataType = Enums.SSISDataType.DT_I2
            Case System.TypeCode.Int32
                returnDataType = Enums.SSISDataType.DT_I4
            Case System.TypeCode.Int64
                returnDataType = Enums.SSISDataType.DT_I8
            Case System.TypeCode.SByte
                returnDataType = Enums.SSISDataType.DT_I1
            Case System.TypeCode.Single
                returnDataType = Enums.SSISDataType.DT_R4
            Case System.TypeCode.String
                returnDataType = Enums.SSISDataType.DT_WSTR
            Case System.TypeCode.UInt16
                returnDataType = Enums.SSISDataType.DT_UI2
            Case System.TypeCode.UInt32
                returnDataType = Enums.SSISDataType.DT_UI4
            Case System.TypeCode.UInt64
                returnDataType = Enums.SSISDataType.DT_UI8
            Case System.TypeCode.Empty
                returnDataType = Enums.SSISDataType.DT_EMPTY
            Case System.TypeCode.Object
                returnDataType = Enums.SSISDataType.DT_OBJECT
            Case Else
                Throw New Exception("Datatype " & dotnetType.ToString & " is not supported")
        End Select

        Return returnDataType
    End Function

    ''' <summary>
    ''' Unlisted types, which include the unsigned integers DT_UI1 to DT_UI8 and DT_R4, land in Case
    ''' Else and come back as DT_STRING. DT_DATE and DT_DBDATE both map to DT_DATE.
    ''' </summary>
    Public Function ConvertSSISBufferDataTypeToPowerCenterDataType(ByVal isDatatype As Enums.SSISDataType, ByVal retPrec As Integer, ByVal retScale As Integer) As Enums.ExpressionFieldDataType

        Select Case isDatatype
            Case Enums.SSISDataType.DT_STR
                Return Enums.ExpressionFieldDataType.DT_STRING
            Case Enums.SSISDataType.DT_WSTR
                Return Enums.ExpressionFieldDataType.DT_NSTRING

            Case Enums.SSISDataType.DT_I1
                Return Enums.ExpressionFieldDataType.DT_TINYINT
            Case Enums.SSISDataType.DT_I2
                Return Enums.ExpressionFieldDataType.DT_SMALLINT
            Case Enums.SSISDataType.DT_I4
                Return Enums.ExpressionFieldDataType.DT_INTEGER
            Case Enums.SSISDataType.DT_I8
                Return Enums.ExpressionFieldDataType.DT_BIGINT

            Case Enums.SSISDataType.DT_NTEXT
                Return Enums.ExpressionFieldDataType.DT_NTEXT

            Case Enums.SSISDataType.DT_TEXT
                Return Enums.ExpressionFieldDataType.DT_TEXT

            Case Enums.SSISDataType.DT_DECIMAL
                Return Enums.ExpressionFieldDataType.DT_DECIMAL
            Case Enums.SSISDataType.DT_NUMERIC
                Return Enums.ExpressionFieldDataType.DT_NUMERIC

            Case Enums.SSISDataType.DT_CY
                Return Enums.ExpressionFieldDataType.DT_MONEY

            Case Enums.SSISDataType.DT_R8
                Return Enums.ExpressionFieldDataType.DT_REAL

            Case Enums.SSISDataType.DT_DBTIMESTAMP
                Return Enums.ExpressionFieldDataType.DT_DATETIME

            Case Enums.SSISDataType.DT_DATE
                Return Enums.ExpressionFieldDataType.DT_DATE
            Case Enums.SSISDataType.DT_DBDATE
                Return Enums.ExpressionFieldDataType.DT_DATE

            Case Enums.SSISDataType.DT_BOOL
                ' too many issues exists. Traf don not like bit.
                'need to make sure that not see that as bit. (5)(without cast and with num>0 in condition return integer.
                Return Enums.ExpressionFieldDataType.DT_INTEGER

            Case Else
                retPrec = 40
                retScale = 0
                'cannot support this do not throw error let treet as string
                Return Enums.ExpressionFieldDataType.DT_STRING
        End Select
    End Function


    ''' <summary>
    ''' Case-insensitive lookup of an enum name. DT_TEXT, DT_MONEY, DT_REAL and other names not
    ''' listed raise NotImplementedException. type must not be Nothing.
    ''' </summary>
    Public Function ParsePowerCenterDataType(ByVal type As String) As Enums.ExpressionFieldDataType
        Select Case type.ToString().ToUpper
            Case "DT_BIGINT"
                Return Enums.ExpressionFieldDataType.DT_BIGINT
            Case "DT_BINARY"
                Return Enums.ExpressionFieldDataType.DT_BINARY
            Case "DT_BIT"
                Return Enums.ExpressionFieldDataType.DT_BIT
            Case "DT_BYTE"
                Return Enums.ExpressionFieldDataType.DT_BYTE
            Case "DT_CHAR"
                Return Enums.ExpressionFieldDataType.DT_CHAR
            Case "DT_DATE"
                Return Enums.ExpressionFieldDataType.DT_DATE
            Case "DT_DATETIME"
                Return Enums.ExpressionFieldDataType.DT_DATETIME
            Case "DT_DECIMAL"
                Return Enums.ExpressionFieldDataType.DT_DECIMAL
            Case "DT_DOUBLE"
                Return Enums.ExpressionFieldDataType.DT_DOUBLE
            Case "DT_INTEGER"
                Return Enums.ExpressionFieldDataType.DT_INTEGER
            Case "DT_NSTRING"
                Return Enums.ExpressionFieldDataType.DT_NSTRING
            Case "DT_NUMERIC"
                Return Enums.ExpressionFieldDataType.DT_NUMERIC
            Case "DT_STRING"
                Return Enums.ExpressionFieldDataType.DT_STRING

            Case "DT_NTEXT"
                Return Enums.ExpressionFieldDataType.DT_NTEXT
            Case "DT_TINYINT"
                Return Enums.ExpressionFieldDataType.DT_TINYINT

            Case "DT_SMALLINT"
                Return Enums.ExpressionFieldDataType.DT_SMALLINT
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' DT_DECIMAL with scale 0 is first narrowed by precision: (DT_DECIMAL, 4, 0) becomes
    ''' DT_INTEGER and then DT_I4, while (DT_DECIMAL, 10, 0) stays decimal and maps to DT_NUMERIC.
    ''' Only precisions 2, 4 and 8 narrow.
    ''' </summary>
    Public Function ConvertPowerCenterDataTypeToSSISBufferDataType(ByVal wfDatatype As Enums.ExpressionFieldDataType, ByVal retPrec As Integer, ByVal retScale As Integer) As Enums.SSISDataType
        If wfDatatype = Enums.ExpressionFieldDataType.DT_DECIMAL Then
            If retPrec = 2 And retScale = 0 Then
                wfDatatype = Enums.ExpressionFieldDataType.DT_SMALLINT ' INT2
            ElseIf retPrec = 4 And retScale = 0 Then
                wfDatatype = Enums.ExpressionFieldDataType.DT_INTEGER ' INT4
            ElseIf retPrec = 8 And retScale = 0 Then
                wfDatatype = Enums.ExpressionFieldDataType.DT_BIGINT ' INT8
            End If
        End If

        ' Several source types collapse onto one target: DT_BIT and DT_TINYINT both give DT_I1,
        ' DT_DOUBLE and the decimals give DT_NUMERIC, DT_REAL and DT_FLOAT give DT_R8, and both
        ' binary types give DT_IMAGE. Unlisted values raise an exception showing the enum's
        ' integer value.
        Select Case wfDatatype
            Case Enums.ExpressionFieldDataType.DT_CHAR, Enums.ExpressionFieldDataType.DT_STRING, Enums.ExpressionFieldDataType.DT_FLATFILE_STRING
                Return Enums.SSISDataType.DT_STR
            Case Enums.ExpressionFieldDataType.DT_NSTRING, Enums.ExpressionFieldDataType.DT_WCHAR, Enums.ExpressionFieldDataType.DT_FLATFILE_NSTRING
                Return Enums.SSISDataType.DT_WSTR
            Case Enums.ExpressionFieldDataType.DT_TEXT
                Return Enums.SSISDataType.DT_TEXT
            Case Enums.ExpressionFieldDataType.DT_NTEXT
                Return Enums.SSISDataType.DT_NTEXT
            Case Enums.ExpressionFieldDataType.DT_MONEY
                Return Enums.SSISDataType.DT_CY
            Case Enums.ExpressionFieldDataType.DT_BIT
                Return Enums.SSISDataType.DT_I1
            Case Enums.ExpressionFieldDataType.DT_TINYINT
                Return Enums.SSISDataType.DT_I1
            Case Enums.ExpressionFieldDataType.DT_SMALLINT
                Return Enums.SSISDataType.DT_I2
            Case Enums.ExpressionFieldDataType.DT_INTEGER
                Return Enums.SSISDataType.DT_I4
            Case Enums.ExpressionFieldDataType.DT_BIGINT
                Return Enums.SSISDataType.DT_I8
            Case Enums.ExpressionFieldDataType.DT_DOUBLE
                If retPrec = 0 Then
                    retPrec = 15
                End If
                Return Enums.SSISDataType.DT_NUMERIC
            Case Enums.ExpressionFieldDataType.DT_DECIMAL, Enums.ExpressionFieldDataType.DT_FLATFILE_DECIMAL
                Return Enums.SSISDataType.DT_NUMERIC
            Case Enums.ExpressionFieldDataType.DT_REAL
                Return Enums.SSISDataType.DT_R8
            Case Enums.ExpressionFieldDataType.DT_FLOAT
                Return Enums.SSISDataType.DT_R8
            Case Enums.ExpressionFieldDataType.DT_BINARY
                Return Enums.SSISDataType.DT_IMAGE
            Case Enums.ExpressionFieldDataType.DT_VARBINARY
                Return Enums.SSISDataType.DT_IMAGE
            Case Enums.ExpressionFieldDataType.DT_DATETIME
                Return Enums.SSISDataType.DT_DBTIMESTAMP
            Case Enums.ExpressionFieldDataType.DT_DATE
                Return Enums.SSISDataType.DT_DBDATE
            Case Enums.ExpressionFieldDataType.DT_TIME
                Return Enums.SSISDataType.DT_DBTIME
            Case Else
                Throw New Exception("Datatype [" & CInt(wfDatatype) & "] not supported")
        End Select
    End Function

    ''' <summary>
    ''' Returns a String.Format template with {0} where the operand goes. ("DT_NUMERIC", 18, 2)
    ''' gives "(DT_NUMERIC,18,2)({0})", and formatting it with "x" gives "(DT_NUMERIC,18,2)(x)".
    ''' DT_DECIMAL uses only Scale; names are matched case-sensitively, and unlisted names give the
    ''' bare "(NAME)({0})" form.
    ''' </summary>
    Public Function GetISTypeCastExpression(ByVal dtISName As String, ByVal PrecisionOrLen As Integer, ByVal Scale As Integer) As String
        Dim sCast As String
        Select Case dtISName
            Case "DT_WSTR"
                sCast = "(DT_WSTR," & PrecisionOrLen & ")({0})"
            Case "DT_STR"
                sCast = "(DT_STR," & PrecisionOrLen & ",1252)({0})"
            Case "DT_NUMERIC"
                sCast = "(" & dtISName & "," & PrecisionOrLen & "," & Scale & ")({0})"
            Case "DT_DECIMAL"
                sCast = "(" & dtISName & "," & Scale & ")({0})"
            Case "DT_TEXT"
                sCast = "(" & dtISName & ",1252)({0})"
            Case "DT_TEXT"
                sCast = "(" & dtISName & ",1252)({0})"
            Case "DT_BYTES"
                sCast = "(" & dtISName & "," & PrecisionOrLen & ")({0})"
            Case Else
                sCast = "(" & dtISName & ")({0})" ' not sure this one works ' for blob might need another enum
        End Select

        Return sCast
    End Function


    ''' <summary>
    ''' ("Sort", "Id") gives "Sort", a tab, then "Id"; a Nothing or empty component returns the
    ''' column name alone, which SplitQualifiedColumnName maps back to an empty component.
    ''' </summary>
    Public Function MakeQualifiedColumnName(ByVal part1CompName As String, ByVal part2ColName As String) As String
        If String.IsNullOrEmpty(part1CompName) Then
            Return part2ColName
        Else
            Return String.Concat(part1CompName, COL_NAME_JOINER_CHAR, part2ColName)
        End If
    End Function

    ''' <summary>
    ''' Splits at the tab and keeps only the first two pieces, so "A", tab, "B", tab, "C" yields "A"
    ''' and "B". A name with no tab gives an empty component and the whole string as the column.
    ''' fullName must not be Nothing.
    ''' </summary>
    Public Sub SplitQualifiedColumnName(ByVal fullName As String, ByRef part1CompName As String, ByRef part2ColName As String)
        If fullName.Contains(COL_NAME_JOINER_CHAR) Then
            Dim nameArr() As String = fullName.Split(COL_NAME_JOINER_CHAR)
            part1CompName = nameArr(0)
            part2ColName = nameArr(1)
            Exit Sub
        End If
        part1CompName = String.Empty
        part2ColName = fullName
    End Sub


    ''' <summary>
    ''' Depth-first search: each non-Nothing token is compared with tknToCompare, then its
    ''' ChildTokens are searched recursively, so a match at any depth returns True.
    ''' </summary>
    Function IsChildToken(ByVal tokens As List(Of Token), ByVal tknToCompare As Token)
        For Each tkn As Token In tokens
            If tkn IsNot Nothing Then
                If tkn.Equals(tknToCompare) Then
                    Return True
                Else
                    If IsChildToken(tkn.ChildTokens, tknToCompare) Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Splits a function token's arguments at commas into one token list per argument. Commas are
    ''' dropped, and whitespace stays with the argument that follows it. With "(" children [a, ",",
    ''' ws, b, ")"] the result is [[a], [ws, b]]; for an empty "()" the lone close parenthesis is
    ''' removed and the result is one empty list.
    ''' </summary>
    Public Function SplitFunctionArgsAsTokenList(ByVal funTkn As Token) As List(Of List(Of Token))
        Dim lst As New List(Of List(Of Token))
        Dim lIntForm As New List(Of Token)
        Dim lstInTk As List(Of Token) = Nothing
        ' If the function token has several open-parenthesis children, the last one wins.
        For Each tkn As Token In funTkn.ChildTokens
            If tkn IsNot Nothing AndAlso tkn.TokenType = Enums.enumTokenType.open_parenthesis Then
                lstInTk = tkn.ChildTokens
            End If
        Next
        ' A function token with no open-parenthesis child has no argument list to split.
        If lstInTk Is Nothing Then Return Nothing
        For Each tkn As Token In lstInTk
            If tkn IsNot Nothing Then
                If tkn.TokenType = Enums.enumTokenType.comma Then
                    lst.Add(lIntForm)
                    lIntForm = New List(Of Token)
                Else
                    lIntForm.Add(tkn)
                End If
            End If
        Next

        ' An empty final piece, as when the children end with a comma, adds nothing, so the result
        ' has one entry fewer than the comma count suggests.
        If lIntForm.Count > 0 Then
            If lIntForm.Count = 1 Then
                If lIntForm(0).TokenType = Enums.enumTokenType.comment OrElse lIntForm(0).TokenType = Enums.enumTokenType.whitespace Then
                    Return Nothing ' do nothing something goes wrong
                End If
            End If
            ' Only the last argument is checked for a trailing close parenthesis, since that is
            ' where the list's closing token sits.
            If lIntForm(lIntForm.Count - 1).TokenType = Enums.enumTokenType.close_parenthesis Then
                lIntForm.RemoveAt(lIntForm.Count - 1)
            End If
            lst.Add(lIntForm)
        End If

        Return lst
    End Function

    ''' <summary>
    ''' Flattens the tree in pre-order: each token's own text, RawString or RawStringCompiled, is
    ''' appended before its children's. The same builder is passed down the recursion, so everything
    ''' collects in one place, and the strings returned by the inner calls are discarded. A builder
    ''' passed in with content keeps that content at the front of the result. Every entry in lst,
    ''' and its ChildTokens, must be non-Nothing.
    ''' </summary>
    Public Function GetTokenListAsString(ByVal lst As List(Of Token), ByVal useDisplaySyntax As Boolean, ByRef sb As System.Text.StringBuilder) As String
        If sb Is Nothing Then
            sb = New System.Text.StringBuilder
        End If
        For Each tkn As Token In lst
            ' Both branches append the token's text the same way; the only difference is that
            ' tokens with children recurse.
            If tkn.ChildTokens.Count > 0 Then ' In Case of Cast is The new syntax or the old one or for functions with many args
                If useDisplaySyntax Then
                    sb.Append(tkn.RawString)
                Else
                    sb.Append(tkn.RawStringCompiled)
                End If
                GetTokenListAsString(tkn.ChildTokens, useDisplaySyntax, sb)
            Else
                If useDisplaySyntax Then
                    sb.Append(tkn.RawString)
                Else
                    sb.Append(tkn.RawStringCompiled)
                End If
            End If
        Next
        Return sb.ToString
    End Function
End Module
