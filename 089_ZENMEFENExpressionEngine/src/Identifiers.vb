' Converts single tokens of a parsed expression into target-language syntax, producing both a
' readable syntax and a compiled syntax for each token. Each GetNewSyntax_ function picks values
' by the caller's source and target language and its options, then passes both strings to
' ChangeAndReturnTokenSyntax. That helper pushes them into the token and returns the compiled form
' when placeholder replacement is on, otherwise the raw form. Some functions also change the
' token's type, or raise warnings and errors through the caller. Tree helpers walk ParentToken and
' ChildTokens to decide whether an identifier sits in an out-parameter or SetVariable call, which
' selects the placeholder kind.
Imports System.Collections.Generic
Imports System.Linq

Public Module Identifiers
    ''' <summary>
    ''' IsLastTokenOfOutParaFunction compares the enclosing function's name against the OutParam,
    ''' InOutParam and ReturnParam values after upper-casing both sides.
    ''' </summary>
    Public Const PARAFUN_INPARA As String = "InParam"
    Public Const PARAFUN_INOUTPARA As String = "InOutParam"
    Public Const PARAFUN_OUTPARA As String = "OutParam"
    Public Const PARAFUN_RETURNPARA As String = "ReturnParam"
    Public Const PARAFUN_UNKNOWN As String = "UNKNOWN"


    ''' <summary>
    ''' Concats dynamic information with format (Powercenter user variable = New SSIS Syntax, Powercenter variable: columnname = Current SSIS Syntax )with static syntax 
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <param name="caller"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewSyntax_Identifier(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' newSyntax starts as the token text, so any keyword branch that assigns nothing keeps the
        ' original spelling; newSyntaxComplied stays empty unless a branch builds a placeholder.
        Dim newSyntax As String = tkn.RawString
        Dim newSyntaxComplied As String = String.Empty
        If caller.TargetLanguage = Enums.enumExpressionLanguage.ISExpression Then
            ' For the ISExpression target, date keywords become system variables, e.g.
            ' WORKFLOWSTARTTIME becomes @[System::StartTime], and any other bare name is wrapped
            ' in brackets, e.g. Amount becomes [Amount].
            Select Case tkn.RawString.ToUpper()
                Case "SYSDATE"
                    newSyntax = "GETDATE()"
                Case "WORKFLOWSTARTTIME"
                    newSyntax = GetISSystemVariable("StartTime")
                Case "SESSSTARTTIME"
                    newSyntax = GetISSystemVariable("ContainerStartTime")
                Case Else
                    Select Case tkn.RawString.ToLower()
                        Case "true"
                            newSyntax = "true"
                        Case "false"
                            newSyntax = "false"
                        Case "null"
                            caller.RaiseOnTokenConvertWarning("NULL Keyword replaced by string NULL. If NULL is not intended to use for string operation then this expression may fail.")
                            ' A typed string null is emitted because a bare null has no data type
                            ' here; the warning above tells the user this only suits string use.
                            newSyntax = "NULL(DT_STR,1,1252)"
                        Case Else
                            If caller.Options.ConvertConstToVariableIfNeeded Then
                                Select Case tkn.RawString.ToLower()
                                    Case "succeeded"
                                        newSyntax = "@[SUCCEEDED]"
                                    Case "failed"
                                        newSyntax = "@[FAILED]"
                                    Case Else
                                        newSyntax = String.Format("[{0}]", tkn.RawString)
                                End Select
                            Else
                                newSyntax = String.Format("[{0}]", tkn.RawString)
                            End If
                    End Select

            End Select
        Else
            ' For other targets the keywords are matched case-insensitively; date keywords are
            ' rewritten only when the source is PCExpression, otherwise the raw text stays.
            Select Case tkn.RawString.ToLower()
                Case "sysdate"
                    If caller.SourceLanguage = Enums.enumExpressionLanguage.PCExpression Then
                        newSyntax = "GETDATE()"
                    End If
                Case "workflowstarttime"
                    If caller.SourceLanguage = Enums.enumExpressionLanguage.PCExpression Then
                        newSyntax = GetNewSyntaxSysVars(caller, newSyntaxComplied, "StartTime")
                    End If
                Case "sessstarttime"
                    If caller.SourceLanguage = Enums.enumExpressionLanguage.PCExpression Then
                        newSyntax = GetNewSyntaxSysVars(caller, newSyntaxComplied, "ContainerStartTime")
                    End If

                Case "true"
                    newSyntax = tkn.RawString
                Case "false"
                    newSyntax = tkn.RawString
                Case "null"
                    newSyntax = tkn.RawString
                    newSyntaxComplied = "Nothing"
                Case "like"
                    newSyntax = tkn.RawString
                    ' Changing TokenType here lets later handling treat like and xor as operators
                    ' rather than as column names.
                    tkn.TokenType = Enums.enumTokenType.operator_like
                Case "xor"
                    newSyntax = tkn.RawString
                    tkn.TokenType = Enums.enumTokenType.operator_xor

                ' Type names and type keywords pass through unchanged and get no placeholder.
                Case "nothing", "typeof", "int16", "int32", "int64", "int", "string", "double", "is", "isnot", "bool", "uint", "uinteger", "uint16", "uint32"
                    newSyntax = tkn.RawString
                ' These names keep their raw text; only the token type changes, so they are not
                ' looked up as columns.
                Case "dd_update", "dd_insert", "dd_reject", "dd_delete", "proc_result"
                    ' mark them as constants
                    tkn.TokenType = Enums.enumTokenType.value_constant

                Case Else
                    ' In placeholder mode a plain identifier is treated as a column reference and
                    ' gets a column placeholder as its compiled syntax.
                    If caller.Options.ReplaceTokensWithPlaceHolders Then
                        Dim tableName As String = String.Empty
                        Dim columnName As String = String.Empty

                        Dim isInPortReference As Boolean = False

                        ' The lookup key is the lower-cased name, so Amount and AMOUNT both find
                        ' the same full input-port name.
                        If caller.Options.AutoCorrectColumnNameToFullName AndAlso _
                           caller.Options.InputPortsFullNameLookup IsNot Nothing AndAlso _
                           caller.Options.InputPortsFullNameLookup.ContainsKey(tkn.RawString.ToLower()) Then

                            ' Only the raw syntax is replaced with the full name; the current
                            ' compiled string is passed back unchanged.
                            tkn.ChangeSyntax(caller.Options.InputPortsFullNameLookup(tkn.RawString.ToLower()), tkn.RawStringCompiled)
                            isInPortReference = True
                        End If

                        ' Splitting reads tkn.RawString after the ChangeSyntax call above, so when
                        ' a full name was substituted, tableName and columnName come from that
                        ' full name.
                        ParserUtil.SplitQualifiedColumnName(tkn.RawString, tableName, columnName)

                        If Not isInPortReference Then
                            newSyntax = tkn.RawString
                        Else
                            ' Only a name found in the input-port lookup is rewritten as
                            ' [table].[column]; others keep their text.
                            newSyntax = String.Format("[{0}].[{1}]", tableName, columnName)
                        End If

                        ' The last argument of an OutParam, InOutParam or ReturnParam call gets a
                        ' by-reference variable-column placeholder built from the column only;
                        ' every other identifier gets a column placeholder built from table and
                        ' column.
                        If Identifiers.IsLastTokenOfOutParaFunction(tkn) Then
                            newSyntaxComplied = caller.GetTokenPlaceHolderForVariableColumnByRef(columnName)
                        Else
                            newSyntaxComplied = caller.GetTokenPlaceHolderForColumn(tableName, columnName)
                        End If

                    Else
                        newSyntax = tkn.RawString
                    End If

                    ' This runs after the placeholder step in both branches, so when the option is
                    ' on its result replaces newSyntax, including any [table].[column] form;
                    ' newSyntaxComplied keeps the value set above.
                    If caller.Options.ConvertConstToVariableIfNeeded Then
                        Select Case tkn.RawString.ToLower()
                            Case "succeeded"
                                newSyntax = "@[SUCCEEDED]"
                            Case "failed"
                                newSyntax = "@[FAILED]"
                            Case Else
                                newSyntax = String.Format("[{0}]", tkn.RawString)
                        End Select
                    End If

            End Select
        End If

        Return Identifiers.ChangeAndReturnTokenSyntax(newSyntax, newSyntaxComplied, tkn, caller)
    End Function

    ''' <summary>
    ''' Both branches produce the same readable syntax, e.g. StartTime becomes @[System::StartTime];
    ''' only placeholder mode also fills the ByRef compiled value, with a placeholder for
    ''' System::StartTime.
    ''' </summary>
    Private Function GetNewSyntaxSysVars(ByVal caller As PowerCenterToSSISConverter, ByRef newSyntaxCompiled As String, ByVal newVarName As String) As String
        Dim newSyntax As String = String.Empty
        If caller.Options.ReplaceTokensWithPlaceHolders Then
            newSyntax = Identifiers.GetISSystemVariable(newVarName)
            newSyntaxCompiled = caller.GetTokenPlaceHolderForVariable("System::" & newVarName)
        Else
            newSyntax = Identifiers.GetISSystemVariable(newVarName)
        End If
        Return newSyntax
    End Function

    Public Function ChangeAndReturnTokenSyntax(ByVal newSyntax As String, ByVal newSyntaxCompiled As String, ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' Passes False so ChangeSyntax receives the default for allowing a blank compiled value.
        Return ChangeAndReturnTokenSyntax(newSyntax, newSyntaxCompiled, tkn, caller, False)
    End Function

    ''' <summary>
    ''' Returns the token's compiled or raw string as it stands after ChangeSyntax, chosen by the
    ''' ReplaceTokensWithPlaceHolders option, so callers get the form the current mode emits.
    ''' </summary>
    Public Function ChangeAndReturnTokenSyntax(ByVal newSyntax As String, ByVal newSyntaxCompiled As String, ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter, ByVal allowBalnkCompiledValue As String) As String
        tkn.ChangeSyntax(newSyntax, newSyntaxCompiled, allowBalnkCompiledValue)
        If caller.Options.ReplaceTokensWithPlaceHolders Then
            Return tkn.RawStringCompiled
        Else
            Return tkn.RawString
        End If
    End Function

    ''' <summary>
    ''' Converts Connection Powercenter -> SSIS syntax. As SSIS connection usage are very restricted. Reads connection syntax from config file.
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <param name="caller"></param>
    ''' <returns>Returns Converted SSIS syntax</returns>
    ''' <remarks></remarks>
    Public Function GetNewSyntax_Connection(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' The raw connection text is kept as the readable syntax; only the compiled syntax
        ' changes.
        Dim newSyntax As String
        newSyntax = tkn.RawString
        Dim connName As String = tkn.RawString
        Dim newCompiledSyntax As String = String.Empty

        If caller.Options.ReplaceTokensWithPlaceHolders Then
            ' Trim removes any @, [ or ] characters from both ends, e.g. @[MyConn] becomes MyConn
            ' before the placeholder lookup.
            newCompiledSyntax = newSyntax.Trim("@[]".ToCharArray())
            newCompiledSyntax = caller.GetTokenPlaceHolderForConnection(newCompiledSyntax)
        End If

        Return Identifiers.ChangeAndReturnTokenSyntax(newSyntax, newCompiledSyntax, tkn, caller)
    End Function

    ''' <summary>
    ''' Handles variables of two types Powercenter User/System defined Variables
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <param name="caller"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewSyntax_Variables(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = tkn.RawString
        Dim newSyntaxCompiled As String = String.Empty
        ' With a PCExpression source, a name starting with $pm in any case is a system variable,
        ' e.g. $PMWorkflowName; any other name, e.g. $$Count, is a user variable.
        If caller.SourceLanguage = Enums.enumExpressionLanguage.PCExpression Then
            Select Case tkn.RawString.ToLower().StartsWith("$pm")
                Case True
                    ' Is system variable
                    newSyntax = GetNewSyntax_Variables_System_Variable(tkn, caller)
                Case False
                    'Is user variable
                    newSyntax = GetNewSyntax_Variables_User_Variable(tkn, caller)
            End Select
        Else
            ' For other source languages the raw text is kept.
            Select Case tkn.RawString
                Case Else
            End Select
        End If

        If caller.Options.AutoFixSyntaxForTaskVariable Then
            ' Replaces every dot, e.g. @[TSK::a.b] becomes @[TSK::a_b]; this runs before the
            ' compiled value is built, so both forms use underscores.
            newSyntax = newSyntax.Replace(".", "_")
        End If

        If caller.Options.ReplaceTokensWithPlaceHolders Then
            ' Removes @, [ and ] characters from both ends, so @[TSK::Count] becomes TSK::Count as
            ' the name for the placeholder lookup.
            newSyntaxCompiled = newSyntax.Trim("@[]".ToCharArray())
            ' invoke event and skip internal compiler if handled
            Dim renameEvent As New TokenSyntaxConvertEventArgs(tkn)
            renameEvent.CompiledSyntax = newSyntaxCompiled
            ' Handlers see the trimmed name; if one marks the event handled, newSyntaxCompiled
            ' stays as the trimmed name assigned above.
            caller.RaiseBeforeTokenCompileSyntaxConvert(renameEvent)
            If Not renameEvent.IsHandled Then
                ' Variables that receive a value, the first argument of SetVariable or the last
                ' argument of an out-parameter call, get the string-form placeholder; all other
                ' variables get the plain variable placeholder.
                If Identifiers.IsFirstTokenOfSetVariableFunction(tkn) OrElse Identifiers.IsLastTokenOfOutParaFunction(tkn) Then
                    newSyntaxCompiled = caller.GetTokenPlaceHolderForVariableAsString(newSyntaxCompiled)
                Else
                    newSyntaxCompiled = caller.GetTokenPlaceHolderForVariable(newSyntaxCompiled)
                End If
            End If
        End If

        If caller.Options.VariableListToNormalize IsNot Nothing Then
            ' The key is lower-cased and stripped of [, ] and @ at both ends, e.g. @[TSK::Foo]
            ' gives tsk::foo; this runs after the compiled value is built, so only the raw syntax
            ' takes the normalized name.
            Dim varname As String = newSyntax.ToLower().Trim("[]@".ToCharArray())
            If caller.Options.VariableListToNormalize.ContainsKey(varname) Then
                newSyntax = "@[" & caller.Options.VariableListToNormalize(varname) & "]"
            End If
        End If

        Return Identifiers.ChangeAndReturnTokenSyntax(newSyntax, newSyntaxCompiled, tkn, caller)
    End Function


    ''' <summary>
    ''' Identifiers.GetParentFunctionToken(tkn)!=null
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetParentFunctionToken(ByVal tkn As Token) As Token
        ' An empty name makes the search stop at the nearest token of type value_function.
        Return GetParentFunctionToken(tkn, String.Empty)
    End Function

    ''' <summary>
    ''' Checks tkn itself first and then walks up ParentToken, comparing RawStringOriginal
    ''' case-insensitively; it returns Nothing when the root is reached with no match.
    ''' </summary>
    Public Function GetParentFunctionToken(ByVal tkn As Token, ByVal functionName As String) As Token
        If tkn.TokenType = Enums.enumTokenType.value_function AndAlso tkn.RawStringOriginal.ToUpper() = functionName.ToUpper() Then
            Return tkn
        ElseIf tkn.TokenType = Enums.enumTokenType.value_function AndAlso functionName = String.Empty Then
            Return tkn
        ElseIf tkn.ParentToken Is Nothing Then
            Return Nothing ' return null is nothing found
        Else
            Return GetParentFunctionToken(tkn.ParentToken, functionName)
        End If
    End Function

    ''' <summary>
    ''' Checks is pc.variable_column type place holder token
    ''' This token is considered as pc.variable_column placeholder incasse the Identifier is Last Child Of Set(OutPara,InOutPara,Return) Microsoft.Function 
    ''' Parent Of this Identifiers should be Opening Parenthesis '(' . If More Identifier are inside Function and Function is last child of ',' then current Identifier can't be last child of Microsoft.Function
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsLastTokenOfOutParaFunction(ByVal tkn As Token) As Boolean
        ' The identifier must sit directly under an opening parenthesis; the nearest enclosing
        ' function must be one of the out-parameter functions, and NextToken must find no comma
        ' after it, e.g. x in OutParam(x).
        If tkn.ParentToken IsNot Nothing AndAlso tkn.ParentToken.TokenType = Enums.enumTokenType.open_parenthesis Then 'parent should be open paraenthes
            Dim tknPara As Token = Identifiers.GetParentFunctionToken(tkn)
            If tknPara Is Nothing Then
                Return False
            End If
            Select Case tknPara.RawString.ToUpper()
                Case PARAFUN_OUTPARA.ToUpper(), PARAFUN_INOUTPARA.ToUpper(), PARAFUN_RETURNPARA.ToUpper()
                    'last child check
                    If tkn.NextToken(Enums.enumTokenType.comma) Is Nothing Then
                        Return True
                    End If
            End Select
        End If
        Return False
    End Function
    ''' <summary>
    ''' Checks is pc.variable_column type place holder token
    ''' Parent Of this Identifiers should be First Child Microsoft.Function InParameter Function
    ''' There should be no commas before this Identifier
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsFirstTokenOfSetVariableFunction(ByVal tkn As Token) As Boolean
        ' The grandparent is taken as the function token, so the identifier must sit two levels
        ' under a SetVariable call whose name is compared case-insensitively.
        If tkn.ParentToken IsNot Nothing AndAlso tkn.ParentToken.ParentToken IsNot Nothing Then
            Dim tknPara As Token = tkn.ParentToken.ParentToken
            If tknPara Is Nothing Then
                Return False
            End If


            If (tknPara.TokenType = Enums.enumTokenType.value_function AndAlso tknPara.RawString.ToLower() = "setvariable") Then
                Dim hasComma As Boolean = False
                ' Scans the children of the function's first child in order and stops at the first
                ' comma, which returns False, or at tkn itself; if neither is met, the result is
                ' True.
                For Each tknChildChild As Token In tknPara.ChildTokens.Item(0).ChildTokens
                    Dim currenttoken As Token = tknChildChild

                    'First Token function
                    If currenttoken.TokenType = Enums.enumTokenType.comma Then
                        'Any comma return false
                        hasComma = True
                        Exit For
                    ElseIf currenttoken.Equals(tkn) Then
                        'Our token 
                        Exit For
                    End If


                Next
                If hasComma Then
                    Return False
                Else
                    Return True
                End If
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Skips Nothing entries, whitespace, comments and align_left tokens; it returns Nothing for an
    ''' empty list or one that holds only skipped tokens.
    ''' </summary>
    Public Function GetFirstNonWhiteSpaceToken(tknList As List(Of Token)) As Token
        For Each token As Token In tknList
            If token IsNot Nothing AndAlso token.TokenType <> Enums.enumTokenType.whitespace AndAlso token.TokenType <> Enums.enumTokenType.comment AndAlso token.TokenType <> Enums.enumTokenType.align_left Then
                Return token
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    '''  ::System powercenter::
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <param name="caller"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewSyntax_Variables_System_Variable(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String
        ' Mapping, with case ignored: $pmmappingname and $pmsessionname become @[System::TaskName]
        ' and $pmworkflowname becomes @[System::PackageName].
        Select Case tkn.RawString.ToLower()
            Case "$pmmappingname", "$pmsessionname"
                newSyntax = GetISSystemVariable("TaskName")

            Case "$pmworkflowname"
                newSyntax = GetISSystemVariable("PackageName")

            Case Else
                ' An unmapped name raises an error event and still gets a value, e.g. $PMFoo
                ' becomes @[PMFoo] because the empty namespace drops the prefix.
                caller.RaiseOnTokenConvertError(New TokenConvertAlertEventArgs(String.Format("PowerCenter variable [{0}] cannot be replaced by correct SSIS variable. Please take appropriate action manually.", tkn.RawString), String.Empty, String.Empty))
                newSyntax = GetISVariable(String.Empty, tkn.RawString)

        End Select
        Return newSyntax
    End Function

    Public Function GetNewSyntax_Variables_User_Variable(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String
        ' This one name maps to the container start time system variable instead of a user
        ' variable.
        If tkn.RawString.ToLower() = "$$$sessstarttime" Then
            newSyntax = GetISSystemVariable("ContainerStartTime")
        Else
            ' TSK is the namespace when the caller is Nothing or sets no namespace, so $$Count
            ' becomes @[TSK::Count].
            Dim [nameSpace] As String = "TSK"
            If caller IsNot Nothing AndAlso Not String.IsNullOrEmpty(caller.Options.VariableNameSpace) Then
                [nameSpace] = caller.Options.VariableNameSpace
            End If
            newSyntax = GetISVariable([nameSpace], tkn.RawString)
        End If
        Return newSyntax
    End Function

    Private Function GetISUserVariable(ByVal name As String) As String
        Return GetISVariable("User", name)
    End Function

    Private Function GetISSystemVariable(ByVal name As String) As String
        Return GetISVariable("System", name)
    End Function

    Public Function GetISVariable(snamespace As String, name As String) As String
        ' A name that already holds :: keeps its own namespace, e.g. User::X becomes @[User::X]
        ' whatever snamespace was passed.
        If name.Contains("::") Then
            ' Variables called with complete name space. Hence ignore this namesapce
            snamespace = String.Empty
        End If

        If String.IsNullOrEmpty(snamespace) Then
            ' Trim removes every leading and trailing $, so $$Count yields Count.
            Return String.Format("@[{0}]", name.Trim("$"c))
        Else
            Return String.Format("@[{0}::{1}]", snamespace, name.Trim("$"c))
        End If
    End Function

    Private Function GetMeString(ByVal languge As Enums.enumExpressionLanguage) As String
        ' IIf returns Object, so the string is converted back on return: this for CSharp, Me for
        ' any other language.
        Return IIf(languge = Enums.enumExpressionLanguage.CSharp, "this", "Me")
    End Function

    Public Function GetNewSyntax_StringLiterals(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' An existing compiled value, when non-empty, is the starting text in place of the raw
        ' text.
        Dim newSyntax As String = tkn.RawString
        If Not String.IsNullOrEmpty(tkn.RawStringCompiled) Then
            newSyntax = tkn.RawStringCompiled
        End If
        If caller.TargetLanguage = Enums.enumExpressionLanguage.VBNet Then
            ' For VBNet each special character becomes a CHR call spliced into the literal, e.g.
            ' a"b becomes "a" & CHR(34) & "b" after the wrapping below.
            newSyntax = newSyntax.Replace("""", """ & CHR(34) & """)
            newSyntax = newSyntax.Replace(vbCr, """ & CHR(13) & """)
            newSyntax = newSyntax.Replace(vbLf, """ & CHR(10) & """)
            newSyntax = newSyntax.Replace(vbTab, """ & CHR(9) & """)
            ' A CR followed by LF would leave an empty literal between the two CHR calls; this
            ' collapses it to CHR(13) & CHR(10).
            newSyntax = newSyntax.Replace("CHR(13) & """" & CHR(10)", "CHR(13) & CHR(10)")
            newSyntax = String.Format("{0}{1}{0}", """", newSyntax)
            ' Removes the 5-character empty-literal prefix left when the text starts with a
            ' special character, e.g. "" & CHR(10) & "x" becomes CHR(10) & "x".
            If newSyntax.StartsWith("""""" & " & ") Then
                ' hack fix for removing unwanted concat caused due to replace chars with chr
                newSyntax = newSyntax.Remove(0, 5)
            End If
            ' Removes the matching 5-character empty-literal suffix left when the text ends with a
            ' special character.
            If newSyntax.EndsWith(" & """ & """") Then
                ' hack fix for removing unwanted concat caused due to replace chars with chr
                newSyntax = newSyntax.Remove(newSyntax.Length - 5)
            End If
        ElseIf caller.TargetLanguage = Enums.enumExpressionLanguage.CSharp Then
            ' C# verbatim strings escape a quote by doubling it, e.g. a"b becomes @"a""b".
            newSyntax = newSyntax.Replace("""", """""")
            newSyntax = String.Format("@{0}{1}{0}", """", newSyntax)
        Else
            ' Backslashes are escaped first so the backslashes added by the \r, \n, \t and \"
            ' escapes below are not doubled again.
            newSyntax = newSyntax.Replace("\", "\\")
            newSyntax = newSyntax.Replace(vbCr, "\r")
            newSyntax = newSyntax.Replace(vbLf, "\n")
            newSyntax = newSyntax.Replace(vbTab, "\t")
            newSyntax = newSyntax.Replace("""", "\""")
            newSyntax = String.Format("{0}{1}{0}", """", newSyntax)
        End If
        ' The raw syntax is rebuilt with the token's own quote character around RawString, while
        ' the escaped literal becomes the compiled syntax.
        Return ChangeAndReturnTokenSyntax(String.Format("{0}{1}{0}", tkn.QuoteChar, tkn.RawString), newSyntax, tkn, caller)
    End Function

    ''' <summary>
    ''' Find suitable replacement for PC string concat based on target language
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <param name="caller"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewSyntax_StringConcat(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        Dim newSyntax As String = tkn.RawString
        Dim newSyntaxComiled As String = String.Empty

        If caller.TargetLanguage = Enums.enumExpressionLanguage.ISExpression Then
            ' The sample expression is only text for the warning; the emitted operator is still a
            ' plain +.
            Dim msg As String = String.Format("((!ISNULL({0}) && !ISNULL({1})) || (ISNULL({0}) && ISNULL({1}))) ? {0}+{1} : ((ISNULL({0}) ? """" : {0}) + (ISNULL({1}) ? """" : {1}) )", "MyStr1", "MyStr2")
            caller.RaiseOnTokenConvertWarning("String concat operation may produce different behavior in SSIS compared to PowerCenter. In SSIS both arguments must be properly cast to STRING datatype before string concat operation using plus ""+"" operator. In SSIS [<string> + NULL] returns NULL but in PowerCenter [<string> || NULL] returns <string>. To produce similar string concat behavior as PowerCenter try following expression (replace MyStr1,MyStr2 with your own values):    " + msg)
            newSyntax = "+"
        ElseIf caller.TargetLanguage = Enums.enumExpressionLanguage.VBNet Then
            ' VB.NET concatenates strings with &; every other target gets +.
            newSyntax = "&"
        Else
            newSyntax = "+"
        End If

        ' An empty compiled value is passed, so the compiled form depends on how ChangeSyntax
        ' treats it.
        Return ChangeAndReturnTokenSyntax(newSyntax, newSyntaxComiled, tkn, caller)
    End Function

    Public Function GetNewSyntax_WhiteSpace(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' The raw whitespace is kept as the readable syntax; only the compiled form is changed.
        Dim renamedName As String = tkn.RawString
        Dim newSyntax As String = String.Empty
        If caller.TargetLanguage = Enums.enumExpressionLanguage.ISExpression Then
            ' Line breaks are removed for ISExpression and VBNet, since in VB a line break ends a
            ' statement; CSharp keeps the text, and any other target gets an empty compiled value.
            newSyntax = tkn.RawString.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
        ElseIf caller.TargetLanguage = Enums.enumExpressionLanguage.VBNet Then
            newSyntax = tkn.RawString.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty)
        ElseIf caller.TargetLanguage = Enums.enumExpressionLanguage.CSharp Then
            newSyntax = tkn.RawString
        Else
        End If

        ' Passing True lets whitespace compile to an empty string.
        Return ChangeAndReturnTokenSyntax(renamedName, newSyntax, tkn, caller, True)
    End Function

    Public Function GetNewSyntax_Comment(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        Dim renamedName As String = tkn.RawString
        Dim newSyntax As String = String.Empty
        ' Comments are dropped from the compiled form for ISExpression and whenever placeholder or
        ' test-buffer replacement is on, whatever the target.
        If caller.TargetLanguage = Enums.enumExpressionLanguage.ISExpression OrElse caller.Options.ReplaceTokensWithPlaceHolders OrElse caller.Options.ReplacePlaceHoldersWithTestBufferIndex Then
            newSyntax = String.Empty
        ElseIf caller.TargetLanguage = Enums.enumExpressionLanguage.VBNet Then
            ' For VBNet a comment ending in a line break compiles to nothing; any other comment
            ' gets a leading apostrophe.
            If tkn.RawString.EndsWith(vbCr) OrElse tkn.RawString.EndsWith(vbLf) Then
                newSyntax = String.Empty
            Else
                newSyntax = "'" & tkn.RawString
            End If

        ElseIf caller.TargetLanguage = Enums.enumExpressionLanguage.CSharp Then
            ' Adds // only when the comment does not already start with it, so it is never
            ' doubled.
            If tkn.RawString.StartsWith("//") Then
                newSyntax = tkn.RawString
            Else
                newSyntax = "//" & tkn.RawString
            End If

        Else
        End If

        ' Passing True lets a dropped comment compile to an empty string.
        Return ChangeAndReturnTokenSyntax(renamedName, newSyntax, tkn, caller, True)
    End Function
    ''' <summary>
    ''' Converts operators like OR in Powercenter to SSIS replacement functions
    ''' </summary>
    ''' <param name="tkn"></param>
    ''' <param name="caller"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNewSyntax_Operator(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' Both strings start as the token text, so operators without a mapping below keep their
        ' spelling.
        Dim newSyntax As String = tkn.RawString
        Dim newSyntaxCompiled As String = tkn.RawString

        ' Word operators are padded with spaces, e.g. a OrElse b, so they do not join the operands
        ' next to them.
        If caller.TargetLanguage = Enums.enumExpressionLanguage.VBNet Then
            Select Case tkn.TokenType
                Case Enums.enumTokenType.operator_eq
                    newSyntaxCompiled = "="
                Case Enums.enumTokenType.operator_or
                    newSyntaxCompiled = " OrElse "
                Case Enums.enumTokenType.operator_ne
                    newSyntaxCompiled = "<>"
                Case Enums.enumTokenType.operator_and
                    newSyntaxCompiled = " AndAlso "
                Case Enums.enumTokenType.operator_mod
                    newSyntaxCompiled = " Mod "
                Case Enums.enumTokenType.operator_not
                    newSyntaxCompiled = " Not "
                Case Enums.enumTokenType.operator_concat
                    ' VB.NET uses string concat in the form of & symbol
                    If caller.SourceLanguage = Enums.enumExpressionLanguage.PCExpression Then
                        newSyntax = "&"
                    End If
                    newSyntaxCompiled = "&"
                Case Else
                    newSyntaxCompiled = tkn.RawString
            End Select
        Else
            ' Non-VB targets get C-style operators, e.g. equality becomes == and not becomes !;
            ' concat is + in both forms.
            Select Case tkn.TokenType
                Case Enums.enumTokenType.operator_eq
                    newSyntaxCompiled = "=="
                Case Enums.enumTokenType.operator_or
                    newSyntaxCompiled = "||"
                Case Enums.enumTokenType.operator_ne
                    newSyntaxCompiled = "!="
                Case Enums.enumTokenType.operator_and
                    newSyntaxCompiled = "&&"
                Case Enums.enumTokenType.operator_not
                    newSyntaxCompiled = "!"
                Case Enums.enumTokenType.operator_concat
                    newSyntax = "+"
                    newSyntaxCompiled = "+"
                Case Else
                    newSyntaxCompiled = tkn.RawString
            End Select


        End If

        Return Identifiers.ChangeAndReturnTokenSyntax(newSyntax, newSyntaxCompiled, tkn, caller)
    End Function

End Module
