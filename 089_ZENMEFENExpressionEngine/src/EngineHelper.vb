''' <summary>
''' Public helpers of the engine. Generated expression code imports this class, and the SSIS
''' components set the blob converter and format values through it.
''' </summary>
Public NotInheritable Class EngineHelper

    ''' <summary>
    ''' Set by the component before it runs generated code; turns a blob column into its text.
    ''' </summary>
    Public Shared BlobConverter As Func(Of Object, String)

    ''' <summary>
    ''' The format TO_CHAR gives a date that comes without one.
    ''' </summary>
    Public Shared DefaultDateFormat As String = AsmGen.GetDefaultExpressionEngineDateFormat()

    ''' <summary>
    ''' Two upper-case hex digits a byte: {&amp;H40, &amp;H41} gives "4041", or "0x4041" with
    ''' addPrefix.
    ''' </summary>
    Public Shared Function ByteArrayToHexString(ByVal bytes() As Byte, ByVal addPrefix As Boolean) As String
        If bytes Is Nothing Then Return Nothing
        Dim sb As New System.Text.StringBuilder(bytes.Length * 2 + 2)
        If addPrefix Then sb.Append("0x")
        For Each b As Byte In bytes
            sb.Append(b.ToString("X2"))
        Next
        Return sb.ToString
    End Function

    Public Shared Function FormatNumber(ByVal expression As Object, ByVal numDigitsAfterDecimal As Integer, ByVal includeLeadingDigit As TriState, ByVal useParensForNegativeNumbers As TriState, ByVal groupDigits As TriState) As String
        Return Strings.FormatNumber(expression, numDigitsAfterDecimal, includeLeadingDigit, useParensForNegativeNumbers, groupDigits)
    End Function

