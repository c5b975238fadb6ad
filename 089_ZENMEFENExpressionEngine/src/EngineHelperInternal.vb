Option Infer On

Friend NotInheritable Class EngineHelperInternal
    ''' <summary>
    ''' Digit alphabet for x_AnyBaseToDecimal. A character's index is its digit value, so '0'-'9'
    ''' are 0-9, 'A'-'Z' are 10-35 and 'a'-'z' are 36-61. The string length (62) caps the accepted
    ''' base.
    ''' </summary>
    Private Const characters As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"
    ''' <summary>
    ''' Fallback PBKDF2 salt bytes that x_GetAlgByPwd uses whenever the caller passes a null or
    ''' empty salt. Every such call derives its key from the password plus these shared bytes.
    ''' </summary>
    Private Shared _saltAES As Byte() = System.Text.Encoding.ASCII.GetBytes("CHANGE_ME_SALT")
    Private Shared _rnd As New Random()
    ''' <summary>
    ''' Exact powers of ten from 10^0 to 10^19 (20 entries), indexed by scale in x_TruncateDecimal.
    ''' A scale of 20 or more falls back to Math.Pow.
    ''' </summary>
    Private Shared _pow10 As Double() = {1, 10, 100, 1000, 10000, 100000, 1000000, 10000000, 100000000, 1000000000,
10000000000, 100000000000, 1000000000000, 10000000000000, 100000000000000, 1000000000000000,
10000000000000000, 100000000000000000, 1000000000000000000, 1.0E+19}

    ''' <summary>
    ''' Loose three-slot holder. In the cipher cache built by x_GetAlgByPwd, Key holds the
    ''' RijndaelManaged instance, Value its encryptor and Tag its decryptor. The AES methods read
    ''' Value and Tag by position, so that slot order must be kept.
    ''' </summary>
    Public Class KeyValue
        Public Key As Object
        Public Value As Object
        Public Tag As Object

        ''' <summary>
        ''' The two-slot form leaves Tag as Nothing.
        ''' </summary>
        Public Sub New(ByVal k As Object, ByVal v As Object)
            Key = k
            Value = v
        End Sub

        Public Sub New(ByVal k As Object, ByVal v As Object, ByVal t As Object)
            Key = k
            Value = v
            Tag = t
        End Sub
    End Class

    ''' <summary>
    ''' Left-pads to exactly padLength characters, or cuts a longer value down to its first
    ''' padLength characters; a null value or negative length gives Nothing. A multi-character pad
    ''' is repeated and trimmed, e.g. x_LPAD("7", 4, "ab"): padLen 3, builder "ab" then "abab",
    ''' trimmed to "aba", result "aba7".
    ''' </summary>
    Public Shared Function x_LPAD(ByVal value As Object, ByVal padLength As Integer, ByVal padStr As String) As String
        If value Is Nothing OrElse padLength < 0 Then
            Return Nothing
        End If

        ' Late-bound conversion under Option Strict Off, so numbers and dates become their
        ' ToString text before their length is measured.
        Dim strVal As String = value

        If strVal.Length > padLength Then
            Return strVal.Substring(0, padLength)
        ElseIf strVal.Length = padLength Then
            Return strVal
        Else
            If padStr.Length > 1 Then
                Dim sb As New System.Text.StringBuilder
                Dim padLen = padLength - strVal.Length
                sb.Append(padStr)

                ' Appends whole pad repetitions until there are at least padLen characters. The
                ' next step removes the overshoot from the end, so the pattern always begins with
                ' its first character.
                While sb.Length < padLen
                    sb.Append(padStr)
                End While

                If sb.Length > padLen Then
                    sb.Remove(padLen, sb.Length - padLen)
                End If

                sb.Append(strVal)

                Return sb.ToString
            Else
                ' A single-character pad is converted from String to Char for String.PadLeft.
                Return strVal.PadLeft(padLength, padStr)
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirror of x_LPAD with the same truncation and null rules, but the pad goes after the value,
    ''' e.g. x_RPAD("7", 4, "ab") gives "7aba".
    ''' </summary>
    Public Shared Function x_RPAD(ByVal value As Object, ByVal padLength As Integer, ByVal padStr As String) As String
        If value Is Nothing OrElse padLength < 0 Then
            Return Nothing
        End If

        Dim strVal As String = value

        If strVal.Length > padLength Then
            Return strVal.Substring(0, padLength)
        ElseIf strVal.Length = padLength Then
            Return strVal
        Else
            If padStr.Length > 1 Then
                Dim sb As New System.Text.StringBuilder
                Dim padLen = padLength - strVal.Length
                sb.Append(padStr)

                While sb.Length < padLen
                    sb.Append(padStr)
                End While

                If sb.Length > padLen Then
                    sb.Remove(padLen, sb.Length - padLen)
                End If

                ' Inserting the value at index 0 places it before the already trimmed pad text.
                sb.Insert(0, strVal)

                Return sb.ToString
            Else
                Return strVal.PadRight(padLength, padStr)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the decoded bytes by default, or reads them as UTF-8 text when returnAsByteArr is
    ''' False. Convert.FromBase64String throws FormatException on malformed input, and nothing here
    ''' catches it.
    ''' </summary>
    Public Shared Function x_Dec_Base64(ByVal encodedValue As String, Optional ByVal returnAsByteArr As Boolean = True) As Object
        If encodedValue Is Nothing Then
            Return Nothing
        End If

        If returnAsByteArr Then
            Return Convert.FromBase64String(encodedValue)
        Else
            Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(encodedValue))
        End If
    End Function

    Public Shared Function x_Enc_Base64(ByVal clearText As Object) As String
        If clearText Is Nothing Then
            Return Nothing
        End If

        ' A Byte() is encoded as is. Any other value is converted to String and encoded as UTF-8,
        ' the same encoding x_Dec_Base64 uses for its text result.
        If TypeOf clearText Is Byte() Then
            Return Convert.ToBase64String(clearText)
        Else
            Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(clearText))
        End If
    End Function

    ''' <summary>
    ''' Returns the cipher set cached under the password and salt strings joined together, building
    ''' it on first use. The caller owns algDictAES and it is added to here. The same dictionary
    ''' must reach x_Internal_AES_Encrypt and x_Internal_AES_Decrypt for them to share cached
    ''' transforms.
    ''' </summary>
    Public Shared Function x_GetAlgByPwd(ByVal pwd As String, ByVal salt As String, _
                                     ByVal algDictAES As Dictionary(Of String, Object)) As KeyValue
        Dim alg As KeyValue = Nothing
        Dim key As String = pwd + salt

        ' A cache hit skips key derivation, so PBKDF2 runs once per distinct password and salt
        ' pair held in the dictionary.
        If algDictAES.ContainsKey(key) Then
            alg = algDictAES(key)
        End If

        If alg Is Nothing Then
            Dim objAlgAES As Security.Cryptography.RijndaelManaged = Nothing
            Dim objGenerateBytes As New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, _saltAES)
            Dim AESEncryptor As System.Security.Cryptography.ICryptoTransform
            Dim AESDecryptor As System.Security.Cryptography.ICryptoTransform


            ' An empty or null salt selects the shared _saltAES bytes; any other salt is used as
            ' its ASCII bytes.
            If String.IsNullOrEmpty(salt) Then
                objGenerateBytes = New Security.Cryptography.Rfc2898DeriveBytes(pwd, _saltAES)
            Else
                objGenerateBytes = New System.Security.Cryptography.Rfc2898DeriveBytes(pwd, System.Text.Encoding.ASCII.GetBytes(salt))
            End If

            objAlgAES = New Security.Cryptography.RijndaelManaged

            ' KeySize and BlockSize are in bits. With RijndaelManaged defaults of 256 and 128,
            ' this takes 32 key bytes and then the next 16 bytes of the same derived stream as the
            ' IV. The IV is therefore fixed for a given password and salt. The Double quotient is
            ' converted to Integer implicitly.
            objAlgAES.Key = objGenerateBytes.GetBytes(objAlgAES.KeySize / 8)
            objAlgAES.IV = objGenerateBytes.GetBytes(objAlgAES.BlockSize / 8)

            ' The transforms are created once and stored in the entry, so later calls that hit the
            ' cache reuse these same objects.
            AESEncryptor = objAlgAES.CreateEncryptor(objAlgAES.Key, objAlgAES.IV)
            AESDecryptor = objAlgAES.CreateDecryptor(objAlgAES.Key, objAlgAES.IV)
            alg = New KeyValue(objAlgAES, AESEncryptor, AESDecryptor)

            ' Stored under the concatenated string that was looked up above.
            algDictAES.Add(key, alg)
        End If

        Return alg
    End Function

    ''' <summary>
    ''' Encrypts the text as UTF-16 (Encoding.Unicode) bytes and returns Base64 by default, or raw
    ''' bytes when returnAsByteArr is True. x_Internal_AES_Decrypt decodes with the same UTF-16
    ''' encoding, so the two must stay paired.
    ''' </summary>
    Public Shared Function x_Internal_AES_Encrypt(ByVal algDictAES As Dictionary(Of String, Object), ByVal clearText As String, _
                                              ByVal Password As String, Optional ByVal salt As String = "", _
                                              Optional ByVal returnAsByteArr As Boolean = False) As Object
        Dim alg = x_GetAlgByPwd(Password, salt, algDictAES)
        Dim plainBytes() = System.Text.Encoding.Unicode.GetBytes(clearText)

        Using ms As New System.IO.MemoryStream
            Dim bytes As Byte()

            Using objcs As New System.Security.Cryptography.CryptoStream(ms, alg.Value, System.Security.Cryptography.CryptoStreamMode.Write)
                objcs.Write(plainBytes, 0, plainBytes.Length)
                ' Closing the CryptoStream flushes the final padded block into ms; reading ms
                ' before this would miss the last block. MemoryStream.ToArray still works after
                ' the stream has been closed.
                objcs.Close()
            End Using

            bytes = ms.ToArray

            If returnAsByteArr Then
                Return bytes
            Else
                Return Convert.ToBase64String(bytes)
            End If
        End Using
    End Function

    ''' <summary>
    ''' Accepts ciphertext as a Byte() or as a Base64 string and runs it through the cached
    ''' decryptor held in Tag. It returns UTF-16 text unless raw bytes are requested. The password
    ''' and salt select the cache entry, so they must match the ones used to encrypt.
    ''' </summary>
    Public Shared Function x_Internal_AES_Decrypt(ByVal algDictAES As Dictionary(Of String, Object), ByVal encrypetedText As Object, _
                                              ByVal password As String, Optional ByVal salt As String = "", _
                                              Optional ByVal returnAsByteArr As Boolean = False) As Object
        Dim alg = x_GetAlgByPwd(password, salt, algDictAES)
        Dim encryptedBytes() As Byte

        If TypeOf encrypetedText Is Byte() Then
            encryptedBytes = encrypetedText
        Else
            encryptedBytes = Convert.FromBase64String(encrypetedText)
        End If

        Using ms As New IO.MemoryStream
            Dim bytes As Byte()
            ' Decryption also writes through the transform into a memory stream. Close flushes and
            ' strips the final block's padding before ToArray reads the result.
            Using objcs As New System.Security.Cryptography.CryptoStream(ms, alg.Tag, System.Security.Cryptography.CryptoStreamMode.Write)
                objcs.Write(encryptedBytes, 0, encryptedBytes.Length)
                objcs.Close()
            End Using

            bytes = ms.ToArray

            If returnAsByteArr Then
                Return bytes
            Else
                Return System.Text.Encoding.Unicode.GetString(bytes)
            End If
        End Using
    End Function

    ''' <summary>
    ''' Splits text on a regular-expression delimiter and returns the 1-based occurrence-th piece.
    ''' For example, text "a1b22c" with delimiter "\d+" and occurrence 2 gives pieces a, b, c and
    ''' returns "b". Occurrence must be at least 1, since subtracting one turns it into a zero-based
    ''' index.
    ''' </summary>
    Public Shared Function x_REG_TOKEN(ByVal text As String, ByVal delimiter_string As String, ByVal occurrence As Integer, _
                                   ByVal ignoreCase As Boolean) As String
        If String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(delimiter_string) Then
            Return Nothing
        End If

        Dim tokens As String()

        If ignoreCase Then
            tokens = System.Text.RegularExpressions.Regex.Split(text, delimiter_string, _
                                                                System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Else
            tokens = System.Text.RegularExpressions.Regex.Split(text, delimiter_string)
        End If

        ' Asking for more pieces than exist returns Nothing instead of failing.
        If occurrence > tokens.Length Then
            Return Nothing
        Else
            Return tokens(occurrence - 1)
        End If
    End Function

    ''' <summary>
    ''' Counts the pieces Regex.Split produces, not the delimiter matches. "a,b," split on ","
    ''' yields 3, because a trailing delimiter leaves an empty last piece. The count is boxed as
    ''' Object so that Nothing can be returned for empty input.
    ''' </summary>
    Public Shared Function x_REG_TOKENCOUNT(ByVal text As String, ByVal delimiter_string As String, ByVal ignoreCase As Boolean) As Object
        If String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(delimiter_string) Then
            Return Nothing
        End If

        Dim tokens As String()

        If ignoreCase Then
            tokens = System.Text.RegularExpressions.Regex.Split(text, delimiter_string, _
                                                                System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Else
            tokens = System.Text.RegularExpressions.Regex.Split(text, delimiter_string)
        End If

        Return tokens.Length
    End Function

    ''' <summary>
    ''' Plain-text counterpart of x_REG_TOKEN with the same 1-based occurrence rule. A delimiter
    ''' longer than one character is treated as a set of separate split characters, not as a
    ''' sequence, so ";," on "a;b,c" gives a, b, c.
    ''' </summary>
    Public Shared Function x_TOKEN(ByVal text As String, ByVal delimiter_string As String, ByVal occurrence As Integer) As String
        If String.IsNullOrEmpty(text) OrElse String.IsNullOrEmpty(delimiter_string) Then
            Return Nothing
        End If

        Dim tokens As String()

        If delimiter_string.Length > 1 Then
            tokens = text.Split(delimiter_string.ToCharArray)
        Else
            ' A one-character delimiter is converted from String to a Char array for String.Split.
            tokens = text.Split(delimiter_string)
        End If

        If occurrence > tokens.Length Then
            Return Nothing
        Else
            Return tokens(occurrence - 1)
        End If
    End Function

    ''' <summary>
    ''' Returns the number of non-overlapping occurrences of pattern, not a token count, so "a,b,c"
    ''' with "," yields 2 rather than 3.
    ''' </summary>
    Public Shared Function x_TOKENCOUNT(ByVal text As String, ByVal pattern As String) As Object
        Return x_CountStringOccurrences(text, pattern)
    End Function

    ''' <summary>
    ''' Scans forward, restarting just past each match so matches never overlap. "aaaa" with "aa"
    ''' finds index 0, resumes at 2, finds index 2, resumes at 4 and stops, giving 2.
    ''' String.IndexOf(String, Integer) compares using the current culture.
    ''' </summary>
    Public Shared Function x_CountStringOccurrences(ByVal text As String, ByVal pattern As String) As Object
        If text Is Nothing OrElse pattern Is Nothing Then
            Return Nothing
        End If

        ' Required guard: IndexOf with an empty pattern matches at every position and i would
        ' advance by zero, so the loop would never end.
        If pattern.Length = 0 Then
            Return 0
        End If

        ' Loop through all instances of the string 'text'.
        Dim count As Integer = 0
        Dim i As Integer = 0

        ' x_InlineAssignHelper stores the search result in i and returns it, so the loop tests and
        ' updates i in one expression.
        While (x_InlineAssignHelper(i, text.IndexOf(pattern, i)) <> -1)
            i += pattern.Length
            count += 1
        End While

        Return count
    End Function

    ''' <summary>
    ''' Assigns value to the ByRef target and returns it, giving VB an assignment that can sit
    ''' inside an expression.
    ''' </summary>
    Private Shared Function x_InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    ''' <summary>
    ''' Returns a boxed Boolean from Regex.IsMatch, or Nothing when subject or pattern is null or
    ''' empty. Both arrive as Object and are converted to String at run time.
    ''' </summary>
    Public Shared Function x_REG_MATCH(ByVal subject As Object, _
                                    ByVal pattern As Object, ByVal ignoreCase As Boolean) As Object
        If String.IsNullOrEmpty(subject) OrElse String.IsNullOrEmpty(pattern) Then
            Return Nothing
        End If

        If ignoreCase Then
            Return System.Text.RegularExpressions.Regex.IsMatch(subject, pattern, _
                                                                System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Else
            Return System.Text.RegularExpressions.Regex.IsMatch(subject, pattern)
        End If
    End Function

    ''' <summary>
    ''' Replaces regex matches: all of them when numReplacements is 0, otherwise only the first
    ''' numReplacements. For a limit it cuts the input just after the last match to keep and
    ''' replaces within that prefix. Example: "a1b2c3", pattern "\d", "#", limit 2. The second match
    ''' ends at index 4, prefix "a1b2" becomes "a#b#", and "c3" is appended unchanged, giving
    ''' "a#b#c3".
    ''' </summary>
    Public Shared Function x_REG_REPLACE(ByVal input As Object, ByVal pattern As Object, _
                                      ByVal replacement As String, ByVal numReplacements As Integer) As Object
        If String.IsNullOrEmpty(input) OrElse String.IsNullOrEmpty(pattern) Then
            Return Nothing
        End If

        If numReplacements = 0 Then
            Return System.Text.RegularExpressions.Regex.Replace(input, pattern, replacement)
        Else
            ' Getting the number of matches of the original regular expression
            Dim ms = System.Text.RegularExpressions.Regex.Matches(input, pattern)

            ' Splitting is needed only when there are more matches than the limit; with equal
            ' counts, replacing everything gives the same result.
            If ms IsNot Nothing AndAlso ms.Count > numReplacements Then
                ' If the number of matches is GREATER than the maximum specified number of replacements:
                ' Extract the substring until the position following the last match that we want to replace
                Dim intermediateExpr = input.ToString.Substring(0, ms(numReplacements - 1).Index + ms(numReplacements - 1).Length)

                ' Grab the rest of the original input
                Dim fullExpr = input.ToString.Substring(ms(numReplacements - 1).Index + ms(numReplacements - 1).Length)

                ' Do the replacement as specified by the user
                Dim changed = System.Text.RegularExpressions.Regex.Replace(intermediateExpr, pattern, replacement)

                ' And reattach the part we haven't considered.
                Return changed & fullExpr
            Else
                ' If the number of matches is fewer than the specified *maximum* number of replacements
                ' the specified *maximum* number of replacements parameter is ignored; we just let Regex replace
                ' everything it can...
                Return System.Text.RegularExpressions.Regex.Replace(input, pattern, replacement)
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the text of group subPatternNum from the first match, where 0 is the whole match.
    ''' When nothing matches or the group number does not exist, Match and GroupCollection return
    ''' unsuccessful objects rather than Nothing. In those cases the result is an empty string.
    ''' </summary>
    Public Shared Function x_REG_EXTRACT(ByVal subject As Object, ByVal pattern As Object, ByVal subPatternNum As Integer) As Object
        If String.IsNullOrEmpty(subject) OrElse String.IsNullOrEmpty(pattern) Then
            Return Nothing
        End If

        Dim m = System.Text.RegularExpressions.Regex.Match(subject, pattern)

        If m IsNot Nothing Then
            Dim g = m.Groups(subPatternNum)

            If g IsNot Nothing Then
                Return g.Value
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the greatest/least value of all members of the input array. The array members are not limited
    ''' to the same data type. The first element of the array can be a boolean flag, which is then skipped.
    ''' </summary>
    Public Shared Function x_GREATEST_OR_LEAST(ByVal returnMax As Boolean, ByVal ParamArray args As Object()) As Object
        ' Without a leading Boolean flag, string comparisons ignore case.
        Dim ignoreCase As Boolean = True

        ' Check whether this array contains the boolean flag for setting case-insensitive comparisons
        Dim start As Integer = 0
        ' The flag is recognised only in the first slot. args(0) is read before any length check,
        ' so at least one argument is required. With a flag, the running extreme starts at
        ' args(1); if the flag is the only argument, the loop does not run and the flag itself is
        ' returned.
        Dim flagExists As Boolean = TypeOf args(0) Is Boolean
        Dim max As Object = args(0)
        Dim len As Integer

        If flagExists Then
            start = 1
            len = args.Length - 1
            ignoreCase = CBool(args(0))

            If len >= 1 Then
                max = args(1)
            End If
        Else
            ' Without a flag the loop begins at args(0), which is first compared with itself,
            ' gives 0 and leaves max unchanged.
            len = args.Length - 1
        End If

        ' Do the comparison for all the members of the array
        For i As Integer = start To len
            ' Each item's own type picks the comparison, which is made late-bound against max, the
            ' item that has won so far. For returnMax True and 3, 7, 5: max starts at 3, 7
            ' compares greater and replaces it, 5 compares less, so 7 is returned as the original
            ' boxed value.
            Dim item = args(i)
            Dim result As Integer

            ' A single null item anywhere makes the whole result Nothing.
            If item Is Nothing Then
                Return Nothing
            ElseIf TypeOf item Is String Then
                result = [String].Compare(item, max, ignoreCase)
            ElseIf x_IsNumericType(item) Then
                Dim val = CDbl(item)

                If val < max Then
                    result = -1
                ElseIf val = max Then
                    result = 0
                Else
                    result = 1
                End If
            ElseIf TypeOf item Is Date Then
                result = CDate(item).CompareTo(max)
            Else
                ' Types other than String, those accepted by x_IsNumericType, and Date raise an
                ' exception.
                Throw New Exception("Datatype not supported")
            End If

            If returnMax Then
                If result > 0 Then
                    max = item
                End If
            Else
                If result < 0 Then
                    max = item
                End If
            End If
        Next

        Return max
    End Function

    ''' <summary>
    ''' Hex MD5 of the string's ASCII bytes, as 32 uppercase digits. ASCII encoding turns non-ASCII
    ''' characters into '?'. This overload and the Object overload below, which uses UTF-8,
    ''' therefore agree only for pure ASCII text. A String argument binds to this overload.
    ''' </summary>
    Public Shared Function x_MD5(ByVal str As String) As String
        Dim data() As Byte = System.Text.Encoding.ASCII.GetBytes(str)
        data = System.Security.Cryptography.MD5.Create().ComputeHash(data)
        Dim sBuilder As New System.Text.StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        Dim i As Integer

        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("X2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' Extracts one part of a date, matching the specifier case-insensitively; some specifiers
    ''' return numbers and others strings. For year 1234, "Y" gives 4 as Integer, "YY" the string
    ''' "34" and "YYY" "234". "DD", "MM", "HH" and "SS" return zero-padded strings, while "D", "M",
    ''' "H" and "S" return integers.
    ''' </summary>
    Public Shared Function x_DATEPART(ByVal val As Object, ByVal partformat As String) As Object
        If val Is Nothing Then
            Return Nothing
        End If

        Dim dt = CDate(val)

        Select Case partformat.ToUpper
            Case "YYYY"
                Return dt.Year
            Case "Y"
                ' These Substring positions exist only when the year prints as four digits.
                Return CInt(dt.Year.ToString.Substring(3, 1))
            Case "YY"
                Return dt.Year.ToString.Substring(2, 2)
            Case "YYY"
                Return dt.Year.ToString.Substring(1, 3)
            Case "D"
                Return dt.Day
            Case "DD"
                Return dt.Day.ToString("00")
            Case "DDD", "YD"
                Return dt.DayOfYear
            Case "DAY"
                ' Day and month names come from the current culture.
                Return dt.ToString("dddd")
            Case "DY"
                Return dt.ToString("ddd")
            Case "M"
                Return dt.Month
            Case "MM"
                Return dt.Month.ToString("00")
            Case "MON"
                Return dt.ToString("MMM")
            Case "MONTH"
                Return dt.ToString("MMMM")
            Case "H"
                Return dt.Hour
            Case "HH24", "HH"
                Return dt.Hour.ToString("00")
            Case "HH12"
                Return dt.ToString("hh")
            Case "MI"
                Return dt.Minute
            Case "S"
                Return dt.Second
            Case "SS"
                Return dt.Second.ToString("00")
            Case "MS"
                Return dt.Millisecond
            Case "US"
                ' dt0 is dt with the sub-second part dropped, so dt - dt0 is the fraction of the
                ' current second in 100 ns ticks. Dividing by 10 gives whole microseconds, e.g.
                ' 1234567 ticks give 123456.
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                Dim ts As TimeSpan = dt - dt0

                Return Math.Truncate(ts.Ticks / 10)
            Case "NS"
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)

                ' Each tick is 100 ns, so multiplying by 100 gives nanoseconds within the second,
                ' always a multiple of 100.
                Return (dt - dt0).Ticks * 100
            Case "W", "WD"
                ' Weekday numbered from Monday as 1 to Sunday as 7.
                Return DatePart(DateInterval.Weekday, dt, FirstDayOfWeek.Monday, FirstWeekOfYear.Jan1)
            Case "WW"
                ' Week of year counted from the week that holds January 1, with weeks starting on
                ' Sunday.
                Return DatePart(DateInterval.WeekOfYear, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            Case "Q"
                Return DatePart(DateInterval.Quarter, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            Case "J"
                ' Returns the whole Julian day number computed by x_DateTimeToJulian.
                Return x_DateTimeToJulian(dt)
            Case Else
                Throw New Exception("Unsupported format [" & partformat & "].")
        End Select
    End Function

    ''' <summary>
    ''' Parses a signed number written with the characters alphabet in bases 2 to 62. Digits are
    ''' case-sensitive, so "ff" is rejected in base 16 ('f' is 41) and must be written "FF". "1Z" in
    ''' base 36 is 1*36 + 35 = 71. An empty string gives 0, and a result outside Integer range
    ''' raises an overflow.
    ''' </summary>
    Public Shared Function x_AnyBaseToDecimal(ByVal input As String, ByVal nBase As Integer) As Integer
        ' check if the base is valid
        If nBase < 2 OrElse nBase > characters.Length Then
            Throw New ArgumentOutOfRangeException("nBase", nBase,
                                                  "Range: 2.." + characters.Length.ToString())
        End If

        Dim nNumber As Integer = 0
        ' this will hold the Int32 representation

        ' adding a negative sign?
        Dim bMinus As Boolean = False

        ' A single leading minus is recognised; it is stripped here and reapplied after the digits
        ' are summed.
        If input.StartsWith("-") Then
            bMinus = True
            input = input.Substring(1)
        End If

        ' let's convert!
        For i As Integer = 0 To input.Length - 1
            ' calculate the number with the current digit
            Dim nCurrentDigitValue As Integer = characters.IndexOf(input(i))

            ' look for invalid digits
            If nCurrentDigitValue >= nBase OrElse nCurrentDigitValue < 0 Then
                Throw New ArgumentOutOfRangeException("input[" + i.ToString() + "]", input(i),
                                                      "This character is not valid for base " + nBase.ToString())
            End If

            ' Each digit is weighted by nBase raised to its distance from the rightmost position.
            ' Math.Pow returns a Double, which CInt turns back into an Integer.
            nNumber += nCurrentDigitValue * CInt(Math.Pow(nBase, (input.Length - i - 1)))
        Next i

        ' if it had a minus sign, apply it to the result
        If bMinus Then
            nNumber = -nNumber
        End If

        ' return the result
        Return nNumber
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the occurrence-th match of searchval, or 0 when there is
    ''' none, comparing with the current culture. start is 1-based and 0 behaves like 1; a negative
    ''' start searches backward, with -1 meaning the last character. Forward example: "abcabc",
    ''' "bc", start 1, occurrence 2 finds the first match at 1, resumes at 3, finds index 4 and
    ''' returns 5.
    ''' </summary>
    Public Shared Function x_INSTR(ByVal value As String, ByVal searchval As String, ByVal start As Integer, _
                               ByVal occurrence As Integer, ByVal caseSensetive As Boolean) As Object
        If value Is Nothing OrElse searchval Is Nothing Then
            Return Nothing
        End If

        Dim compType As System.StringComparison

        If caseSensetive = False Then
            compType = StringComparison.CurrentCultureIgnoreCase
        Else
            compType = StringComparison.CurrentCulture
        End If

        Dim pos, len As Integer

        If start = 0 Then
            pos = 0
            len = value.Length - pos
        ElseIf start < 0 Then
            ' For a negative start, the offset from the end becomes a zero-based index counted
            ' from the right. Start -1 gives pos 0 and len equal to the full length; pos then
            ' becomes the index of the last character, where LastIndexOf begins.
            pos = (start * -1) - 1
            len = value.Length - pos

            pos = value.Length - 1 - pos
        Else
            pos = start - 1
            len = value.Length - pos
        End If

        ' An occurrence of 1 or less skips this loop and returns the first match; each pass moves
        ' past one earlier match.
        If occurrence > 1 Then
            For i As Long = 1 To occurrence - 1
                If start < 0 Then
                    ' Backward pass: after a match, pos steps left by the search length and len
                    ' shrinks to the characters from 0 to pos. For "abcabc", "bc", start -1,
                    ' occurrence 2, the first match is at 4 and pos becomes 2. The final search
                    ' then finds 1 and returns 2.
                    pos = value.LastIndexOf(searchval, pos, len, compType)
                    pos = pos - searchval.Length
                    len = (pos + 1)
                Else
                    pos = value.IndexOf(searchval, pos, len, compType)
                    If pos < 0 Then
                        Return 0
                    End If
                    ' The forward pass resumes right after the match, so matches never overlap.
                    pos = pos + searchval.Length
                    len = value.Length - pos
                End If

                ' A negative pos after the backward step means no earlier match remains, reported
                ' as 0.
                If pos < 0 Then
                    Return 0
                End If
            Next

        End If

        If start < 0 Then
            pos = value.LastIndexOf(searchval, pos, len, compType)
        Else
            pos = value.IndexOf(searchval, pos, len, compType)
        End If

        ' Converts the zero-based index to the 1-based result, with 0 for no match.
        If pos >= 0 Then
            pos += 1
        Else
            pos = 0
        End If

        Return pos
    End Function

    ''' <summary>
    ''' Rounds off the given number to the specified number of decimal places. Defaults to 0 (rounding to integral values).
    ''' </summary>
    Public Shared Function x_ROUND(ByVal num As Object) As Object
        ' Defaults to 0 digits.
        Return x_ROUND(num, 0)
    End Function

    ''' <summary>
    ''' A Date goes to x_ROUND_DATE, with precision read as a format specifier. Anything else is
    ''' rounded numerically, with precision as a digit count.
    ''' </summary>
    Public Shared Function x_ROUND(ByVal val As Object, ByVal precision As Object) As Object
        If val Is Nothing Then
            Return Nothing
        End If

        If TypeOf val Is Date Then
            Return x_ROUND_DATE(val, precision)
        Else
            Return x_ROUND_NUMBER(val, precision)
        End If
    End Function

    ''' <summary>
    ''' Rounds a date to the nearest unit named by format, case-insensitively; a null or empty
    ''' format means day. Each branch builds a new Date at the start of the unit, clearing smaller
    ''' parts. For example, 15:40 with "D" rounds to midnight of the next day. Any other specifier,
    ''' including "MS", raises an exception.
    ''' </summary>
    Public Shared Function x_ROUND_DATE(ByVal dateval As Object, ByVal format As Object) As Object
        If String.IsNullOrEmpty(format) Then
            format = "D"
        End If

        Dim dt = CDate(dateval)

        Select Case format.ToUpper
            Case "Y", "YY", "YYY", "YYYY"
                ' Returns January 1 of the next year, if the given date is in the second half of the year.
                If dt.Month >= 7 Then
                    Return New Date(dt.AddYears(1).Year, 1, 1)
                Else
                    Return New Date(dt.Year, 1, 1)
                End If
            Case "M", "MM", "MON", "MONTH"
                ' Returns the first day of the next month, if the given date is in the second half of the month.
                If dt.Day >= 16 Then
                    Dim ndt As Date = dt.AddMonths(1)
                    Return New Date(ndt.Year, ndt.Month, 1)
                Else
                    Return New Date(dt.Year, dt.Month, 1)
                End If
            Case "D", "DD", "DDD", "DY", "DAY"
                ' Returns the next day's date, if the time of the given date is 12 noon or later.
                If dt.Hour >= 12 Then
                    Dim ndt As Date = dt.AddDays(1.0)
                    Return New Date(ndt.Year, ndt.Month, ndt.Day)
                Else
                    Return New Date(dt.Year, dt.Month, dt.Day)
                End If
            Case "H", "HH", "HH12", "HH24"
                ' Returns the next hour's time, if the given time is 30 minutes or later.
                If dt.Minute >= 30 Then
                    Dim ndt As Date = dt.AddHours(1.0)
                    Return New Date(ndt.Year, ndt.Month, ndt.Day, ndt.Hour, 0, 0)
                Else
                    Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, 0, 0)
                End If
            Case "MI"
                ' Returns the next minute's time, if the given time is at or after the 30th second of the minute.
                If dt.Second >= 30 Then
                    Dim ndt As Date = dt.AddMinutes(1.0)
                    Return New Date(ndt.Year, ndt.Month, ndt.Day, ndt.Hour, ndt.Minute, 0)
                Else
                    Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, 0)
                End If
            Case "S", "SS"
                ' Returns the next second's time, if the given time has 500 milliseconds or more.
                If dt.Millisecond >= 500 Then
                    Dim ndt As Date = dt.AddSeconds(1.0)
                    Return New Date(ndt.Year, ndt.Month, ndt.Day, ndt.Hour, ndt.Minute, ndt.Second)
                Else
                    Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                End If
            Case Else
                Throw New Exception("Unsupported format specifier [" & format & "].")
        End Select
    End Function

    Public Shared Function x_ROUND_NUMBER(ByVal num As Object, ByVal digits As Object) As Object
        ' Rounds halves away from zero unless the three-argument form asks for banker's rounding.
        Return x_ROUND_NUMBER(num, digits, False)
    End Function

    Public Shared Function x_ROUND_NUMBER(ByVal num As Object, _
                                          ByVal digits As Object, _
                                          ByVal isBankersRound As Boolean) As Object
        ' Null digits gives Nothing.
        If digits Is Nothing Then
            Return Nothing
        End If

        Dim numDigits As Integer

        ' A fractional digit count is rounded with Math.Round's default to-even rule, so 1.5
        ' becomes 2 and 2.5 also becomes 2.
        If digits Mod 1 <> 0 Then       ' round the fractional part, e.g. 1.8, etc.
            numDigits = Math.Round(digits)
        Else
            numDigits = digits
        End If

        If numDigits < 0 Then
            ' Round off to the left of the decimal point
            Dim factor As Double = Math.Pow(10, numDigits * -1) ' numDigits is -ve here

            ' Negative digits round to tens, hundreds and so on by scaling down, rounding and
            ' scaling back. 1250 with -2 gives factor 100 and 12.5, which becomes 13 and then 1300
            ' away from zero, or 12 and 1200 with banker's rounding.
            Return Math.Round(CDbl(num) / factor, If(isBankersRound, MidpointRounding.ToEven, MidpointRounding.AwayFromZero)) * factor
        Else
            ' Math.Round without a mode rounds halves to even. The digit count must be inside
            ' Math.Round's range (0 to 15 for Double).
            If isBankersRound Then
                Return Math.Round(num, numDigits)
            Else
                Return Math.Round(num, numDigits, MidpointRounding.AwayFromZero)
            End If
        End If
    End Function

    ''' <summary>
    ''' Deletes files matching sPattern under sPath whose creation time, not last-write time, is
    ''' before midnight today minus olderThanDays. Returns how many were deleted. Directory.GetFiles
    ''' failures, such as a missing folder, happen outside the Try and always propagate.
    ''' </summary>
    Public Shared Function x_DeleteFilesOlderThanNDays(ByVal sPath As String, ByVal sPattern As String, _
                                                      ByVal olderThanDays As Integer, ByVal recursive As Boolean, _
                                                      ByVal continueOnFailure As Boolean) As Integer
        Dim filesToDel() As String

        ' Get all files by the given pattern
        If recursive Then
            filesToDel = System.IO.Directory.GetFiles(sPath, sPattern, IO.SearchOption.AllDirectories)
        Else
            filesToDel = System.IO.Directory.GetFiles(sPath, sPattern, IO.SearchOption.TopDirectoryOnly)
        End If

        ' Loop from array of files
        Dim filePath As String
        Dim f As IO.FileInfo
        Dim deleteCount As Integer

        For Each filePath In filesToDel
            Try
                f = New IO.FileInfo(filePath)

                ' Today has no time part, so with olderThanDays 7 the cutoff is midnight seven
                ' days back whatever the current hour; 0 deletes everything created before today.
                If f.CreationTime < Today.AddDays(-olderThanDays) Then
                    f.Delete()
                    deleteCount += 1
                End If
            Catch ex As Exception
                ' With continueOnFailure the failing file is skipped and not counted. Otherwise
                ' the first failure stops the loop, and files already deleted stay deleted.
                If continueOnFailure = False Then
                    Throw

                End If
            End Try
        Next

        Return deleteCount
    End Function

    ''' <summary>
    ''' Formats dates with EngineHelper.DefaultDateFormat and any other value with ToString; Nothing
    ''' passes through.
    ''' </summary>
    Public Shared Function x_TO_CHAR(ByVal value As Object) As String
        If value Is Nothing Then
            Return value
        End If

        If TypeOf value Is Date Then
            Return CDate(value).ToString(EngineHelper.DefaultDateFormat)
        Else
            Return value.ToString
        End If
    End Function

    ''' <summary>
    ''' Fills placeholder tokens ~0 to ~9 left in an already formatted date string with values .NET
    ''' format strings cannot produce. ~3 (RR) and ~4 (SSSSS) are refused with an exception. Every
    ''' replacement is made of digits, so it cannot create a token for a later check.
    ''' </summary>
    Public Shared Function x_FixUnSupportedFormat(ByVal dtstr As String, ByVal dt As Date) As String
        If dtstr.Contains("~1") Then
            ' ~1 is the day of year; ~2 is the weekday numbered from Sunday as 1.
            dtstr = dtstr.Replace("~1", DatePart(DateInterval.DayOfYear, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        End If

        If dtstr.Contains("~2") Then
            dtstr = dtstr.Replace("~2", DatePart(DateInterval.Weekday, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        End If

        If dtstr.Contains("~3") Then
            Throw New Exception("RR format specifier not supported")
        End If

        If dtstr.Contains("~4") Then
            Throw New Exception("SSSSS format specifier not supported")
        End If

        If dtstr.Contains("~5") Then
            ' ~5 is the Julian day number, ~6 the quarter, and ~7 the week of year counted from
            ' the week holding January 1.
            dtstr = dtstr.Replace("~5", x_DateTimeToJulian(dt))
        End If

        If dtstr.Contains("~6") Then
            dtstr = dtstr.Replace("~6", DatePart(DateInterval.Quarter, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        End If

        If dtstr.Contains("~7") Then
            dtstr = dtstr.Replace("~7", DatePart(DateInterval.WeekOfYear, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
        End If

        If dtstr.Contains("~8") Then
            dtstr = dtstr.Replace("~8", GetWeekOfMonth(dt))
        End If

        If dtstr.Contains("~9") Then
            ' ~9 is the last three year digits and ~0 the last one, so for year 1234 they give
            ' "234" and "4".
            dtstr = dtstr.Replace("~9", dt.ToString("yyyy").Substring(1, 3))
        End If

        If dtstr.Contains("~0") Then
            dtstr = dtstr.Replace("~0", dt.ToString("yyyy").Substring(3, 1))
        End If

        Return dtstr
    End Function

    ''' <summary>
    ''' Week of the month, with weeks starting on the current culture's first day of week. Walks the
    ''' date forward to the last day of its week, then counts whole weeks from the 1st. With Sunday
    ''' first and a month beginning on a Wednesday, the 15th (also a Wednesday) moves to the 18th.
    ''' That is 17 days after the 1st; 17/7 truncates to 2, giving week 3.
    ''' </summary>
    Private Shared Function GetWeekOfMonth(ByVal date1 As Date) As Integer
        Dim TargetDate As Date = New DateTime(date1.Year, date1.Month, 1)
        Dim cal As Globalization.CultureInfo = _
            Globalization.CultureInfo.CurrentCulture
        While date1.Date.AddDays(1).DayOfWeek _
            <> cal.DateTimeFormat.FirstDayOfWeek
            date1 = date1.AddDays(1)
        End While
        Return _
            CInt(Math.Truncate(date1.Subtract(TargetDate).TotalDays / 7)) + 1
    End Function

    ''' <summary>
    ''' Converts to Int64 through Decimal. With the flag set, Fix truncates toward zero (2.7 gives
    ''' 2, -2.7 gives -2). Without it, Convert.ToInt64 rounds to the nearest integer and sends
    ''' halves to the even one (2.5 gives 2, 3.5 gives 4).
    ''' </summary>
    Public Shared Function x_TO_BIGINT(ByVal value As Object, ByVal roundOrTruncateDecimalFlag As Boolean) As Object
        If value Is Nothing Then
            Return value
        End If
        Try
            If roundOrTruncateDecimalFlag = True Then
                Return Convert.ToInt64(Fix(Convert.ToDecimal(value)))
            Else
                Return Convert.ToInt64(Convert.ToDecimal(value))
            End If

        Catch ex As FormatException

            ' Only a FormatException, from text that is not a number, maps to 0; overflow and
            ' invalid-cast errors still propagate.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The "~5" format marks the text as a Julian day number; any other format goes to x_TO_DATE.
    ''' Null or empty text gives Nothing.
    ''' </summary>
    Public Shared Function x_TO_DATE_EX(ByVal dtstr As String, ByVal format As String) As Object
        If dtstr Is Nothing OrElse dtstr = String.Empty Then
            Return Nothing
        End If

        If format = "~5" Then
            Return x_JulianToDateTime(Convert.ToInt64(dtstr))
        Else
            Return x_TO_DATE(dtstr, format)
        End If
    End Function

    ''' <summary>
    ''' Parses with an exact format in the current culture (a Nothing provider), with two fallbacks.
    ''' The first retries with all spaces removed from both text and format. The second also
    ''' shortens ".ffffff" to ".fff" in the format. If that last attempt fails, its FormatException
    ''' propagates. Without a format, Date.Parse applies current-culture rules.
    ''' </summary>
    Public Shared Function x_TO_DATE(ByVal dtstr As String, ByVal format As String) As Object
        If dtstr Is Nothing OrElse dtstr = String.Empty Then
            Return Nothing
        End If

        If Not format Is Nothing AndAlso Not format = String.Empty Then
            Try
                Return Date.ParseExact(dtstr, format, Nothing)
            Catch
                ' Spaces are removed everywhere, not only at the ends, so text whose spacing
                ' differs from the format can still match.
                If format.Contains(" ") Then
                    format = format.Replace(" ", "")
                End If

                If dtstr.Contains(" ") Then
                    dtstr = dtstr.Replace(" ", "")
                End If

                Try
                    Return Date.ParseExact(dtstr, format, Nothing)
                Catch
                    format = format.Replace(".ffffff", ".fff")
                    Return Date.ParseExact(dtstr, format, Nothing)
                End Try
            End Try
        Else
            Return Date.Parse(dtstr)
        End If
    End Function

    ''' <summary>
    ''' Converts a Julian day number to a calendar date at midnight using Gregorian leap-year rules;
    ''' the time of day in the fraction is dropped. Any failure, such as an out-of-range Date, is
    ''' rethrown as a plain Exception carrying the original message.
    ''' </summary>
    Public Shared Function x_JulianToDateTime(ByVal julianDate As Double) As Date
        Try
            Dim z As Double
            Dim a As Double
            Dim b As Double
            Dim c As Double
            Dim d As Double
            Dim e As Double
            Dim f As Double
            Dim jDbl As Double
            Dim jInt As Integer
            Dim mInt As Integer
            Dim yInt As Integer

            ' Julian days begin at noon, so adding 0.5 and flooring gives the whole day number of
            ' the civil date.
            z = Math.Floor(julianDate + 0.5)

            'Post gregorian calendar change (1582/10/04)
            a = Math.Floor((z - 1867216.25) / 36524.25)
            ' a and b adjust z by the leap days the Gregorian rules omit in century years, so the
            ' following steps can treat every year as 365.25 days.
            b = Math.Floor(a / 4)
            jDbl = z + 1 + a - b + 1524

            ' c is the year in a count whose years start in March, and e the month index within
            ' it. f is the days before that month, leaving the day of month in jInt.
            c = Math.Floor((jDbl - 122.1) / 365.25)
            d = Math.Floor(365.25 * c)
            e = Math.Floor((jDbl - d) / 30.6001)
            f = Math.Floor(30.6001 * e)

            jInt = Convert.ToInt32(jDbl - d - f)
            mInt = 0

            ' Months are counted from March, so e of 14 or 15 maps to January or February and
            ' lower values to March through December.
            If e > 13 Then
                mInt = Convert.ToInt32(e - 13)
            Else
                mInt = Convert.ToInt32(e - 1)
            End If

            ' January and February fall into the next civil year of a March-based count, hence the
            ' smaller subtraction.
            If mInt = 1 OrElse mInt = 2 Then
                yInt = Convert.ToInt32(c - 4715)
            Else
                yInt = Convert.ToInt32(c - 4716)
            End If

            Return New Date(yInt, mInt, jInt)
        Catch ex As Exception
            Throw New Exception("Julian date could not be converted: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Tests whether value equals any argument, returning a boxed Boolean, or Nothing for a null
    ''' value. A trailing numeric 1 or -1 selects case-sensitive matching and 0 case-insensitive,
    ''' and the flag is dropped from the list. Such a trailing number is never compared as a
    ''' candidate, so x_In(1, 2, 1) checks only 2.
    ''' </summary>
    Public Shared Function x_In(ByVal value As Object, ByVal ParamArray args() As Object) As Object
        If value Is Nothing Then
            Return Nothing
        End If

        Dim bCaseSesnsetive As Boolean = True
        Dim argCount As Integer = args.Length - 1

        argCount = x_GetArgCntExcludeCaseFlag(args, bCaseSesnsetive)

        If bCaseSesnsetive Then
            For i As Integer = 0 To argCount
                Dim arg = args(i)

                ' Late-bound = compares by runtime types, so numbers compare numerically and 5
                ' matches 5.0. Null candidates are skipped.
                If arg IsNot Nothing AndAlso arg = value Then
                    Return True
                End If
            Next
        Else
            For i As Integer = 0 To argCount
                Dim arg = args(i)

                ' String.Equals receives both sides converted to String and ignores case
                ' ordinally.
                If arg IsNot Nothing AndAlso String.Equals(arg, value, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Reads the last argument as a possible case flag, so args must not be empty. Only types
    ''' accepted by x_IsNumericType count as a flag, so a trailing Boolean stays a value. A numeric
    ''' value other than -1, 0 or 1 is also kept as a value, and bCaseSesnsetive keeps the caller's
    ''' setting.
    ''' </summary>
    Private Shared Function x_GetArgCntExcludeCaseFlag(ByVal args() As Object, ByRef bCaseSesnsetive As Boolean) As Integer
        Dim argCount As Integer = args.Length - 1
        Dim isCaseSensetive = args(args.Length - 1)

        If x_IsNumericType(isCaseSensetive) Then
            If isCaseSensetive = -1 OrElse isCaseSensetive = 1 Then
                bCaseSesnsetive = True
                argCount = args.Length - 2
            ElseIf isCaseSensetive = 0 Then
                bCaseSesnsetive = False
                argCount = args.Length - 2
            End If
        End If

        Return argCount
    End Function

    ''' <summary>
    ''' Recognises Integer, Long, Double, Decimal, Short, Single and UInteger. Byte, SByte, UShort
    ''' and ULong are not counted, so x_GREATEST_OR_LEAST rejects them and x_In does not take them
    ''' as a flag.
    ''' </summary>
    Public Shared Function x_IsNumericType(ByVal value As Object) As Boolean
        If TypeOf value Is Integer OrElse TypeOf value Is Long OrElse _
            TypeOf value Is Double OrElse TypeOf value Is Decimal OrElse _
            TypeOf value Is Short OrElse TypeOf value Is Single OrElse _
            TypeOf value Is UInteger Then

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Replaces every character of inputString that appears in charsToRemove with newChar, or
    ''' deletes it when newChar is the null Char. Null or empty input or character set gives
    ''' Nothing, as does a result emptied by deletion. For example, "Hello" with "lo" and a null
    ''' Char deletes both l's, then the o, leaving "He".
    ''' </summary>
    Public Shared Function x_REPLACECHR(ByVal caseSensetive As Boolean, ByVal inputString As String, _
                                   ByVal charsToRemove As String, ByVal newChar As Char) As String
        If String.IsNullOrEmpty(inputString) Then
            Return Nothing
        End If

        If String.IsNullOrEmpty(charsToRemove) Then
            Return Nothing
        End If

        Dim sb As New Text.StringBuilder(inputString)
        Dim [remove] As Boolean = False

        If newChar = Nothing Then
            [remove] = True
        End If

        If caseSensetive = True Then
            ' if replacement is null then we need to remove the chars; otherwise just
            ' replace with the given replacement char

            For Each strToRemove In charsToRemove.ToCharArray()
                ' Walks backward so that deleting a character does not shift positions still to be
                ' visited.
                For pos As Long = sb.Length - 1 To 0 Step -1
                    If sb.Chars(pos) = strToRemove Then
                        If [remove] Then
                            sb.Remove(pos, 1)
                        Else
                            sb.Chars(pos) = newChar
                        End If
                    End If
                Next
            Next
        Else
            ' if replacement is null then we need to remove the chars; otherwise just
            ' replace with the given replacement char

            For Each c As Char In charsToRemove.ToCharArray()
                ' Case-insensitive mode lowers both sides with Char.ToLower in the current culture
                ' before comparing.
                Dim strToRemove As Char = Char.ToLower(c)

                For pos As Long = sb.Length - 1 To 0 Step -1
                    Dim x As Char = sb.Chars(pos)

                    If strToRemove = Char.ToLower(x) Then
                        If [remove] Then
                            sb.Remove(pos, 1)
                        Else
                            sb.Chars(pos) = newChar
                        End If
                    End If
                Next
            Next
        End If

        If sb.Length = 0 Then
            Return Nothing
        Else
            Return sb.ToString
        End If
    End Function

    ''' <summary>
    ''' Replaces oldString with newString up to ReplaceCount times, where -1 means all.
    ''' Case-insensitive matching uses VB Replace with text comparison. Case-sensitive matching with
    ''' a limit uses VB Replace with binary comparison. Case-sensitive matching with -1 uses
    ''' String.Replace, which throws on an empty oldString.
    ''' </summary>
    Public Shared Function x_REPLACESTR(ByVal caseSensetive As Boolean, ByVal inputString As String, _
                                   ByVal oldString As String, ByVal newString As String, ByVal ReplaceCount As Integer) As String
        If inputString Is Nothing Then
            Return Nothing
        End If

        If caseSensetive = False Then
            Return Replace(inputString, oldString, newString, , ReplaceCount, CompareMethod.Text)
        ElseIf ReplaceCount <> -1 Then
            Return Replace(inputString, oldString, newString, , ReplaceCount, CompareMethod.Binary)
        Else
            Return inputString.Replace(oldString, newString)
        End If
    End Function

    ''' <summary>
    ''' Treats the last of args as the replacement and every earlier one as a search string. The
    ''' searches run in order on the running result, so later searches see earlier replacements:
    ''' "abc" with "a", "b", "X" becomes "Xbc" and then "XXc". At least two args are required.
    ''' </summary>
    Public Shared Function x_REPLACESTR(ByVal caseSensetive As Boolean, ByVal inputString As String, _
                                  ByVal ParamArray args() As String) As String
        ' Check if the input is NULL
        If inputString Is Nothing Then
            Return Nothing
        End If

        ' Check if there are enough parameters supplied
        If args IsNot Nothing Then
            If args.Length < 1 Then
                Throw New Exception("Arguments for searchString and replaceString missing")
            ElseIf args.Length < 2 Then
                Throw New Exception("Argument for replaceString is missing")
            End If
        Else
            Throw New Exception("Arguments for searchString and replaceString missing")
        End If

        ' Get the replace-string parameter
        Dim searchStr As String
        Dim replaceStr As String = args(args.Length - 1)

        ' Loop through the search strings and replace each with the replace-string
        For i As Integer = 0 To args.Length - 2
            searchStr = args(i)

            If caseSensetive = False Then
                inputString = Replace(inputString, searchStr, replaceStr, , , CompareMethod.Text)
            Else
                inputString = inputString.Replace(searchStr, replaceStr)
            End If


        Next

        Return inputString
    End Function

    ''' <summary>
    ''' 1-based substring whose negative start counts from the end (-1 is the last character). A
    ''' length of -999 means to the end, any other length of 0 or less gives "", and a length
    ''' running past the end is cut at the end. Examples on "abcdef": start 2 length 3 gives "bcd";
    ''' start -3 length 2 gives "de"; start -2 length -999 gives "ef".
    ''' </summary>
    Public Shared Function x_SUBSTR(ByVal val As String, ByVal startPosition As Integer, ByVal length As Integer) As String
        If val Is Nothing Then
            Return Nothing
        End If

        If length <> -999 AndAlso length <= 0 Then
            Return String.Empty
        End If

        ' Get the zero-index based position
        If startPosition >= 1 Then
            ' A start of 0 stays 0, so it behaves the same as a start of 1.
            startPosition -= 1
        End If

        ' Get the substring
        If startPosition < 0 Then
            ' Note: This case means that we start counting the characters starting from the end of the string
            ' The last character in the string will be at index -1, and the the character before it will be at
            ' index -2 and so on...

            If (startPosition * -1) > val.Length Then
                Return String.Empty
            End If

            ' Converts the from-the-end offset to a zero-based index: -3 on length 6 gives 3.
            startPosition = val.Length + startPosition

            If ((startPosition + length) > val.Length) Then
                length = -999
            End If

            If length = -999 Then
                Return val.Substring(startPosition)
            Else
                Return val.Substring(startPosition, length)
            End If
        Else
            ' A start equal to the length passes this check and yields an empty string from
            ' Substring.
            If startPosition > val.Length Then
                Return String.Empty
            End If

            If ((startPosition + length) > val.Length) Then
                length = -999
            End If

            If length = -999 Then
                Return val.Substring(startPosition)
            Else
                Return val.Substring(startPosition, length)
            End If
        End If
    End Function

    ''' <summary>
    ''' Soundex-style code: the first character is kept, then up to three digits for consonant
    ''' groups, dropping repeats of the same digit; the result is padded with zeros to four
    ''' characters and uppercased. Vowels, h, w, y and non-letters are skipped without resetting
    ''' lastDigit, so same-coded consonants across a vowel count once. "Robert" gives r, then 1 for
    ''' b, 6 for r and 3 for t, hence "R163". An empty or null input gives "0000".
    ''' </summary>
    Public Shared Function x_Soundex(ByVal data As String) As String
        Dim result As New System.Text.StringBuilder()

        If Not String.IsNullOrEmpty(data) Then
            data = data.ToLower()
            ' The first character is not coded, so a following consonant with the same code is
            ' still appended.
            result.Append(data(0))

            Dim lastDigit As Integer = -1

            For i As Integer = 1 To data.Length - 1
                Dim c As Char = data(i)
                Dim digit As Integer = -1

                If ("bfpv".IndexOf(c) > -1) Then
                    digit = 1
                ElseIf ("cgjkqsxz".IndexOf(c) > -1) Then
                    digit = 2
                ElseIf ("dt".IndexOf(c) > -1) Then
                    digit = 3
                ElseIf (c = "l") Then
                    digit = 4
                ElseIf ("mn".IndexOf(c) > -1) Then
                    digit = 5
                ElseIf (c = "r") Then
                    digit = 6
                Else
                    Continue For
                End If

                If digit <> lastDigit Then
                    result.Append(digit)
                End If

                ' Stops once one letter and three digits are collected.
                If (result.Length = 4) Then
                    Exit For
                End If

                If (digit <> -1) Then
                    lastDigit = digit
                End If

            Next
        End If

        If (result.Length < 4) Then
            result.Append(New String("0"c, 4 - result.Length))
        End If

        Return result.ToString().ToUpper()
    End Function

    Public Shared Function x_MONTHNAME(ByVal dtval As Object, ByVal shortname As Boolean) As Object
        If dtval Is Nothing Then
            Return Nothing
        End If

        Dim dt As Date = CDate(dtval)

        ' Names come from the current culture; shortname picks the abbreviated form.
        If shortname Then
            Return dt.ToString("MMM")
        Else
            Return dt.ToString("MMMM")
        End If
    End Function

    Public Shared Function x_DAYNAME(ByVal dtval As Object, ByVal shortname As Boolean) As Object
        If dtval Is Nothing Then
            Return Nothing
        End If

        Dim dt As Date = CDate(dtval)

        If shortname Then
            Return dt.ToString("ddd")
        Else
            Return dt.ToString("dddd")
        End If
    End Function

    ''' <summary>
    ''' Returns x truncated to n decimal places. 
    ''' </summary>
    ''' <param name="x">The number to be truncated.</param>
    ''' <param name="prec">The (optional) precision to which x is to be truncated. Defaults to zero (truncating to the
    ''' integral component).</param>
    Public Shared Function x_Trunc(ByVal x As Object, Optional ByVal prec As Object = Nothing) As Object
        ' A Date is truncated with prec as a format specifier, where Nothing means day. Other
        ' values use prec as a digit count, defaulting to 0.
        If x Is Nothing Then
            Return Nothing
        End If

        If TypeOf x Is Date Then
            Return x_TruncateDate(CDate(x), prec)
        Else
            If prec Is Nothing Then
                prec = 0
            End If

            Return x_TruncateDecimal(x, prec)
        End If
    End Function

    ''' <summary>
    ''' Truncates toward zero at scale decimal places, or to the left of the point for a negative
    ''' scale. 3.789 at 2 becomes 378.9, then 378, then 3.78. 1789 at -2 becomes 17.89, then 17,
    ''' then 1700.
    ''' </summary>
    Public Shared Function x_TruncateDecimal(ByVal x As Double, ByVal scale As Integer) As Double
        If scale = 0 Then
            Return Math.Truncate(x)
        End If

        If scale < 0 Then
            scale *= -1

            Dim f As Double = If(scale >= _pow10.Length, Math.Pow(10, scale), _pow10(scale))
            Return (Math.Truncate(x / f) * f)
        Else
            Dim f As Double = If(scale >= _pow10.Length, Math.Pow(10, scale), _pow10(scale))
            Return (Math.Truncate(x * f) / f)
        End If
    End Function

    ''' <summary>
    ''' Clears every part below the unit named by format; a null or empty format means day. "MS"
    ''' drops only the sub-millisecond ticks. "US" keeps whole microseconds by truncating
    ''' TotalMilliseconds*1000 and converting back at 10 ticks each.
    ''' </summary>
    Public Shared Function x_TruncateDate(ByVal dateval As Date, ByVal format As String) As Date
        Dim dt As Date = dateval

        If String.IsNullOrEmpty(format) Then
            format = "D"
        End If

        Select Case format.ToUpper
            Case "D", "DD", "DDD", "DY", "DAY"
                Return New Date(dt.Year, dt.Month, dt.Day)
            Case "M", "MM", "MON", "MONTH"
                Return New Date(dt.Year, dt.Month, 1)
            Case "Y", "YY", "YYY", "YYYY"
                Return New Date(dt.Year, 1, 1)
            Case "S", "SS"
                Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, 0)
            Case "MI", "N"
                Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, 0, 0)
            Case "H", "HH", "HH12", "HH24"
                Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, 0, 0, 0)
            Case "MS"
                Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, dt.Millisecond)
            Case "US"
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                Dim ts As TimeSpan = dt - dt0

                Return dt0.AddTicks(CLng(Math.Truncate(ts.TotalMilliseconds * 1000) * 10))
            Case Else
                Throw New Exception("Unsupported format specifier [" & format & "].")
        End Select
    End Function

    ''' <summary>
    ''' Like x_DATEPART, but with different types and meanings. "Y" returns the last year digit as a
    ''' string, and "YY", "YYY" and "YYYY" use the matching custom year format. "DDD" gives the
    ''' abbreviated day name, and "MM", "MON" and "MONTH" return the month number. Single-letter
    ''' "M", "H" and "S" are not accepted here and raise an exception.
    ''' </summary>
    Public Shared Function x_GET_DATE_PART(ByVal dtval As Object, ByVal partformat As String) As Object
        If dtval Is Nothing Then
            Return Nothing
        End If

        Dim dt As Date = CDate(dtval)

        Select Case partformat.ToUpper
            Case "Y"
                Return dt.ToString("yyyy").Substring(3, 1)
            Case "YYYY", "YY", "YYY"
                ' partformat is lowered because the custom year specifier is a lowercase y.
                Return dt.ToString(partformat.ToLower)
            Case "D", "DD", "DY", "DAY"
                Return dt.Day
            Case "DDD"
                Return dt.ToString("ddd")
            Case "MM", "MON", "MONTH"
                Return dt.Month
            Case "HH", "HH12", "HH24"
                Return dt.Hour
            Case "MI"
                Return dt.Minute
            Case "SS"
                Return dt.Second
            Case "MS"
                Return dt.Millisecond
            Case "US"
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                Dim ts As TimeSpan = dt - dt0

                Return Math.Truncate(ts.Ticks / 10)

            Case "NS"
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)

                Return (dt - dt0).Ticks * 100

            Case Else
                Throw New Exception("Unsupported format [" & partformat & "]")
        End Select
    End Function

    ''' <summary>
    ''' ToOADate counts days from the OLE Automation epoch. Adding 2415018.5, the Julian day number
    ''' of that epoch's midnight, converts the count to Julian days, and Math.Round makes it whole.
    ''' </summary>
    Private Shared Function x_DateTimeToJulian(ByVal [date] As Date) As Double
        Return Math.Round([date].ToOADate + 2415018.5)
    End Function

    ''' <summary>
    ''' Returns 1, -1 or 0 as date1 is later than, earlier than or equal to date2, or Nothing if
    ''' either is null. CType converts the values to Date, so parseable strings are accepted.
    ''' </summary>
    Public Shared Function x_DATE_COMPARE(ByVal date1 As Object, ByVal date2 As Object) As Object
        If date1 Is Nothing OrElse date2 Is Nothing Then
            Return Nothing
        End If

        Dim dt1 = CType(date1, Date)
        Dim dt2 = CType(date2, Date)

        If Date.Compare(dt1, dt2) > 0 Then
            Return 1
        ElseIf Date.Compare(dt1, dt2) < 0 Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the current time cut to a unit, with mixed result types. Year formats return a Date
    ''' for January 1. Every other named unit returns a string: the current culture's short date
    ''' pattern followed by the time cut to that unit. "MS", "US" and "NS" all print seven
    ''' fractional digits. An empty format prints the full timestamp, and any other text is used as
    ''' a custom .NET format.
    ''' </summary>
    Public Shared Function x_SYSTIMESTAMP(ByVal format As String) As Object
        If format Is Nothing Then
            Return Nothing
        End If

        Dim now = Date.Now

        Select Case format.ToUpper
            Case "YYYY", "Y", "YY", "YYY"
                ' This is the one branch that returns a Date rather than a formatted string.
                Return New Date(now.Year, 1, 1)
            Case "D", "DD", "DDD", "DY", "DAY"
                Return now.ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
            Case "M", "MM", "MON", "MONTH"
                Return New Date(now.Year, now.Month, 1).ToString(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern)
            Case "H", "HH", "HH12", "HH24"
                Return now.ToString(String.Format("{0} HH:00:00", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern))
            Case "MI", "N"
                Return now.ToString(String.Format("{0} HH:mm:00", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern))
            Case "S", "SS"
                Return now.ToString(String.Format("{0} HH:mm:ss", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern))
            Case "MS"
                Return now.ToString(String.Format("{0} HH:mm:ss.fffffff", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern))
            Case "US", "NS"
                Return now.ToString(String.Format("{0} HH:mm:ss.fffffff", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern))
            Case Else
                If String.IsNullOrEmpty(format) Then
                    Return now.ToString(String.Format("{0} HH:mm:ss.fffffff", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern))
                Else
                    Return now.ToString(format)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Sets one part of a date to val and returns the new Date; any null argument gives Nothing.
    ''' The Date constructor validates the result, so setting day 31 on an April date throws.
    ''' </summary>
    Public Shared Function x_SetDatePart(ByVal dateval As Object, ByVal format As String, ByVal val As Object) As Object
        If dateval Is Nothing OrElse format Is Nothing OrElse val Is Nothing Then
            Return Nothing
        End If

        Dim dt As Date = CDate(dateval)
        Dim amount As Integer = Convert.ToInt32(val)

        Select Case format.ToUpper
            ' For example, 5 becomes 5000000 ticks (0.5 s) and 123 becomes 1230000 ticks (123 ms).
            ' The ticks go onto dt0, so the previous fraction is discarded.
            Case "US"
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                Dim ts As TimeSpan = dt - dt0

                ' The value is right-padded with zeroes to 7 digits and added as ticks.
                Return dt0.AddTicks(CLng(amount.ToString.PadRight(7, "0"c)))
            Case "MS"
                ' Setting milliseconds drops any ticks finer than a millisecond.
                Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second, amount)
            Case Else
                ' Get the existing sub-second part
                Dim dt0 As Date = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                Dim ts As TimeSpan = dt - dt0
                ' Holds the sub-second part in ticks, not milliseconds; it is below 10,000,000, so
                ' it fits an Integer. It is added back after the chosen part is replaced.
                Dim existingMilliseconds As Integer = CInt(ts.Ticks)
                Dim newDt As Date

                Select Case format.ToUpper
                    Case "YYYY", "Y", "YY", "YYY"
                        newDt = New Date(amount, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
                    Case "MM", "MON", "MONTH", "M"
                        newDt = New Date(dt.Year, amount, dt.Day, dt.Hour, dt.Minute, dt.Second)
                    Case "DDD", "DD", "D", "DY", "DAY"
                        newDt = New Date(dt.Year, dt.Month, amount, dt.Hour, dt.Minute, dt.Second)
                    Case "HH12", "HH", "HH24", "H"
                        newDt = New Date(dt.Year, dt.Month, dt.Day, amount, dt.Minute, dt.Second)
                    Case "MI", "N"
                        newDt = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, amount, dt.Second)
                    Case "SS", "S"
                        newDt = New Date(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, amount)
                    Case Else
                        Throw New Exception("Unsupported format specifier [" & format & "].")
                End Select

                ' Preserve the sub-second part
                Return newDt.AddTicks(existingMilliseconds)
        End Select
    End Function

    ''' <summary>
    ''' Adds amount of the named unit. AddYears and AddMonths take Integer, so a fractional amount
    ''' is rounded first, while the other units accept fractions. AddMonths clamps to the month's
    ''' last day, so one month after January 31 lands on the last day of February.
    ''' </summary>
    Public Shared Function x_ADD_TO_DATE(ByVal dateval As Object, ByVal format As String, ByVal amount As Object) As Object
        If dateval Is Nothing OrElse format Is Nothing Then
            Return Nothing
        End If

        Dim dt As Date = CDate(dateval)

        Select Case format.ToUpper
            Case "Y", "YY", "YYY", "YYYY"
                Return dt.AddYears(amount)
            Case "D", "DD", "DDD", "DY", "DAY"
                Return dt.AddDays(amount)
            Case "M", "MM", "MON", "MONTH"
                Return dt.AddMonths(amount)
            Case "H", "HH", "HH12", "HH24"
                Return dt.AddHours(amount)
            Case "MI", "N"
                Return dt.AddMinutes(amount)
            Case "S", "SS"
                Return dt.AddSeconds(amount)
            Case "MS"
                Return dt.AddMilliseconds(amount)
            Case Else
                Throw New Exception("Unsupported format specifier [" & format & "].")
        End Select
    End Function

    ''' <summary>
    ''' Returns date2 minus date1 in the named unit as a fractional Double, negative when date2 is
    ''' earlier. Years and months are approximated from days: 30 days gives 30*12/365.25, about
    ''' 0.986 months. Quarters use 91.5 days and weeks 7. "US" and "NS" scale milliseconds by 10,000
    ''' ticks each, then by 1/10 or by 100.
    ''' </summary>
    Public Shared Function x_DATEDIFF(ByVal date1 As Object, ByVal date2 As Object, ByVal format As String) As Object
        If date1 Is Nothing OrElse date2 Is Nothing Then
            Return Nothing
        End If

        Dim dt1 = CDate(date1)
        Dim dt2 = CDate(date2)

        Select Case format.ToUpper
            Case "YYYY", "Y", "YY", "YYY"
                Return dt2.Subtract(dt1).TotalDays / 365.25
            Case "D", "DD", "DDD", "DY", "DAY"
                Return dt2.Subtract(dt1).TotalDays
            Case "M", "MM", "MON", "MONTH"
                Return dt2.Subtract(dt1).TotalDays * (12 / 365.25)
            Case "H", "HH", "HH12", "HH24"
                Return dt2.Subtract(dt1).TotalHours
            Case "MI", "N"
                Return dt2.Subtract(dt1).TotalMinutes
            Case "S", "SS"
                Return dt2.Subtract(dt1).TotalSeconds
            Case "MS"
                Return dt2.Subtract(dt1).TotalMilliseconds
            Case "US"
                Return dt2.Subtract(dt1).TotalMilliseconds * TimeSpan.TicksPerMillisecond / 10
            Case "NS"
                Return (dt2.Subtract(dt1).TotalMilliseconds * TimeSpan.TicksPerMillisecond * 100)
            Case "W", "WW"
                Dim ret = dt2.Subtract(dt1)
                Return ret.TotalDays / 7.0#
            Case "Q", "QQ"
                Return dt2.Subtract(dt1).TotalDays / 91.5
            Case Else
                Throw New Exception("Unsupported format specifier [" & format & "].")
        End Select
    End Function

    ''' <summary>
    ''' Object overload: a Byte() is hashed as is, and anything else as UTF-8 text; Nothing gives
    ''' Nothing. Output is 32 uppercase hex digits, like the String overload.
    ''' </summary>
    Public Shared Function x_MD5(ByVal val As Object) As String
        If val Is Nothing Then
            Return val
        End If

        Dim buf As Byte()

        If TypeOf val Is Byte() Then
            buf = val
        Else
            buf = System.Text.Encoding.UTF8.GetBytes(val)
        End If

        Dim data() As Byte = System.Security.Cryptography.MD5.Create().ComputeHash(buf)
        Dim sBuilder As New System.Text.StringBuilder()

        ' Loop through each byte of the hashed data 
        ' and format each one as a hexadecimal string.
        Dim i As Integer

        For i = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("X2"))
        Next i

        ' Return the hexadecimal string.
        Return sBuilder.ToString()
    End Function

    ''' <summary>
    ''' Sends one message over SMTP and returns True; any failure throws instead of returning False.
    ''' Address lists may be separated with ';' or ','. Attachments are file paths separated by '|'.
    ''' Priority is matched case-insensitively, and unknown values are treated as Normal.
    ''' </summary>
    Public Shared Function x_SendMail(ByVal SendTo As String, ByVal From As String, _
                        Optional ByVal CC As String = "", Optional ByVal Bcc As String = "", _
                        Optional ByVal Subject As String = "", Optional ByVal Body As String = "", _
                        Optional ByVal IsBodyHtml As Boolean = True, _
                        Optional ByVal SMTPServer As String = "127.0.0.1", Optional ByVal SMTPPort As Integer = 25, _
                        Optional ByVal UserName As String = "", Optional ByVal Password As String = "", _
                        Optional Attachments As String = "", Optional ByVal Priority As String = "Normal") As Boolean
        Dim Msg As New System.Net.Mail.MailMessage
        Msg.From = New System.Net.Mail.MailAddress(From)

        If Not String.IsNullOrEmpty(SendTo) Then
            ' MailAddressCollection.Add accepts a comma-separated list, so semicolons are turned
            ' into commas first.
            Msg.To.Add(SendTo.ToString.Replace(";", ","))
        End If

        If Not String.IsNullOrEmpty(CC) Then
            Msg.CC.Add(CC.ToString.Replace(";", ","))
        End If

        If Not String.IsNullOrEmpty(Bcc) Then
            Msg.Bcc.Add(Bcc.ToString.Replace(";", ","))
        End If

        If Priority.ToUpper = "HIGH" Then
            Msg.Priority = System.Net.Mail.MailPriority.High
        ElseIf Priority.ToUpper = "LOW" Then
            Msg.Priority = System.Net.Mail.MailPriority.Low
        Else
            Msg.Priority = System.Net.Mail.MailPriority.Normal
        End If

        Msg.Subject = Subject
        Msg.Body = Body
        Msg.IsBodyHtml = IsBodyHtml

        If Not String.IsNullOrEmpty(Attachments) Then
            For Each FileName As String In Split(Attachments, "|")
                If Not String.IsNullOrEmpty(FileName) Then
                    Msg.Attachments.Add(New System.Net.Mail.Attachment(FileName))
                End If
            Next
        End If

        Dim SmtpMail As New System.Net.Mail.SmtpClient(SMTPServer, SMTPPort)
        ' With no user name, the process's default network credentials are sent to the server.
        If UserName = "" Then
            SmtpMail.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
        Else
            SmtpMail.Credentials = New System.Net.NetworkCredential(UserName, Password)
        End If

        Try
            SmtpMail.Send(Msg)
        Finally
            ' Runs even when Send throws, releasing the attachment file handles and the client.
            For Each a As System.Net.Mail.Attachment In Msg.Attachments
                a.Dispose()
            Next

            Msg.Attachments.Dispose()
            Msg.Dispose()
            Msg = Nothing
            SmtpMail.Dispose()
        End Try

        Return True
    End Function

    ' Determines whether the file is in use or not
    Public Shared Function x_FileInUse(ByVal path As String) As Boolean
        ' FileMode.Open without an access argument requests read-write access, so a file another
        ' process holds open typically fails with an IOException, reported as in use. A missing
        ' file is reported as not in use. DirectoryNotFoundException also derives from
        ' IOException, so a missing folder reports True. Access-denied errors are not caught.
        Try
            Using objStream As New IO.FileStream(path, IO.FileMode.Open)
            End Using

            Return False
        Catch fnfEx As System.IO.FileNotFoundException
            Return False
        Catch ioEx As System.IO.IOException
            Return True


        End Try
    End Function
End Class
