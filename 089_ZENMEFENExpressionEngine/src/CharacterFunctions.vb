' Converts PowerCenter string and date function calls into expression text for SSIS expressions,
' VB.NET or a third target that uses C-style casts, with one converter per source function. Each
' converter asks the shared caller to split the converted argument text with SplitAgrs and checks
' the argument count. It then either builds the new call itself or falls back to the caller's
' GetNewSyntax_Generic, passing a Boolean that is True on a count mismatch and in some unsupported
' cases. Problems go to the caller's RaiseOnTokenConvertError and RaiseOnTokenConvertWarning.
' Several converters overwrite entries 0 and 2 of convertedArgSyntax in place, treating them as
' the first and second arguments, so the caller's list changes as a side effect.
Imports ZENMEFEN.ExpressionEngine.Enums

Module CharacterFunctions

#Region "Date Part constants defination"

    ''' <summary>
    ''' Placeholders written into a converted date format for PowerCenter parts that have no
    ''' format-letter equivalent. Each holds only a tilde and a digit, so the later letter-based
    ''' replacement passes in NormalizePCDateFormatForIS leave them untouched.
    ''' </summary>
    Public Const DTPART_Y As String = "~0"
    Public Const DTPART_DDD As String = "~1"
    Public Const DTPART_D As String = "~2"
    Public Const DTPART_RR As String = "~3"
    Public Const DTPART_SSSSS As String = "~4"
    Public Const DTPART_J As String = "~5"
    Public Const DTPART_Q As String = "~6"
    Public Const DTPART_WW As String = "~7"
    Public Const DTPART_W As String = "~8"
    Public Const DTPART_YYY As String = "~9"

#End Region

#Region "GetNewSyntax"

#Region "CHR"

    ''' <summary>
    ''' Turns a constant character code into a quoted SSIS string literal. A non-constant argument
    ''' is reported as an error and sent to the generic builder with the flag True. Targets other
    ''' than SSIS expressions go straight to GetNewSyntax_Generic with the flag False.
    ''' </summary>
    Public Function GetNewSyntax_CHR(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)

        If newArgInspectedList.Count <> 1 Then
            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, True)
            Return newSyntax
        End If

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            ' IsNumeric also accepts decimals, which CInt rounds to an integer, e.g. 65.4 becomes
            ' 65.
            If IsNumeric(newArgInspectedList(0).ToString.ToLower) Then
                Dim c As Integer = CInt(newArgInspectedList(0).ToString.ToLower)

                Dim v As String = ""
                Select Case c
                    Case 13 '\r
                        v = "\r"

                    Case 10 '\n
                        v = "\n"

                    Case 9 '\t
                        v = "\t"

                    Case Else
                        v = c.ToString("X")
                        v = "\x" + v.PadLeft(4, "0"c)
                End Select

                newSyntax = String.Format("{0}{1}{0}", """", v)
            Else
                caller.RaiseOnTokenConvertError( _
                                            String.Format("Only constant value supported for function [{0}]. Please try " & _
                                            "to replace argument with character number so it can be represented as \xffff in SSIS.", tknFun.RawString))

                newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, True)
            End If
        Else
            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, False)
        End If

        Return newSyntax
    End Function

#End Region

#Region "CONCAT"

    ''' <summary>
    ''' Needs exactly two arguments. It emits a plus for SSIS expressions, an ampersand for VB.NET
    ''' and string casts on both sides for any other target.
    ''' </summary>
    Public Function GetNewSyntax_CONCAT(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 2)

        If newArgInspectedList.Count <> 2 Then
            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, True)
            Return newSyntax
        End If

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            Const errorInconsistencyDescr As String = "String concat operation may produce different behavior in SSIS compared to PowerCenter. "
            Const errorInconsistencyVariation = "In SSIS both arguments must be properly cast to " _
                                 & "STRING datatype before string concat operation using plus ""+"" operator. In SSIS <string> + NULL returns NULL but in " _
                                 & "PowerCenter <string> || NULL returns <string>. To produce similar string concat behavior " _
                                 & "as PowerCenter try following expression:"

            ' Builds a null-safe alternative for the warning text only; it is not returned. When
            ' exactly one side is NULL that side becomes an empty string, so "a" with NULL gives
            ' "a". When both sides or neither are NULL, the plain sum is used.
            Dim consistencySyntax = String.Format("((!ISNULL({0}) && !ISNULL({1})) || (ISNULL({0}) && ISNULL({1}))) ? {0}+{1} : ((ISNULL({0}) ? """" : {0}) + (ISNULL({1}) ? """" : {1}) )", _
                                          newArgInspectedList(0), newArgInspectedList(1))

            caller.RaiseOnTokenConvertWarning(String.Concat(errorInconsistencyDescr, _
                                                    errorInconsistencyVariation, _
                                                     "    ", consistencySyntax))

            ' The returned SSIS text is the plain sum with no casts, which is why the warning
            ' above is raised every time.
            newSyntax = String.Format("{0}+{1}", newArgInspectedList(0), newArgInspectedList(1))

        ElseIf caller.TargetLanguage = enumExpressionLanguage.VBNet Then
            newSyntax = String.Format("{0} & {1}", newArgInspectedList(0), newArgInspectedList(1))
        Else
            newSyntax = String.Format("(string)({0}) + (string)({1})", newArgInspectedList(0), newArgInspectedList(1))
        End If

        Return newSyntax
    End Function

#End Region

#Region "LTRIM RTRIM"

    ''' <summary>
    ''' SplitAgrs is called with -1 rather than an expected count, so the count is checked here. For
    ''' SSIS, one argument converts cleanly, and any other count goes to
    ''' GetNewSyntax_Generic_ArgMisMatch with expected 1 and the actual count.
    ''' </summary>
    Public Function GetNewSyntax_LTRIM_RTRIM(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, _
                                                                -1)

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            If newArgInspectedList.Count <> 1 Then
                Dim argMissMatch As Boolean = True
                newSyntax = caller.GetNewSyntax_Generic_ArgMisMatch(tknFun, tknFun.RawString, _
                    convertedArgSyntax, argMissMatch, 1, newArgInspectedList.Count)
            Else
                ' Assigning Nothing to a Boolean gives False, so this is the clean single-argument
                ' case.
                Dim argMissMatch As Boolean = Nothing
                newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, _
                    convertedArgSyntax, argMissMatch)
            End If
        Else
            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, _
                    convertedArgSyntax, False)
        End If

        Return newSyntax
    End Function

#End Region

#Region "REPLACESTR"

    ''' <summary>
    ''' Maps to SSIS REPLACE, which takes three arguments, so PowerCenter's leading case flag is
    ''' dropped. A flag other than the literal 1 raises a warning, because the case-insensitive form
    ''' cannot be expressed.
    ''' </summary>
    Public Function GetNewSyntax_REPLACESTR(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 4)

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            ' Nothing makes the flag False, so it is True only when four arguments were not found.
            Dim argMissmatch As Boolean = Nothing
            If newArgInspectedList.Count <> 4 Then
                argMissmatch = True
            End If

            ' The And operator evaluates both sides. The flag counts as case-sensitive only when
            ' it is numeric and trims to exactly "1", so "1.0" or a column name gets the warning.
            If IsNumeric(newArgInspectedList(0)) And newArgInspectedList(0).ToString.Trim = "1" Then
                newSyntax = caller.GetNewSyntax_Generic(tknFun, "REPLACE", convertedArgSyntax, argMissmatch)
            Else
                caller.RaiseOnTokenConvertWarning("Case-insensitive replace not supported in SSIS")
                newSyntax = caller.GetNewSyntax_Generic(tknFun, "REPLACE", convertedArgSyntax, argMissmatch)
            End If
            ' With four arguments the generic result above is replaced, e.g. REPLACESTR(1, s, 'a',
            ' 'b') becomes REPLACE(s,'a','b'). The generic text is kept only on a count mismatch.
            If Not argMissmatch Then newSyntax = String.Format("REPLACE({0},{1},{2})", newArgInspectedList(1), newArgInspectedList(2), newArgInspectedList(3))
        Else
            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, _
                    convertedArgSyntax, False)
        End If


        Return newSyntax
    End Function

#End Region

#Region "IS_SPACES"

    Public Function GetNewSyntax_IS_SPACES(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            ' True when removing every space leaves an empty string, so "   " and "" both yield
            ' TRUE while " a " does not.
            newSyntax = String.Format("(REPLACE({0},"" "","""") == """")", newArgInspectedList(0))
        Else
            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, _
                    convertedArgSyntax, False)
        End If

        Return newSyntax
    End Function

#End Region

#Region "TO_CHAR"

    ''' <summary>
    ''' This function changes date function e.g. to_date, to_char
    ''' </summary>
    Private Function GetNewSyntax_And_Make_FixDateFormat(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter, ByVal arr As ArrayList, _
                                                ByRef bDateFormatFixed As Boolean, _
                                                ByVal newFunName As String, ByVal logErrforTODATE_Format As Boolean) As String
        Dim newSyntax As String = ""

        ' The flag is cleared here and newSyntax starts empty, and nothing below assigns either
        ' again. The function therefore returns String.Empty with the flag False in every case.
        bDateFormatFixed = False

        ' Runs only when exactly two arguments were split out. Entry 2 of convertedArgSyntax is
        ' read as the format argument.
        If arr.Count = 2 Then
            Dim newFromat As String = convertedArgSyntax(2)

            Dim _arg As String = convertedArgSyntax(2).ToString.Trim
            ' Expects non-empty format text, because the first character is read as the quote
            ' mark.
            Dim prefix As Char = _arg(0)
            If prefix = "'" OrElse prefix = """" Then
                _arg = _arg.Replace(prefix, ControlChars.Tab)
            End If

            If newFromat <> convertedArgSyntax(2) Then
                Dim bStartChanging As Boolean = False

                ' Walks the children of the call's first child token. From the first comma on,
                ' each string literal token is rewritten to the format text with trailing ")"
                ' characters and spaces and any surrounding double quotes removed, then wrapped in
                ' double quotes again.
                For Each t As Token In tknFun.ChildTokens(0).ChildTokens
                    If Not t Is Nothing Then
                        If t.TokenType = enumTokenType.comma Then
                            bStartChanging = True
                        End If

                        If bStartChanging = True Then
                            If t.TokenType = enumTokenType.value_string Then
                                Dim oldNode As String = t.RawString
                                Dim newNode As String = String.Format("{0}{1}{0}", """", convertedArgSyntax(2).ToString.TrimEnd(")"c).TrimEnd.Trim(""""c))
                                t.ChangeSyntax(oldNode, newNode) 'Change old syntax to new
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If Not String.IsNullOrEmpty(newSyntax) Then
            Return newSyntax
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' For SSIS, the single argument is cast to the current output port's string type instead of
    ''' being formatted. Other targets go through ChangeDateFunctionAndFormat.
    ''' </summary>
    Public Function GetNewSyntax_TO_CHAR(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            If newArgInspectedList.Count <> 1 Then
                Dim argMissMatch As Boolean = True
                newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, argMissMatch)
            Else
                ' Sets shared state on the caller; nothing in this module clears it.
                caller.CastOutSide = True

                Dim targetPortDT As String = String.Empty
                Dim targetPortDTLength As Integer
                Dim targetPortDTPrecision As Integer
                Dim targetPortDTScale As Integer
                Dim targetPortDTCodePage As Integer

                ' Fills the port description by reference. Only the type, length and code page are
                ' used below.
                caller.GetCurrentPortInfo(targetPortDT, targetPortDTLength, targetPortDTPrecision, targetPortDTScale, targetPortDTCodePage)

                ' A DT_STR port keeps its length and code page, e.g. length 50 and code page 1252
                ' give (DT_STR,50,1252)(x). Any other type becomes DT_WSTR.
                If targetPortDT = "DT_STR" Then
                    newSyntax = String.Format("(DT_STR," & targetPortDTLength & "," & targetPortDTCodePage & ")({0})", newArgInspectedList(0))

                Else
                    If targetPortDTLength <= 0 Then targetPortDTLength = 4000 'To ensure output port length is always positive

                    ' Only this branch replaces a length of zero or less, e.g. giving
                    ' (DT_WSTR,4000)(x). The DT_STR branch uses the port length as it is.
                    newSyntax = String.Format("(DT_WSTR," & targetPortDTLength & ")({0})", newArgInspectedList(0))
                End If
            End If
        Else
            Dim newFunName As String = "TO_CHAR_EX"
            ' TO_CHAR passes False here while TO_DATE and IS_DATE pass True. The value reaches the
            ' helper as logErrforTODATE_Format.
            Dim fixDateCheck As Boolean = False

            newSyntax = ChangeDateFunctionAndFormat(caller, tknFun, convertedArgSyntax, newArgInspectedList, newFunName, fixDateCheck)
        End If

        Return newSyntax
    End Function

    ''' <summary>
    ''' This function changes date function e.g. to_date, to_char
    ''' </summary>
    Private Function ChangeDateFunctionAndFormat( _
        ByVal caller As PowerCenterToSSISConverter, _
        ByVal tknFun As Token, _
        ByVal convertedArgSyntax As ArrayList, _
        ByVal arr As ArrayList, ByVal exFunction As String, _
        ByVal dateFunctionFlag As Boolean) As String

        ' The helper always hands fixDateCheck back as False. The result is therefore
        ' GetNewSyntax_Generic with the original raw function name and the flag False.
        Dim fixDateCheck As Boolean = Nothing
        Dim newSyntax As String = GetNewSyntax_And_Make_FixDateFormat(tknFun, convertedArgSyntax, caller, _
                                                                arr, fixDateCheck, exFunction, dateFunctionFlag)

        If fixDateCheck Then
            Return newSyntax
        Else
            Return caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, False)
        End If


    End Function

#End Region

#Region "TO_DATE"

    ''' <summary>
    ''' For SSIS, one argument becomes a plain DT_DBTIMESTAMP cast. Any other count goes to the
    ''' generic builder with the flag True.
    ''' </summary>
    Public Function GetNewSyntax_TO_DATE(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            If newArgInspectedList.Count <> 1 Then
                Dim argMissMatch As Boolean = True
                newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, argMissMatch)
            Else
                newSyntax = String.Format("(DT_DBTIMESTAMP)({0})", newArgInspectedList(0))
            End If
        Else
            Dim newFunName As String = "TO_DATE_EX"
            Dim fixDateCheck As Boolean = True

            newSyntax = ChangeDateFunctionAndFormat(caller, tknFun, convertedArgSyntax, newArgInspectedList, newFunName, fixDateCheck)
        End If

        Return newSyntax
    End Function

#End Region

#Region "IS_DATE"

    Public Function GetNewSyntax_IS_DATE(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)

        If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            ' In the SSIS branch the flag is True whatever the argument count.
            Dim argMissMatch As Boolean = True

            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, argMissMatch)

        Else
            Dim newFunName As String = "IS_DATE_EX"
            Dim fixDateCheck As Boolean = True

            newSyntax = ChangeDateFunctionAndFormat(caller, tknFun, convertedArgSyntax, newArgInspectedList, newFunName, fixDateCheck)
        End If

        Return newSyntax
    End Function

#End Region

#Region "LAST_DAY"

    Public Function GetNewSyntax_LAST_DAY(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)

        If newArgInspectedList.Count <> 1 Then
            Dim argMissMatch As Boolean = True

            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, argMissMatch)
        Else
            If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
                ' Casts entry 0 in place, so the caller's list holds the cast text afterwards.
                convertedArgSyntax(0) = String.Format("(DT_DBTIMESTAMP)({0})", _
                                                      convertedArgSyntax(0))
                ' Adds one month, then steps back by that new date's day number, which lands on
                ' the last day of the original month. For a value on the 15th, one month later is
                ' the 15th of the next month; DAY gives 15, and going back 15 days reaches the end
                ' of the starting month. The DT_DBDATE then DT_DATE casts drop the time part.
                newSyntax = String.Format("(DT_DATE)(DT_DBDATE) DATEADD( ""dd"" , -1 * DAY( DATEADD(""mm"",1 , {0} ) ), DATEADD(""mm"", 1 , {0} ) )", _
                                          convertedArgSyntax(0))
            Else
                newSyntax = caller.GetNewSyntax_Generic(tknFun, "LAST_DATE", _
                                                convertedArgSyntax, False)
            End If
        End If

        Return newSyntax
    End Function

#End Region

#Region "GET_DATE_PART"

    Public Function GetNewSyntax_GET_DATE_PART(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = Nothing

        Dim newArgInspectedList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 2)

        If newArgInspectedList.Count <> 2 Then
            Dim argMissMatch As Boolean = True

            newSyntax = caller.GetNewSyntax_Generic(tknFun, tknFun.RawString, convertedArgSyntax, argMissMatch)
        Else
            If caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
                Dim argMissMatch As Boolean = Nothing
                If newArgInspectedList.Count <> 2 Then
                    argMissMatch = True
                End If

                ' Casts the date argument in entry 0 in place before the entries are swapped.
                convertedArgSyntax(0) = String.Format("(DT_DBTIMESTAMP)({0})", _
                                                          convertedArgSyntax(0))

                ' Rewrites the part name in entry 2. The Boolean result is ignored, so an
                ' unsupported part is reported as an error but left unchanged and still emitted.
                NormalizePCDatePartFormatToISDatePart(caller, convertedArgSyntax)
                ' Swaps entries 0 and 2 because DATEPART takes the part first and the date second.
                ' GET_DATE_PART(d, 'MM') is handed on as 'mm', then (DT_DBTIMESTAMP)(d).
                Dim datePartArg As Object = convertedArgSyntax(2)
                convertedArgSyntax(2) = convertedArgSyntax(0)
                convertedArgSyntax(0) = datePartArg

                newSyntax = caller.GetNewSyntax_Generic(tknFun, "DATEPART", _
                convertedArgSyntax, argMissMatch)
            Else
                newSyntax = caller.GetNewSyntax_Generic(tknFun, "DATEPART", _
                                                        convertedArgSyntax, False)
            End If
        End If

        Return newSyntax
    End Function

    Public Function NormalizePCDatePartFormatToISDatePart( _
        ByVal caller As PowerCenterToSSISConverter, _
        ByVal convertedArgSyntax As ArrayList) As Boolean

        ' Takes the first character as the quote mark, turns every copy of it into a tab and trims
        ' the tabs, leaving the bare part name. An unquoted argument loses its own first letter
        ' this way, e.g. MM becomes empty and falls to the error case.
        Dim _arg As String = convertedArgSyntax(2).ToString.Trim
        Dim prefix As Char = _arg(0)
        _arg = _arg.Replace(prefix, ControlChars.Tab).Trim(ControlChars.Tab)
        Dim rp As String = ""

        ' ToUpper makes matching ignore case, so 'hh24' and 'HH24' both map to Hh.
        Select Case _arg.ToUpper
            Case "Y", "YY", "YYY", "YYYY"
                rp = "yy"

            Case "D", "DD", "DDD", "DY", "DAY"
                rp = "dd"

            Case "MM", "MON", "MONTH"
                rp = "mm"

            Case "HH", "HH12", "HH24"
                rp = "Hh"

            Case "MI"
                rp = "mi"

            Case "SS"
                rp = "ss"

            Case "MS", "US"
                rp = "Ms"

            Case Else
                caller.RaiseOnTokenConvertError(String.Format("Unsupported datepart format [{0}].", _arg))
                Return False
        End Select

        ' Rewraps the new part in the original quote mark, e.g. 'HH24' becomes 'Hh'. On the error
        ' path above, the entry is left unchanged and False is returned.
        convertedArgSyntax(2) = String.Format("{0}{1}{0}", prefix, rp)
        Return True
    End Function

#End Region

#End Region

    ''' <summary>
    ''' This is an important function to process date format,
    ''' - this part is only one place specific because we mimic PWC date format (you'll find out more details when you call the function).
    ''' </summary>
    ''' <param name="caller"></param>
    ''' <param name="flag_TO_DATE">If the date function is TO_DATE</param>
    ''' <param name="format">Format to be changed from PWC to SSIS</param>
    ''' <param name="Xa">True if PWC DDD</param>
    ''' <param name="Xb">True if PWC D</param>
    ''' <param name="Xd">True if PWC SSSSS</param>
    ''' <param name="Xe">True if PWC J</param>
    ''' <param name="Xf">True if PWC Q</param>
    ''' <param name="Xg">True if PWC WW</param>
    ''' <param name="Xh">True if PWC W</param>
    ''' <param name="Xi">True if PWC YYY</param>
    ''' <param name="Xj">True if PWC Y</param>
    ''' <param name="funName">Function name, by default it is used for raise error msg (it is optional)</param>
    Private Function NormalizePCDateFormatForIS(ByVal caller As PowerCenterToSSISConverter, _
        ByVal flag_TO_DATE As Boolean, _
        ByRef format As String, ByRef Xa As Boolean, ByRef Xb As Boolean, ByRef Xc As Boolean, _
        ByRef Xd As Boolean, ByRef Xe As Boolean, ByRef Xf As Boolean, ByRef Xg As Boolean, _
        ByRef Xh As Boolean, ByRef Xi As Boolean, ByRef Xj As Boolean, _
        ByVal funName As String) As Boolean

        ' These markers hide day and month pieces that are already converted, so later passes such
        ' as the single-D and mm replacements cannot rewrite them again. The markers are swapped
        ' for their final text once those passes are done.
        Dim shortDayNameMarker As String = "<?aaa?>"
        Dim monthNameMarker As String = "<?xxx?>"
        Dim dayOfMonthMarker As String = "<?yyy?>"
        Dim fullDayNameMarker As String = "<?zzz?>"


        funName = funName.ToUpper()
        Dim bRollBack As Boolean
        ' Kept for the return value, which is True only when some pass changed the text.
        Dim initialFormat As String = format

        Dim quotedString As String = String.Empty
        'quoted string
        If format.Contains("""") Then
            ' Only the first pair of double quotes is protected. The substring runs from the
            ' opening quote up to, but not including, the closing one, e.g. YYYY"T"HH hides "T and
            ' keeps the closing quote. The {{?}} placeholder has no letters for later passes to
            ' hit.
            Dim iQuote1 As Integer = format.IndexOf("""")
            Dim iQuote2 As Integer = format.IndexOf("""", iQuote1 + 1)
            If iQuote2 > 0 Then
                quotedString = format.Substring(iQuote1, iQuote2 - iQuote1)
                format = format.Replace(quotedString, "{{?}}")
                bRollBack = True
            End If
        End If

        If format.Contains("\") Then
            ' Doubles each backslash so it stays a literal character in a .NET custom date format,
            ' where a single backslash escapes the next character.
            format = format.Replace("\", "\\")
        End If

        'DDD
        If format.IndexOf("DDD", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' Handled before DD and D so all three letters are consumed as one unit. Replace with
            ' CompareMethod.Text matches any letter case, as do all the IndexOf checks here.
            format = Replace(format, "DDD", DTPART_DDD, Compare:=CompareMethod.Text)
            Xa = True
            If flag_TO_DATE Then caller.RaiseOnTokenConvertError("DDD format specifier not supported")
        End If
        'DD
        If format.IndexOf("DD", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then

            If flag_TO_DATE AndAlso format.Trim.Length > 2 Then
                ' Both branches hide DD behind dayOfMonthMarker. Whether it ends as "d" or "dd" is
                ' decided at the restore step.
                format = Replace(format, "dd", dayOfMonthMarker, Compare:=CompareMethod.Text)
            Else
                format = Replace(format, "DD", dayOfMonthMarker, Compare:=CompareMethod.Text)
            End If
        End If
        'DAY
        If format.IndexOf("DAY", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            format = Replace(format, "DAY", fullDayNameMarker, Compare:=CompareMethod.Text)
        End If
        'DY
        If format.IndexOf("DY", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' Under TO_DATE, DY is only reported and stays in the text, so its letters are then
            ' picked up by the D step and the Y chain below.
            If flag_TO_DATE Then
                caller.RaiseOnTokenConvertError("DY format specifier not supported")
            Else
                format = Replace(format, "DY", shortDayNameMarker, Compare:=CompareMethod.Text)
            End If
        End If
        'D 
        If format.IndexOf("D", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' A lone D is the day of month for TO_DATE, but otherwise it becomes the DTPART_D
            ' placeholder and sets Xb.
            If flag_TO_DATE Then
                format = Replace(format, "D", dayOfMonthMarker, Compare:=CompareMethod.Text)
            Else
                format = Replace(format, "D", DTPART_D, Compare:=CompareMethod.Text)
                Xb = True
            End If
        End If

        ' Restores the markers. DY gives ddd, DAY gives dddd, and DD or D gives d for TO_DATE and
        ' dd otherwise. For example, DD/MM/YYYY ends as dd/MM/yyyy when flag_TO_DATE is False and
        ' as d/M/yyyy when it is True.
        format = Replace(format, shortDayNameMarker, "ddd")
        format = Replace(format, fullDayNameMarker, "dddd")
        If flag_TO_DATE Then
            format = Replace(format, dayOfMonthMarker, "d")
        Else
            format = Replace(format, dayOfMonthMarker, "dd")
        End If


        'rr or RR
        If format.IndexOf("RR", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' RR becomes yy with a warning. The Y chain below then matches this yy as YY and
            ' leaves it unchanged.
            caller.RaiseOnTokenConvertWarning("RR format specifier is not supported. RR specifier converted to YY format.")
            format = Replace(format, "RR", "yy", Compare:=CompareMethod.Text)
        End If

        'SSSSS
        If format.IndexOf("SSSSS", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' String.Replace here is case-sensitive, unlike the Text-compare Replace calls, so
            ' only upper-case SSSSS is swapped. The error is raised for every function, not just
            ' TO_DATE.
            format = format.Replace("SSSSS", DTPART_SSSSS)
            Xd = True
            caller.RaiseOnTokenConvertError("SSSSS format specifier is not supported")
        End If

        'J
        If format.IndexOf("J", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' J, Q, WW and W have no format-letter equivalent and become DTPART placeholders with
            ' their flags set. TO_DATE reports Q, WW and W as errors, but not J.
            format = Replace(format, "J", DTPART_J, Compare:=CompareMethod.Text)
            Xe = True
        End If

        'Q
        If format.IndexOf("Q", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            format = Replace(format, "Q", DTPART_Q, Compare:=CompareMethod.Text)
            Xf = True
            If flag_TO_DATE Then caller.RaiseOnTokenConvertError("Q format specifier is not supported by TO_DATE function")
        End If
        'WW
        If format.IndexOf("WW", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' WW is handled before W so a double W becomes DTPART_WW rather than two DTPART_W
            ' placeholders.
            format = Replace(format, "WW", DTPART_WW, Compare:=CompareMethod.Text)
            Xg = True
            If flag_TO_DATE Then caller.RaiseOnTokenConvertError("WW format specifier is not supported by TO_DATE function")
        End If
        'W
        If format.IndexOf("W", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            format = Replace(format, "W", DTPART_W, Compare:=CompareMethod.Text)
            Xh = True
            If flag_TO_DATE Then caller.RaiseOnTokenConvertError("W format specifier is not supported by TO_DATE function")
        End If
        'YYYY
        If format.IndexOf("YYYY", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            ' The chain is ElseIf, so only the longest year width found, checked from YYYY down to
            ' Y, is converted. This branch uses case-sensitive String.Replace, so a lower-case
            ' yyyy is matched by IndexOf but left as it is, which is already the .NET form.
            format = format.Replace("YYYY", "yyyy")

            'YYY
        ElseIf format.IndexOf("YYY", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            format = Replace(format, "YYY", DTPART_YYY, Compare:=CompareMethod.Text)
            Xi = True
            If flag_TO_DATE Then caller.RaiseOnTokenConvertError("YYY format specifier not supported by TO_DATE function")

            'YY
        ElseIf format.IndexOf("YY", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then
            format = Replace(format, "YY", "yy", Compare:=CompareMethod.Text)

            'Y
        ElseIf format.IndexOf("Y", 0, StringComparison.InvariantCultureIgnoreCase) >= 0 Then

            format = Replace(format, "Y", DTPART_Y, Compare:=CompareMethod.Text)
            Xj = True

            If flag_TO_DATE Then caller.RaiseOnTokenConvertError("Y format specifier not supported by TO_DATE function")

        End If

        ' For TO_DATE formats longer than four characters, hours use single letters: HH12 and HH
        ' become h (12-hour) and HH24 becomes H (24-hour).
        If flag_TO_DATE AndAlso format.Trim.Length > 4 Then
            format = Replace(format, "HH12", "h", Compare:=CompareMethod.Text)
            format = Replace(format, "HH24", "H", Compare:=CompareMethod.Text)
            format = Replace(format, "HH", "h", Compare:=CompareMethod.Text)
        Else
            'HH24
            format = Replace(format, "HH", "hh", Compare:=CompareMethod.Text)
            ' The HH pass above runs first, yet these passes still match because of
            ' CompareMethod.Text. HH24 becomes hh24 and then HH, HH12 becomes hh12 and then hh,
            ' and a bare HH stays hh.
            format = Replace(format, "HH12", "hh", Compare:=CompareMethod.Text)
            format = Replace(format, "HH24", "HH", Compare:=CompareMethod.Text)
        End If

        ' Hides mmm so the mm pass cannot rewrite part of it; it is restored as MMM.
        format = Replace(format, "mmm", monthNameMarker, Compare:=CompareMethod.Text)
        ' Month digits become M for TO_DATE formats longer than two characters and MM otherwise.
        If flag_TO_DATE AndAlso format.Trim.Length > 2 Then
            format = Replace(format, "mm", "M", Compare:=CompareMethod.Text)

        Else
            format = Replace(format, "mm", "MM", Compare:=CompareMethod.Text)
        End If

        format = Replace(format, monthNameMarker, "MMM", Compare:=CompareMethod.Text)

        ' MI becomes mm only after the month pass, so the new minute letters are not turned into
        ' MM.
        format = Replace(format, "MI", "mm", Compare:=CompareMethod.Text)
        ' MONTH is replaced before MON so the longer name becomes MMMM rather than MMM followed by
        ' TH.
        format = Replace(format, "MONTH", "MMMM", Compare:=CompareMethod.Text)
        format = Replace(format, "MON", "MMM", Compare:=CompareMethod.Text)
        format = Replace(format, "MS", "fff", Compare:=CompareMethod.Text)
        format = Replace(format, "SS", "ss", Compare:=CompareMethod.Text)
        format = Replace(format, "US", "ffffff", Compare:=CompareMethod.Text)
        format = Replace(format, "NS", "fffffff00", Compare:=CompareMethod.Text)
        format = Replace(format, "AM", "tt", Compare:=CompareMethod.Text)
        format = Replace(format, "A.M.", "tt", Compare:=CompareMethod.Text)
        format = Replace(format, "PM", "tt", Compare:=CompareMethod.Text)
        format = Replace(format, "P.M.", "tt", Compare:=CompareMethod.Text)

        ' Puts the protected quoted text back after all the passes.
        If bRollBack = True Then format = format.Replace("{{?}}", quotedString)

        ' Compares with the text before any pass. A format with nothing to convert returns False,
        ' while even a doubled backslash counts as a change.
        If format <> initialFormat Then Return True Else Return False
    End Function
End Module