#Region "Operators of generated code (NULL in gives NULL out, as in PowerCenter)"
    ' The converter turns each operator of an expression into one of these calls, e.g. a + b
    ' into OpPlus(a, b). Nothing or DBNull on either side gives Nothing, except for OpCat, which
    ' treats NULL as empty text, and OpAnd/OpOr, which follow three-valued logic.

    Private Shared Function IsNullValue(ByVal v As Object) As Boolean
        Return v Is Nothing OrElse TypeOf v Is DBNull
    End Function

    Public Shared Function OpPlus(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a + b
    End Function
    Public Shared Function OpMinus(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a - b
    End Function
    Public Shared Function OpMul(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a * b
    End Function
    Public Shared Function OpDiv(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a / b
    End Function
    Public Shared Function OpMod(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a Mod b
    End Function
    Public Shared Function OpPlusU(ByVal a As Object) As Object
        If IsNullValue(a) Then Return Nothing
        Return +a
    End Function
    Public Shared Function OpMinusU(ByVal a As Object) As Object
        If IsNullValue(a) Then Return Nothing
        Return -a
    End Function
    Public Shared Function OpNotU(ByVal a As Object) As Object
        If IsNullValue(a) Then Return Nothing
        Return Not CBool(a)
    End Function
    Public Shared Function OpCat(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) AndAlso IsNullValue(b) Then Return Nothing
        Return If(IsNullValue(a), String.Empty, CStr(a)) & If(IsNullValue(b), String.Empty, CStr(b))
    End Function
    Public Shared Function OpAnd(ByVal a As Object, ByVal b As Object) As Object
        If (Not IsNullValue(a) AndAlso Not CBool(a)) OrElse (Not IsNullValue(b) AndAlso Not CBool(b)) Then Return False
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return True
    End Function
    Public Shared Function OpOr(ByVal a As Object, ByVal b As Object) As Object
        If (Not IsNullValue(a) AndAlso CBool(a)) OrElse (Not IsNullValue(b) AndAlso CBool(b)) Then Return True
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return False
    End Function
    Public Shared Function OpXOr(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return CBool(a) Xor CBool(b)
    End Function
    Public Shared Function OpEq(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a = b
    End Function
    Public Shared Function OpNotEq(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a <> b
    End Function
    Public Shared Function OpGt(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a > b
    End Function
    Public Shared Function OpGtEq(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a >= b
    End Function
    Public Shared Function OpLt(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a < b
    End Function
    Public Shared Function OpLtEq(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a <= b
    End Function
    Public Shared Function OpLeftShift(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a << CInt(b)
    End Function
    Public Shared Function OpRightShift(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return a >> CInt(b)
    End Function
    Public Shared Function OpLike(ByVal a As Object, ByVal b As Object) As Object
        If IsNullValue(a) OrElse IsNullValue(b) Then Return Nothing
        Return CStr(a) Like CStr(b)
    End Function
#End Region

#Region "Helpers the generated class calls (aggregates, AES, file writers)"
    ' Each aggregate keeps its running value in cache(idx) for the current group; the generated
    ' OnGroupChange empties the slots. Rows whose condition is false or whose value is NULL are
    ' left out.

    Private Shared Function Counts(ByVal val As Object, ByVal condition As Object) As Boolean
        Return Not IsNullValue(val) AndAlso Not IsNullValue(condition) AndAlso CBool(condition)
    End Function

    Public Shared Function Internal_SUM(ByVal cache() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If Counts(val, condition) Then cache(idx) = If(cache(idx) Is Nothing, val, cache(idx) + val)
        Return cache(idx)
    End Function
    Public Shared Function Internal_COUNT(ByVal cache() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If cache(idx) Is Nothing Then cache(idx) = 0L
        If Counts(val, condition) Then cache(idx) = CLng(cache(idx)) + 1
        Return cache(idx)
    End Function
    Public Shared Function Internal_FIRST(ByVal cache() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If cache(idx) Is Nothing AndAlso Counts(val, condition) Then cache(idx) = val
        Return cache(idx)
    End Function
    Public Shared Function Internal_LAST(ByVal cache() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If Counts(val, condition) Then cache(idx) = val
        Return cache(idx)
    End Function
    Public Shared Function Internal_MIN(ByVal cache() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If Counts(val, condition) AndAlso (cache(idx) Is Nothing OrElse val < cache(idx)) Then cache(idx) = val
        Return cache(idx)
    End Function
    Public Shared Function Internal_MAX(ByVal cache() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If Counts(val, condition) AndAlso (cache(idx) Is Nothing OrElse val > cache(idx)) Then cache(idx) = val
        Return cache(idx)
    End Function
    ''' <summary>
    ''' The sum is kept in cache and the count in cache2.
    ''' </summary>
    Public Shared Function Internal_AVG(ByVal cache() As Object, ByVal cache2() As Object, ByVal idx As Integer, ByVal val As Object, ByVal condition As Object) As Object
        If Counts(val, condition) Then
            cache(idx) = If(cache(idx) Is Nothing, val, cache(idx) + val)
            cache2(idx) = If(cache2(idx) Is Nothing, 1L, CLng(cache2(idx)) + 1)
        End If
        If cache2(idx) Is Nothing Then Return Nothing
        Return cache(idx) / cache2(idx)
    End Function

    Public Shared Function Internal_AES_Encrypt(ByVal algDictAES As Dictionary(Of String, Object), ByVal clearText As Object, ByVal password As String, Optional ByVal salt As String = "", Optional ByVal returnAsByteArray As Boolean = False) As Object
        If IsNullValue(clearText) Then Return Nothing
        Return EngineHelperInternal.x_Internal_AES_Encrypt(algDictAES, CStr(clearText), password, salt, returnAsByteArray)
    End Function
    Public Shared Function Internal_AES_Decrypt(ByVal algDictAES As Dictionary(Of String, Object), ByVal encrypetedText As Object, ByVal password As String, Optional ByVal salt As String = "", Optional ByVal returnAsByteArray As Boolean = False) As Object
        If IsNullValue(encrypetedText) Then Return Nothing
        Return EngineHelperInternal.x_Internal_AES_Decrypt(algDictAES, encrypetedText, password, salt, returnAsByteArray)
    End Function

    ''' <summary>
    ''' One open writer a file (keyed by full path) for the life of the generated object, which
    ''' disposes them in CleanUpResources. The first call decides append or overwrite; encName
    ''' names the encoding (UTF-8 when empty).
    ''' </summary>
    Public Shared Function Internal_GetCachedWriter(ByVal writers As Dictionary(Of String, System.IO.StreamWriter), ByVal path As String, ByVal callerName As String, ByVal append As Boolean, Optional ByVal encName As String = "") As System.IO.StreamWriter
        If String.IsNullOrEmpty(path) Then Throw New ArgumentException(callerName & ": file path is empty.")
        Dim key As String = System.IO.Path.GetFullPath(path).ToLower
        Dim writer As System.IO.StreamWriter = Nothing
        If Not writers.TryGetValue(key, writer) Then
            Dim enc As System.Text.Encoding = If(String.IsNullOrEmpty(encName), New System.Text.UTF8Encoding(False), System.Text.Encoding.GetEncoding(encName))
            writer = New System.IO.StreamWriter(path, append, enc)
            writers.Add(key, writer)
        End If
        Return writer
    End Function
#End Region

#Region "PowerCenter functions of generated code"
    ' Expressions call these by their PowerCenter names (the generated class imports this class).
    ' A NULL argument gives NULL unless told otherwise. Names that Microsoft.VisualBasic already
    ' declares (InStr, LTrim, RTrim, Chr, DateDiff, IIf, Choose) are not repeated here: the
    ' generated code would find both.

    Public Shared Function UPPER(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return CStr(s).ToUpper
    End Function
    Public Shared Function LOWER(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return CStr(s).ToLower
    End Function
    Public Shared Function LENGTH(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return CStr(s).Length
    End Function
    Public Shared Function INITCAP(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return Globalization.CultureInfo.InvariantCulture.TextInfo.ToTitleCase(CStr(s).ToLower)
    End Function
    Public Shared Function REVERSE(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return StrReverse(CStr(s))
    End Function
    ''' <summary>
    ''' A NULL side counts as empty text; NULL only when both are NULL.
    ''' </summary>
    Public Shared Function CONCAT(ByVal a As Object, ByVal b As Object) As Object
        Return OpCat(a, b)
    End Function
    Public Shared Function LPAD(ByVal s As Object, ByVal len As Integer, Optional ByVal padStr As String = " ") As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_LPAD(s, len, padStr)
    End Function
    Public Shared Function RPAD(ByVal s As Object, ByVal len As Integer, Optional ByVal padStr As String = " ") As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_RPAD(s, len, padStr)
    End Function
    ''' <summary>
    ''' start counts from 1 (a negative start counts from the end); without length, to the end.
    ''' </summary>
    Public Shared Function SUBSTR(ByVal s As Object, ByVal start As Integer, Optional ByVal len As Integer = -999) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_SUBSTR(CStr(s), start, len)
    End Function
    ''' <summary>
    ''' caseFlag 0 compares without case. An empty or NULL newChar removes the characters.
    ''' </summary>
    Public Shared Function REPLACECHR(ByVal caseFlag As Object, ByVal s As Object, ByVal oldChars As Object, ByVal newChar As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Dim c As Char = If(IsNullValue(newChar) OrElse CStr(newChar).Length = 0, Nothing, CStr(newChar)(0))
        Return EngineHelperInternal.x_REPLACECHR(CDbl(caseFlag) <> 0, CStr(s), If(IsNullValue(oldChars), Nothing, CStr(oldChars)), c)
    End Function
    ''' <summary>
    ''' REPLACESTR(caseFlag, s, old1 [, old2 ...], new): every old string becomes new.
    ''' </summary>
    Public Shared Function REPLACESTR(ByVal caseFlag As Object, ByVal s As Object, ByVal ParamArray args() As String) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_REPLACESTR(CDbl(caseFlag) <> 0, CStr(s), args)
    End Function
    Public Shared Function ISNULL(ByVal v As Object) As Boolean
        Return IsNullValue(v)
    End Function
    Public Shared Function IS_SPACES(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return CStr(s).Length > 0 AndAlso CStr(s).Trim.Length = 0
    End Function
    Public Shared Function IS_NUMBER(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Dim d As Double
        Return Double.TryParse(CStr(s).Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
    End Function
    Public Shared Function IS_DATE(ByVal s As Object, Optional ByVal format As String = Nothing) As Object
        If IsNullValue(s) Then Return Nothing
        If TypeOf s Is Date Then Return True
        Try
            Return EngineHelperInternal.x_TO_DATE(CStr(s), format) IsNot Nothing
        Catch ex As FormatException
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A date without format uses DefaultDateFormat.
    ''' </summary>
    Public Shared Function TO_CHAR(ByVal v As Object, Optional ByVal format As String = Nothing) As Object
        If IsNullValue(v) Then Return Nothing
        If TypeOf v Is Date AndAlso Not String.IsNullOrEmpty(format) Then Return CDate(v).ToString(format)
        Return EngineHelperInternal.x_TO_CHAR(v)
    End Function
    Public Shared Function TO_DATE(ByVal s As Object, Optional ByVal format As String = Nothing) As Object
        If IsNullValue(s) Then Return Nothing
        If TypeOf s Is Date Then Return s
        Return EngineHelperInternal.x_TO_DATE(CStr(s), format)
    End Function
    ''' <summary>
    ''' truncate (the default) drops the decimals; otherwise the value is rounded.
    ''' </summary>
    Public Shared Function TO_INTEGER(ByVal v As Object, Optional ByVal truncate As Boolean = True) As Object
        If IsNullValue(v) Then Return Nothing
        Return CInt(EngineHelperInternal.x_TO_BIGINT(v, truncate))
    End Function
    Public Shared Function TO_BIGINT(ByVal v As Object, Optional ByVal truncate As Boolean = True) As Object
        If IsNullValue(v) Then Return Nothing
        Return EngineHelperInternal.x_TO_BIGINT(v, truncate)
    End Function
    Public Shared Function TO_DECIMAL(ByVal v As Object, Optional ByVal scale As Object = Nothing) As Object
        If IsNullValue(v) Then Return Nothing
        Dim d As Decimal = Convert.ToDecimal(v, Globalization.CultureInfo.InvariantCulture)
        If IsNullValue(scale) Then Return d
        Return Math.Round(d, CInt(scale), MidpointRounding.AwayFromZero)
    End Function
    Public Shared Function TO_FLOAT(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)
    End Function
    Public Shared Function ROUND(ByVal v As Object, Optional ByVal precision As Object = 0) As Object
        If IsNullValue(v) Then Return Nothing
        Return EngineHelperInternal.x_ROUND(v, precision)
    End Function
    Public Shared Function TRUNC(ByVal v As Object, Optional ByVal precision As Object = Nothing) As Object
        If IsNullValue(v) Then Return Nothing
        Return EngineHelperInternal.x_Trunc(v, precision)
    End Function
    Public Shared Function ABS(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return If(v < 0, -v, v)
    End Function
    Public Shared Function CEIL(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Math.Ceiling(CDec(v))
    End Function
    Public Shared Function FLOOR(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Math.Floor(CDec(v))
    End Function
    Public Shared Function POWER(ByVal b As Object, ByVal e As Object) As Object
        If IsNullValue(b) OrElse IsNullValue(e) Then Return Nothing
        Return Math.Pow(CDbl(b), CDbl(e))
    End Function
    Public Shared Function SQRT(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Math.Sqrt(CDbl(v))
    End Function
    Public Shared Function EXP(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Math.Exp(CDbl(v))
    End Function
    Public Shared Function LN(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Math.Log(CDbl(v))
    End Function
    Public Shared Function SIGN(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return Math.Sign(CDbl(v))
    End Function
    Public Shared Function [MOD](ByVal a As Object, ByVal b As Object) As Object
        Return OpMod(a, b)
    End Function
    ''' <summary>
    ''' True when value equals one of the arguments; a last Boolean argument False compares text
    ''' without case.
    ''' </summary>
    Public Shared Function [In](ByVal value As Object, ByVal ParamArray args() As Object) As Object
        Return EngineHelperInternal.x_In(value, args)
    End Function
    ''' <summary>
    ''' DECODE(value, search1, result1 [, search2, result2 ...] [, default]).
    ''' </summary>
    Public Shared Function DECODE(ByVal value As Object, ByVal ParamArray args() As Object) As Object
        For i As Integer = 0 To args.Length - 2 Step 2
            If IsNullValue(value) AndAlso IsNullValue(args(i)) Then Return args(i + 1)
            If Not IsNullValue(value) AndAlso Not IsNullValue(args(i)) AndAlso value = args(i) Then Return args(i + 1)
        Next
        If args.Length Mod 2 = 1 Then Return args(args.Length - 1)
        Return Nothing
    End Function
    Public Shared Function GREATEST(ByVal ParamArray args() As Object) As Object
        Return EngineHelperInternal.x_GREATEST_OR_LEAST(True, args)
    End Function
    Public Shared Function LEAST(ByVal ParamArray args() As Object) As Object
        Return EngineHelperInternal.x_GREATEST_OR_LEAST(False, args)
    End Function
    Public Shared Function MD5(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return EngineHelperInternal.x_MD5(v)
    End Function
    Public Shared Function SOUNDEX(ByVal s As Object) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_Soundex(CStr(s))
    End Function
    Public Shared Function ENC_BASE64(ByVal v As Object) As Object
        If IsNullValue(v) Then Return Nothing
        Return EngineHelperInternal.x_Enc_Base64(v)
    End Function
    Public Shared Function DEC_BASE64(ByVal s As Object, Optional ByVal returnAsByteArray As Boolean = False) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_Dec_Base64(CStr(s), returnAsByteArray)
    End Function
    Public Shared Function REG_MATCH(ByVal s As Object, ByVal pattern As Object, Optional ByVal ignoreCase As Boolean = False) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_REG_MATCH(s, pattern, ignoreCase)
    End Function
    Public Shared Function REG_REPLACE(ByVal s As Object, ByVal pattern As Object, ByVal replacement As String, Optional ByVal numReplacements As Integer = -1) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_REG_REPLACE(s, pattern, replacement, numReplacements)
    End Function
    Public Shared Function REG_EXTRACT(ByVal s As Object, ByVal pattern As Object, Optional ByVal subPatternNum As Integer = 1) As Object
        If IsNullValue(s) Then Return Nothing
        Return EngineHelperInternal.x_REG_EXTRACT(s, pattern, subPatternNum)
    End Function
    Public Shared Function ADD_TO_DATE(ByVal d As Object, ByVal format As String, ByVal amount As Object) As Object
        If IsNullValue(d) OrElse IsNullValue(amount) Then Return Nothing
        Return EngineHelperInternal.x_ADD_TO_DATE(d, format, amount)
    End Function
    Public Shared Function DATE_DIFF(ByVal d1 As Object, ByVal d2 As Object, ByVal format As String) As Object
        If IsNullValue(d1) OrElse IsNullValue(d2) Then Return Nothing
        Return EngineHelperInternal.x_DATEDIFF(d1, d2, format)
    End Function
    Public Shared Function GET_DATE_PART(ByVal d As Object, ByVal format As String) As Object
        If IsNullValue(d) Then Return Nothing
        Return EngineHelperInternal.x_GET_DATE_PART(d, format)
    End Function
    Public Shared Function SET_DATE_PART(ByVal d As Object, ByVal format As String, ByVal value As Object) As Object
        If IsNullValue(d) OrElse IsNullValue(value) Then Return Nothing
        Return EngineHelperInternal.x_SetDatePart(d, format, value)
    End Function
    Public Shared Function DATE_COMPARE(ByVal d1 As Object, ByVal d2 As Object) As Object
        If IsNullValue(d1) OrElse IsNullValue(d2) Then Return Nothing
        Return EngineHelperInternal.x_DATE_COMPARE(d1, d2)
    End Function
    Public Shared Function LAST_DAY(ByVal d As Object) As Object
        If IsNullValue(d) Then Return Nothing
        Dim dt As Date = CDate(d)
        Return New Date(dt.Year, dt.Month, Date.DaysInMonth(dt.Year, dt.Month), dt.Hour, dt.Minute, dt.Second)
    End Function
    Public Shared Function SYSTIMESTAMP(Optional ByVal format As String = "SS") As Object
        Return EngineHelperInternal.x_SYSTIMESTAMP(format)
    End Function
#End Region

End Class
