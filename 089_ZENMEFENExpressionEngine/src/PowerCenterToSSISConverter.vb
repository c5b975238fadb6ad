' Converts one parsed source expression into the syntax of a target language (isexpression, vbnet
' or csharp) and writes the results onto the field being converted. ConvertSyntax drives the path:
' it parses, rewrites the token tree in place for the target, and converts every token through
' ConvertTokenSyntax and the Identifiers, CharacterFunctions and SpecialFunctions helpers. It then
' reads the final text back from the tokenizer. Placeholders of the form <<%name||id%>> are
' afterwards resolved into buffer, variable or connection accessors. Errors and Warnings are
' shared by all steps and emptied at the start of each conversion, so an instance handles one
' expression per call.
Imports System.Text
Imports System.Text.RegularExpressions

Public Class PowerCenterToSSISConverter
    Implements ISyntaxConverter

    ''' <summary>
    ''' Replaced by the parser's tokenizer at the start of each ConvertSyntax call. The identifier,
    ''' variable, connection and function dictionaries and the final expression text are read from
    ''' it, so methods that use it depend on a prior conversion.
    ''' </summary>
    Public Tokenizer As Tokenizer
    ''' <summary>
    ''' Conversion switches read throughout the class. StopOnError cuts conversion short once an
    ''' error is recorded, and the placeholder and validation flags choose the last step of
    ''' ConvertSyntax.
    ''' </summary>
    Public Options As ConverterOptions = New ConverterOptions


    ''' <summary>
    ''' Raised when error occures durings syntax conversion of Token
    ''' </summary>        
    Public Event OnTokenConvertError As ISyntaxConverter.OnTokenConvertErrorEventHandler Implements ISyntaxConverter.OnTokenConvertError
    Public Event OnTokenConvertWarning As ISyntaxConverter.OnTokenConvertWarningEventHandler Implements ISyntaxConverter.OnTokenConvertWarning
    Public Event OnTokenConvertInfo As ISyntaxConverter.OnTokenConvertInfoEventHandler Implements ISyntaxConverter.OnTokenConvertInfo
    ''' <summary>
    ''' The field being converted. ConvertSyntax writes the converted text, the placeholder text,
    ''' the used tokens and the language back onto it, and GetCurrentPortInfo and the outside cast
    ''' read its data type.
    ''' </summary>
    Public CurrentExpressionPort As ExpressionFieldInfo

    Private _SourceLanguage As Enums.enumExpressionLanguage
    Private _TargetLanguage As Enums.enumExpressionLanguage
    ''' <summary>
    ''' Message strings of every error and warning raised through the RaiseOnTokenConvert methods.
    ''' ResetVariables empties both, and TestConvertSyntax treats any entry in either list as
    ''' failure.
    ''' </summary>
    Public Errors As New ArrayList
    Public Warnings As New ArrayList


    ''' <summary>
    ''' When True after token conversion, ConvertSyntax wraps the whole converted expression in the
    ''' cast returned by GetCastExp. ResetVariables clears it before each conversion.
    ''' </summary>
    Public CastOutSide As Boolean
    ''' <summary>
    ''' Set when an iif or tryeval call is converted, and copied to the port's CustomFunctionFound
    ''' at the end of ConvertSyntax.
    ''' </summary>
    Public CustomFunctionPatternFound As Boolean

    ''' <summary>
    ''' Friendly expressions are on by default, so placeholder replacement runs whenever
    ''' ReplacePlaceHoldersWithTestBufferIndex is also set.
    ''' </summary>
    Public Sub New()
        Options.UseFriendlyExpressionForValidation = True
    End Sub

    ''' <summary>
    ''' Column list used for string-type checks, identifier validation and placeholder lookup. The
    ''' getter creates an empty list on first read, so callers never receive Nothing through the
    ''' property.
    ''' </summary>
    Public Property InputPorts() As List(Of ExpressionFieldInfo)
        Get
            If _InputPorts Is Nothing Then
                _InputPorts = New List(Of ExpressionFieldInfo)
            End If
            Return _InputPorts
        End Get
        Set(ByVal value As List(Of ExpressionFieldInfo))
            _InputPorts = value
        End Set
    End Property
    Public _InputPorts As List(Of ExpressionFieldInfo)

    ''' <summary>
    ''' Variables known to the expression, created lazily like InputPorts. When the list is empty,
    ''' ScanInfoFieldUsage accepts any variable name and makes a field for it.
    ''' </summary>
    Public Property InputVariables() As List(Of ExpressionFieldInfo)
        Get
            If _InputVariables Is Nothing Then
                _InputVariables = New List(Of ExpressionFieldInfo)
            End If
            Return _InputVariables
        End Get
        Set(ByVal value As List(Of ExpressionFieldInfo))
            _InputVariables = value
        End Set
    End Property
    Public _InputVariables As List(Of ExpressionFieldInfo)

    ''' <summary>
    ''' Connections known to the expression, created on first read. When the list is empty,
    ''' ScanInfoFieldUsage accepts any connection name.
    ''' </summary>
    Public Property InputConnections() As List(Of ExpressionFieldInfo)
        Get
            If _InputConnections Is Nothing Then
                _InputConnections = New List(Of ExpressionFieldInfo)
            End If
            Return _InputConnections
        End Get
        Set(ByVal value As List(Of ExpressionFieldInfo))
            _InputConnections = value
        End Set
    End Property
    Public _InputConnections As List(Of ExpressionFieldInfo)
    Public Event BeforeTokenSyntaxConvert As ISyntaxConverter.BeforeTokenSyntaxConvertEventHandler Implements ISyntaxConverter.BeforeTokenSyntaxConvert
    Public Event BeforeTokenCompileSyntaxConvert As ISyntaxConverter.BeforeTokenCompileSyntaxConvertEventHandler Implements ISyntaxConverter.BeforeTokenCompileSyntaxConvert
    ''' <summary>
    ''' Root-level tokens of the last parsed expression. Operator rewriting blanks slots to Nothing
    ''' instead of removing them, so readers must skip Nothing entries.
    ''' </summary>
    Private _TokenList As List(Of Token)

    ''' <summary>
    ''' Test conversion without generating any runtime executable expression.
    ''' </summary>        
    Public Function TestConvertSyntax(ByVal ep As ExpressionParser, ByVal expInfo As ExpressionFieldInfo, ByVal sourceLanguage As Enums.enumExpressionLanguage, ByVal targetLanguage As Enums.enumExpressionLanguage, ByRef retNewExpSyntax As String) As Boolean Implements ISyntaxConverter.TestConvertSyntax
        ' Runs the full conversion in test mode and reports success only when neither an error nor
        ' a warning was recorded. The converted text ends up on expInfo.ExpressionNew.
        Me.CurrentExpressionPort = expInfo

        Me.TargetLanguage = targetLanguage
        Me.SourceLanguage = sourceLanguage
        ConvertSyntax(ep, expInfo, sourceLanguage, targetLanguage)
        If Me.Errors.Count > 0 OrElse Me.Warnings.Count > 0 Then
            Return False
        Else
            Return True
        End If

    End Function
    '--------------------------------------------------------------------------------
    Public Function GetUsedFunctions() As List(Of Token)
        ' Collects the function tokens the tokenizer gathered during the last parse, so Tokenizer
        ' must already have been set by ConvertSyntax.
        Dim listFunctions As List(Of Token) = New List(Of Token)
        For Each tknF As Token In tokenizer.TokensFunctions.Values
            listFunctions.Add(tknF)
        Next
        Return listFunctions
    End Function
    '--------------------------------------------------------------------------------
    Public Property TokenList() As List(Of Token) Implements ISyntaxConverter.TokenList
        Get
            Return _TokenList
        End Get
        Set(ByVal value As List(Of Token))
            _TokenList = value
        End Set
    End Property


    Public Property SourceLanguage() As Enums.enumExpressionLanguage Implements ISyntaxConverter.SourceLanguage
        Get
            Return _SourceLanguage
        End Get
        Set(ByVal value As Enums.enumExpressionLanguage)
            If Not (_SourceLanguage = value) Then
                _SourceLanguage = value
            End If
        End Set
    End Property
    Public Property TargetLanguage() As Enums.enumExpressionLanguage Implements ISyntaxConverter.TargetLanguage
        Get
            Return _TargetLanguage
        End Get
        Set(ByVal value As Enums.enumExpressionLanguage)
            If Not (_TargetLanguage = value) Then
                _TargetLanguage = value
            End If
        End Set
    End Property
    '--------------------------------------------------------------------------------
    Public Sub ResetVariables()
        ' Clears per-expression state. ConvertSyntax calls it first so that messages and flags
        ' from an earlier expression cannot leak into this one's result.
        Errors.Clear()
        Warnings.Clear()
        Me.CastOutSide = False
        Me.CustomFunctionPatternFound = False
    End Sub
    '--------------------------------------------------------------------------------
    Public Function ConvertSyntax(ByVal ep As ExpressionParser, ByVal expFld As ZENMEFEN.ExpressionEngine.ExpressionFieldInfo, ByVal sourceLanguage As Enums.enumExpressionLanguage, ByVal targetLanguage As Enums.enumExpressionLanguage) As String Implements ISyntaxConverter.ConvertSyntax
        ' The interface overload always converts in test mode. Placeholders therefore resolve to
        ' sequential buffer indexes, and missing names are reported as errors rather than thrown.
        Return ConvertSyntax(ep, expFld, sourceLanguage, targetLanguage, True)
    End Function
    '--------------------------------------------------------------------------------
    Public Function ConvertSyntax(ByVal ep As ExpressionParser, ByVal expFld As ZENMEFEN.ExpressionEngine.ExpressionFieldInfo, ByVal sourceLanguage As Enums.enumExpressionLanguage, ByVal targetLanguage As Enums.enumExpressionLanguage, ByVal testMode As Boolean) As Object
        ' The steps run in a fixed order: reset, parse, target-specific tree rewrites, per-token
        ' conversion, text extraction, optional cast wrapping, then placeholder replacement or
        ' identifier validation, and finally storing the token dictionaries on the port. Any
        ' exception becomes a conversion error, and the method returns whatever ExpressionNew
        ' holds at that point.
        Try
            ResetVariables()
            Me.CurrentExpressionPort = expFld
            If Not String.IsNullOrEmpty(expFld.Expression) Then
                ' The trimmed text is written back to expFld.Expression, so the caller's field
                ' keeps the trimmed form.
                expFld.Expression = expFld.Expression.Trim()
            End If
            Me.TargetLanguage = targetLanguage
            Me.SourceLanguage = sourceLanguage
            If ep Is Nothing Then
                ep = New ExpressionParser
            End If
            ' Binding the parser's tokenizer before parsing lets the helpers that receive this
            ' converter reach the same token dictionaries the parse fills.
            Tokenizer = ep.tokenizer

            ep.Parse(expFld.Expression, Me.SourceLanguage)

            ' Only the first parser error is quoted in the message. Conversion stops here and
            ' returns an empty string without touching ExpressionNew.
            If ep.Tokenizer.Errors.Count > 0 Then
                RaiseOnTokenConvertError(String.Format("Parser failed with {0} error(s). {1}", ep.Tokenizer.Errors.Count, ep.Tokenizer.Errors.Item(0)))
                Return String.Empty
            End If

            Me.TokenList = ep.TokenList

            ' This rewrite must come before ConvertTokenListSyntax. It retypes qualifying concat
            ' tokens as plus, and they are then converted through the ordinary operator branch
            ' instead of the concat branch.
            If Me.TargetLanguage = Enums.enumExpressionLanguage.isexpression Then
                FixTokenListForStringConcatOperator(Me.TokenList)
            End If

            Dim isexp As String = String.Empty
            Dim isexpRaw As String = String.Empty
            ' The string returned here is not used. Conversion updates the tokens themselves, and
            ' the final text is read back from the tokenizer below.
            ConvertTokenListSyntax(Me.TokenList)

            ' For isexpression, the raw form keeps the placeholders and is stored as
            ' ExpressionWithPlaceholders, which the buffer-index step consumes.
            If targetLanguage = Enums.enumExpressionLanguage.isexpression Then
                Me.tokenizer.GetExpressionsFromToken(isexp, isexpRaw)
                Me.CurrentExpressionPort.ExpressionWithPlaceholders = isexpRaw
            Else
                Me.tokenizer.GetExpressionsFromToken(isexp)
            End If
            ' The vbnet null-handling rewrite runs after token conversion, so operators are
            ' wrapped in Op* calls around already converted operands. Only the placeholder text is
            ' read again; isexp keeps the text from before this rewrite.
            If Me.TargetLanguage = Enums.enumExpressionLanguage.vbnet Then
                FixTokenListForNULLOpeations(Me.TokenList)
                Me.tokenizer.GetExpressionsFromToken(, isexpRaw)
                Me.CurrentExpressionPort.ExpressionWithPlaceholders = isexpRaw

            End If
            ' GetCastExp returns a format string, and its {0} slot receives the converted text. A
            ' single root token is left unwrapped.
            If CastOutSide = False Then
                Me.CurrentExpressionPort.ExpressionNew = isexp
            Else
                If TokenList.Count = 1 Then 'Do cast only child token of root cast(....) corrects cast(cast(..))
                    Me.CurrentExpressionPort.ExpressionNew = isexp
                Else
                    Dim strCastExp As String = GetCastExp(CurrentExpressionPort)
                    Me.CurrentExpressionPort.ExpressionNew = String.Format(strCastExp, isexp)
                End If
            End If

            'Replace place holders          
            If Options.ReplacePlaceHoldersWithTestBufferIndex Then
                ' Placeholder replacement runs in the mode passed in. The port's Used* lists go in
                ' ByRef and are rebuilt or refilled by ReplaceExpressionWithBufferIndex.
                If Options.UseFriendlyExpressionForValidation Then
                    Me.CurrentExpressionPort.ExpressionWithBufferIndex = ReplaceExpressionWithBufferIndex(Me.CurrentExpressionPort.ExpressionWithPlaceholders, _
                                                                        Me.currentexpressionport.UsedColumns, _
                                                                        Me.currentexpressionport.UsedVariables, _
                                                                        Me.currentexpressionport.UsedConnections, _
                                                                        Options.KeepOldTestValues, _
                                                                        Me.TargetLanguage, _
                                                                        testMode, _
                                                                        Me,
                                                                        Nothing,
                                                                        expFld.IsDataFlowExpr)
                End If
            ElseIf Options.ValidateIdentifiers Then
                ' Validation runs only when placeholders are not replaced, because the replacement
                ' step already checks each column, variable and connection it resolves.
                PerformIdentifierValidation()
            End If
            ' Stored on the port so callers can see which variables, functions, identifiers and
            ' connections the expression used, along with the rewritten token list.
            Me.CurrentExpressionPort.TokensVariables = Me.Tokenizer.TokensVariables
            Me.CurrentExpressionPort.TokensFunctions = Me.Tokenizer.TokensFunctions
            Me.CurrentExpressionPort.TokensIdentifier = Me.Tokenizer.TokensIdentifier
            Me.CurrentExpressionPort.TokensConnections = Me.Tokenizer.TokensConnections
            Me.CurrentExpressionPort.Tokens = Me.TokenList
            Me.CurrentExpressionPort.NewSyntaxLanguage = targetLanguage
            Me.CurrentExpressionPort.CustomFunctionFound = Me.CustomFunctionPatternFound


            Return Me.CurrentExpressionPort.ExpressionNew

        Catch ex As Exception
            RaiseOnTokenConvertError(ex.Message)
        End Try
        ' Reached only after an exception. ExpressionNew may still hold a value set earlier in
        ' this call or left by a previous one.
        Return Me.CurrentExpressionPort.ExpressionNew
    End Function

    '------------------------------------- VB Expression Language ------------------------------------------
    '-------------- Check if null & function need to be replaced by safe versions --------------
    Private Sub FixTokenListForNULLOpeations(ByVal tknList As List(Of Token))
        'Fix +- unary - token issue      
        FixTokensForUnaryType(tknList)

        ' Records each operator type present anywhere in the tree. ConvertOperatorToFunction skips
        ' any type that has no entry, so operators that are absent cost no tree walk.
        Dim dictOperatorUsageByType As Dictionary(Of Enums.enumOperator, Integer) = New Dictionary(Of Enums.enumOperator, Integer)
        '  Get the already used opration list in the token list
        BuildListOfUsedOperatorTypes(dictOperatorUsageByType, tknList)

        ' One pass per operator type, in this order: unary operators and not, then multiplicative,
        ' additive, concat and shifts, then comparisons and finally and, or, xor. The order
        ' decides which operators become function calls first, and therefore which calls end up as
        ' operands of later ones.
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_plus_unary)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_minus_unary)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_not)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_div)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_mul)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_mod)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_minus)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_plus)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_concat)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_ltlt)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_gtgt)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_lt)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_lte)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_gt)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_gte)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_eq)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_like)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_ne)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_and)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_or)
        ConvertOperatorToFunction(dictOperatorUsageByType, tknList, Enums.enumTokenType.operator_xor)
    End Sub
    ''' <summary>
    ''' Walks the whole tree depth-first and retypes plus and minus tokens that ParserUtil judges
    ''' unary in their sibling list. GetOpNULLHandlingFunction later maps these to OpPlusU and
    ''' OpMinusU instead of the binary functions.
    ''' </summary>
    Private Sub FixTokensForUnaryType(ByVal tknList As List(Of Token))
        For Each tkn As Token In tknList
            'Convert operator to unary type if need be
            If ParserUtil.IsUnaryOperator(tkn.tokentype) = False AndAlso ParserUtil.IsOperatorCanBeUnaryType(tkn.TokenType) Then
                If ParserUtil.IsTokenUnary(tknList, tkn) Then
                    If tkn.TokenType = Enums.enumTokenType.operator_minus Then
                        tkn.TokenType = Enums.enumTokenType.operator_minus_unary
                    ElseIf tkn.TokenType = Enums.enumTokenType.operator_plus Then
                        tkn.TokenType = Enums.enumTokenType.operator_plus_unary
                    End If
                End If
            End If
            FixTokensForUnaryType(tkn.ChildTokens)
        Next
    End Sub

    ''' <summary>
    ''' Recursively counts operator tokens by type across all levels. Callers here only test whether
    ''' a key is present; the counts themselves are not read.
    ''' </summary>
    Private Sub BuildListOfUsedOperatorTypes(ByVal dictOperatorUsageByType As Dictionary(Of Enums.enumOperator, Integer), ByVal tknList As List(Of Token))
        For Each tkn As Token In tknList
            If tkn.IsOperator Then
                If dictOperatorUsageByType.ContainsKey(tkn.TokenType) Then
                    Dim usageCount As Integer = dictOperatorUsageByType.Item(tkn.TokenType)
                    dictOperatorUsageByType.Item(tkn.TokenType) = usageCount + 1
                Else
                    dictOperatorUsageByType.Add(tkn.TokenType, 1)
                End If
            End If
            If tkn.ChildTokens.Count > 0 Then
                BuildListOfUsedOperatorTypes(dictOperatorUsageByType, tkn.ChildTokens)
            End If

        Next
    End Sub

    Private Sub ConvertOperatorToFunction(ByVal dictOpTypeUsage As Dictionary(Of Enums.enumOperator, Integer), ByVal tknList As List(Of Token), ByVal tknTypeToProcess As Enums.enumTokenType)
        ' The Nothing guard matters because the method recurses into every token's ChildTokens.
        ' The loop bound is taken once, and replacements keep the list length fixed by blanking
        ' operand slots instead of removing them.
        If dictOpTypeUsage.ContainsKey(tknTypeToProcess) AndAlso tknList IsNot Nothing Then
            Dim idxRightTkn As Integer
            Dim idxLeftTkn As Integer
            For idxOperatorTkn As Integer = 0 To tknList.Count - 1
                Dim tkn As Token = tknList.Item(idxOperatorTkn)
                ' Slots blanked by replacements in this pass or in earlier passes hold Nothing and
                ' are skipped.
                If tkn IsNot Nothing Then
                    Dim tokenRemoved As Boolean = False
                    If tkn.IsOperator Then
                        ' A None type would process every operator; the calls in this file always
                        ' pass one specific type.
                        If tknTypeToProcess = Enums.enumTokenType.None OrElse tkn.TokenType = tknTypeToProcess Then
                            Dim OpNulHndlingFunctionName As String = GetOpNULLHandlingFunction(tkn.TokenType, False)

                            ' Operators for which GetOpNULLHandlingFunction returns Nothing are
                            ' left as they are.
                            If OpNulHndlingFunctionName IsNot Nothing AndAlso OpNulHndlingFunctionName.Length > 0 Then
                                'Replace with function 
                                'Check if left or right token can be null
                                'IF yes then replace with new function call
                                Dim leftToken As Token = ParserUtil.GetOperatorLeftSideToken(tknList, idxOperatorTkn, idxLeftTkn)
                                ' idxLeftTkn and idxRightTkn, passed here, are the positions
                                ' InsertOperatorFunForNULLHandling later blanks in tknList.
                                Dim rightToken As Token = ParserUtil.GetOperatorRightSideToken(tknList, idxOperatorTkn, idxRightTkn)
                                Dim unaryFlag As Boolean = ParserUtil.IsUnaryOperator(tkn.TokenType)
                                If unaryFlag Then
                                    If rightToken Is Nothing Then
                                        Continue For
                                    End If
                                Else
                                    ' An operator that lacks a needed operand, such as a trailing
                                    ' minus, is skipped rather than wrapped.
                                    If leftToken Is Nothing OrElse rightToken Is Nothing Then
                                        Continue For
                                    End If
                                End If
                                Dim doReplace As Boolean
                                ' Because defaultFLag is True, doReplace comes out True for every
                                ' operator that has its operands, whatever IsTokenCanBeNULL
                                ' returns.
                                Dim defaultFLag As Boolean = True
                                If unaryFlag Then
                                    doReplace = (IsTokenCanBeNULL(rightToken) OrElse defaultFLag)
                                Else
                                    doReplace = (IsTokenCanBeNULL(leftToken) OrElse IsTokenCanBeNULL(rightToken) OrElse defaultFLag)
                                End If
                                If doReplace Then
                                    ' Only the vbnet target gets the rewrite. A returned token
                                    ' signals that the operator was turned into a function call.
                                    If Me.TargetLanguage = Enums.enumExpressionLanguage.vbnet Then
                                        Dim Opfun As Token = InsertOperatorFunForNULLHandling(OpNulHndlingFunctionName, tknList, leftToken, rightToken, tkn, idxOperatorTkn, idxLeftTkn, idxRightTkn)
                                        If Opfun IsNot Nothing Then
                                            tokenRemoved = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Stepping the index back makes the next iteration look at the same slot
                    ' again, which now holds the new function token.
                    If tokenRemoved Then
                        idxOperatorTkn = idxOperatorTkn - 1
                    End If
                    ' Recursion covers nested levels. After a replacement, it walks the new
                    ' function's open parenthesis and the cloned operands beneath it.
                    ConvertOperatorToFunction(dictOpTypeUsage, tkn.ChildTokens, tknTypeToProcess)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Debug dump of the tree. Each token gets its own line, indented by one tab per Level and then
    ''' a space, with its children listed right after it. For example, a Level 2 token with
    ''' RawString x prints as two tabs, a space and x. Nothing entries and their subtrees are
    ''' skipped.
    ''' </summary>
    Public Function PrintTokenList(ByVal tknList As List(Of Token), ByVal sb As StringBuilder) As StringBuilder
        If sb Is Nothing Then sb = New StringBuilder
        For Each tkn As Token In tknList
            If tkn IsNot Nothing Then
                Dim output As String = String.Empty.PadLeft(tkn.Level, Chr(9)) + " " + tkn.RawString
                sb.AppendLine(output)
                PrintTokenList(tkn.ChildTokens, sb)
            End If
        Next
        Return sb
    End Function
    '------------------------- Test NULL & goptimize --------------------------
    Private Function GetOpNULLHandlingFunction(ByVal opTokenType As Enums.enumTokenType, ByVal unaryFlag As Boolean) As String
        ' Maps an operator type to the name of its null-handling function. Binary plus and minus
        ' map to the U variants only when unaryFlag is set, while the dedicated unary types always
        ' do. Any other type yields Nothing, which callers treat as no replacement.
        Dim newfunName As String
        Select Case opTokenType
            Case Enums.enumTokenType.operator_not
                newfunName = "OpNotU"
            Case Enums.enumTokenType.operator_plus_unary
                newfunName = "OpPlusU"
            Case Enums.enumTokenType.operator_minus_unary
                newfunName = "OpMinusU"
            Case Enums.enumTokenType.operator_plus
                If unaryFlag Then
                    newfunName = "OpPlusU"
                Else
                    newfunName = "OpPlus"
                End If

            Case Enums.enumTokenType.operator_concat
                newfunName = "OpCat"
            Case Enums.enumTokenType.operator_minus
                If unaryFlag Then
                    newfunName = "OpMinusU"
                Else
                    newfunName = "OpMinus"
                End If
            Case Enums.enumTokenType.operator_div
                newfunName = "OpDiv"
            Case Enums.enumTokenType.operator_mul
                newfunName = "OpMul"
            Case Enums.enumTokenType.operator_and
                newfunName = "OpAnd"
            Case Enums.enumTokenType.operator_or
                newfunName = "OpOr"
            Case Enums.enumTokenType.operator_eq
                newfunName = "OpEq"
            Case Enums.enumTokenType.operator_ne
                newfunName = "OpNotEq"
            Case Enums.enumTokenType.operator_gt
                newfunName = "OpGt"
            Case Enums.enumTokenType.operator_gtgt
                newfunName = "OpRightShift"
            Case Enums.enumTokenType.operator_gte
                newfunName = "OpGtEq"
            Case Enums.enumTokenType.operator_lt
                newfunName = "OpLt"
            Case Enums.enumTokenType.operator_ltlt
                newfunName = "OpLeftShift"
            Case Enums.enumTokenType.operator_lte
                newfunName = "OpLtEq"
            Case Enums.enumTokenType.operator_mod
                newfunName = "OpMod"
            Case Enums.enumTokenType.operator_xor
                newfunName = "OpXOr"
            Case Enums.enumTokenType.operator_like
                newfunName = "OpLike"
            Case Else
                newfunName = Nothing
        End Select
        Return newfunName
    End Function

    Private Function InsertOperatorFunForNULLHandling(ByVal OpFunName As String, _
    ByVal tknList As List(Of Token), _
    ByVal leftToken As Token, _
    ByVal rightToken As Token, _
    ByVal opToken As Token, _
    ByVal idxOperatorTkn As Integer, _
    ByVal idxLeftTkn As Integer, _
    ByVal idxRightTkn As Integer) As Token
        ' Rewrites in place: the operator token itself becomes the function token, so its position
        ' in tknList does not move. For example, [a, /, b] at indexes 0, 1 and 2 becomes [Nothing,
        ' OpDiv, Nothing], and OpDiv holds an open parenthesis, a clone of a, a comma, a clone of
        ' b and a closing parenthesis.
        If opToken Is Nothing Then Return Nothing
        If String.IsNullOrEmpty(OpFunName) Then Return Nothing
        ' Unary status is checked again against the sibling list. When the operator is unary, the
        ' name is remapped so that plus or minus gets OpPlusU or OpMinusU.
        Dim unaryFlag As Boolean = ParserUtil.IsTokenUnary(tknList, opToken)
        If unaryFlag Then
            OpFunName = GetOpNULLHandlingFunction(opToken.TokenType, unaryFlag)
        End If
        'Check for parentheses
        Dim addLeft As Boolean
        ' A grouping-parenthesis operand needs its separate closing token moved as well, but only
        ' when closing parentheses are siblings. When the tokenizer nests them under the open
        ' parenthesis, there is no sibling to move.
        addLeft = Not unaryFlag AndAlso IsTokenScopeParenthesis(leftToken) AndAlso Not Me.Tokenizer.Options.MakeEndParenthesisChildOfOpenParenthesis

        Dim addRight As Boolean = IsTokenScopeParenthesis(rightToken) AndAlso Not Me.Tokenizer.Options.MakeEndParenthesisChildOfOpenParenthesis

        ' opFuntoken is the same object as opToken. ChangeSyntax renames it, and its old children
        ' are dropped before the argument list is built.
        Dim opFuntoken As Token = opToken
        opFuntoken.ChangeSyntax(opToken.RawString, OpFunName)
        opFuntoken.ChildTokens.Clear()
        'Create Final Function Token
        Dim tknFunFinal As Token = opFuntoken
        opFuntoken.TokenType = Enums.enumTokenType.value_function
        Dim tknOpen_Final As New Token(Enums.enumTokenType.open_parenthesis, "(", String.Empty, opFuntoken)
        ' Where the closing parenthesis goes follows the tokenizer option: under the new open
        ' parenthesis when end parentheses are children of open ones, otherwise under the function
        ' token after the open parenthesis.
        If Me.Tokenizer.Options.MakeEndParenthesisChildOfOpenParenthesis Then
            tknFunFinal = tknOpen_Final
        End If
        Dim tknClose_Final As New Token(Enums.enumTokenType.close_parenthesis, ")", String.Empty, tknFunFinal)

        ' The open parenthesis sits one level below the function, and operands are shifted by 2,
        ' so level-based output such as PrintTokenList nests them under the new call.
        tknOpen_Final.Level = opFuntoken.Level + 1
        tknClose_Final.Level = tknOpen_Final.Level

        '* clone both tokens
        Dim tknLeft_Clone_Final As Token = Nothing
        ' Operands are cloned, not moved, and reparented to the new open parenthesis. The
        ' originals are blanked out of tknList further down.
        If unaryFlag = False Then
            tknLeft_Clone_Final = leftToken.Clone()
            tknLeft_Clone_Final.ParentToken = tknOpen_Final
            tknLeft_Clone_Final.ShiftLevel(tknLeft_Clone_Final, 2, True)
        End If
        Dim tknRight_Clone_Final As Token = rightToken.Clone()
        tknRight_Clone_Final.ParentToken = tknOpen_Final
        tknRight_Clone_Final.ShiftLevel(tknRight_Clone_Final, 2, True)


        '* Add to appropriate new tokens Function token
        opFuntoken.ChildTokens.Add(tknOpen_Final)
        If unaryFlag = False Then
            tknOpen_Final.ChildTokens.Add(tknLeft_Clone_Final)
            If addLeft Then
                AddClosingParenthesisToken(tknList, tknOpen_Final, tknLeft_Clone_Final, idxLeftTkn)

            End If
            ' The comma takes the left operand's level, so both arguments sit at the same depth.
            Dim tknComa_Final As New Token(Enums.enumTokenType.comma, ",", String.Empty, tknOpen_Final)
            tknComa_Final.Level = tknLeft_Clone_Final.Level
            tknOpen_Final.ChildTokens.Add(tknComa_Final)
        End If
        tknOpen_Final.ChildTokens.Add(tknRight_Clone_Final)
        If addRight Then
            AddClosingParenthesisToken(tknList, tknOpen_Final, tknRight_Clone_Final, idxRightTkn)
        End If
        tknFunFinal.ChildTokens.Add(tknClose_Final)

        ' Blanking instead of removing keeps idxOperatorTkn valid for the caller's loop. The slot
        ' after a parenthesized operand held its moved closing parenthesis and is blanked too.
        If unaryFlag = False Then
            tknList.Item(idxLeftTkn) = Nothing
        End If
        tknList.Item(idxRightTkn) = Nothing
        If unaryFlag = False Then
            If addLeft Then
                tknList.Item(idxLeftTkn + 1) = Nothing
            End If
        End If
        If addRight Then
            tknList.Item(idxRightTkn + 1) = Nothing
        End If
        Return opFuntoken
    End Function
    '--------------------------------------------------------------
    Private Sub AddClosingParenthesisToken(ByVal tknList As List(Of Token), ByVal tknOpen As Token, ByVal tknPara As Token, ByVal idxTkn As Integer)
        ' Moves the closing parenthesis found right after a parenthesized operand under the new
        ' open parenthesis, giving it the operand clone's level and parent. It expects a token at
        ' idxTkn + 1; the caller blanks that old slot afterwards.
        tknList.Item(idxTkn + 1).Level = tknPara.Level
        tknList.Item(idxTkn + 1).ParentToken = tknPara.ParentToken
        tknOpen.ChildTokens.Add(tknList.Item(idxTkn + 1))
    End Sub
    '--------------------------------------------------------------
    Public Function IsTokenScopeParenthesis(ByVal tknPara As Token) As Boolean
        ' True only for a grouping parenthesis: an open parenthesis whose parent exists and is not
        ' a function, since a function's own parenthesis belongs to that call. An open parenthesis
        ' with no parent returns False.
        If tknPara.TokenType = Enums.enumTokenType.open_parenthesis AndAlso tknPara.ParentToken IsNot Nothing AndAlso Not tknPara.ParentToken.TokenType = Enums.enumTokenType.value_function Then
            Return True
        Else
            Return False
        End If
    End Function
    '------------------------------- IS Expression Language ------------------------------------------
    '-- replace concat with plus if string/literals--
    Private Sub FixTokenListForStringConcatOperator(ByVal tknList As List(Of Token))

        ' Looks only at root-level tokens. A concat becomes a plus when both sides are
        ' string-typed and neither can be null. A concat of two string literals qualifies; a
        ' string column next to a literal does not, because IsTokenCanBeNULL treats identifiers as
        ' nullable.
        For i As Integer = 0 To tknList.Count - 1
            ' With StopOnError set, the scan ends at the first recorded error and leaves later
            ' concats unchanged.
            If Options.StopOnError AndAlso Errors.Count > 0 Then Exit For
            If tknList.Item(i).TokenType = Enums.enumTokenType.operator_concat Then
                ' The index arguments are literals because only the returned tokens are needed
                ' here.
                Dim tknRightSide As Token = ParserUtil.GetOperatorRightSideToken(tknList, i, 0)
                Dim tknLeftSide As Token = ParserUtil.GetOperatorLeftSideToken(tknList, i, 0)
                If IsTokenTypeString(tknRightSide) AndAlso IsTokenCanBeNULL(tknRightSide) = False AndAlso IsTokenTypeString(tknLeftSide) AndAlso IsTokenCanBeNULL(tknLeftSide) = False Then
                    'Fix placeholders 
                    If Me.TargetLanguage = Enums.enumExpressionLanguage.isexpression Then
                        Dim oldSyntax As String = tknList.Item(i).RawString
                        ' The operator syntax is swapped while the token still has its concat
                        ' type. It is then retyped to plus, so later conversion treats it as an
                        ' ordinary operator.
                        Dim newSyntax As String = Identifiers.GetNewSyntax_Operator(tknList.Item(i), Me)
                        tknList.Item(i).ChangeSyntax(oldSyntax, newSyntax)
                    End If
                    tknList.Item(i).TokenType = Enums.enumTokenType.operator_plus
                End If

            End If
        Next

    End Sub
    ''' <summary>
    ''' Decides from the token alone whether it yields a string. Strings are string literals,
    ''' functions listed by IsFunctionTypeString, and identifiers or variables declared DT_WSTR or
    ''' DT_STR. A parenthesized group counts as string when none of its typed children is
    ''' non-string, so a group holding only operators returns True. Numbers and all other cases
    ''' return False.
    ''' </summary>
    Private Function IsTokenTypeString(ByVal tkn As Token) As Boolean
        'Check if value function and is a string function
        If tkn.TokenType = Enums.enumTokenType.value_function AndAlso IsFunctionTypeString(tkn.RawString) Then
            Return True
        Else
            If tkn.ChildTokens.Count = 0 Then
                If tkn.TokenType = Enums.enumTokenType.value_String Then
                    Return True
                ElseIf tkn.TokenType = Enums.enumTokenType.value_function Then
                    Return IsFunctionTypeString(tkn.RawString)
                ElseIf tkn.TokenType = Enums.enumTokenType.value_number Then
                    Return False
                ElseIf tkn.TokenType = Enums.enumTokenType.value_identifier Then
                    Return IsIdentifierTypeString(tkn.RawString)
                ElseIf tkn.TokenType = Enums.enumTokenType.value_variable Then
                    Return IsVariableTypeString(tkn.RawString)
                End If
            ElseIf tkn.TokenType = Enums.enumTokenType.open_parenthesis Then
                For Each chilkTkn As Token In tkn.ChildTokens
                    If chilkTkn IsNot Nothing AndAlso ParserUtil.IsTokenWithDataType(chilkTkn) AndAlso IsTokenTypeString(chilkTkn) = False Then
                        Return False
                    End If
                Next
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Case-insensitive lookup of the variable's declared type. The first matching name decides,
    ''' and an unknown name counts as not a string.
    ''' </summary>
    Public Function IsVariableTypeString(ByVal varName As String) As Boolean
        For Each varFld As ExpressionFieldInfo In InputVariables
            If varFld.Name.ToLower = varName.ToLower Then
                If varFld.ISDatatype = Enums.SSISDataType.DT_WSTR OrElse varFld.ISDatatype = Enums.SSISDataType.DT_STR Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' True when IsTokenTypeString judges both operands to be strings.
    ''' </summary>
    Private Function TokenConcatRequiresCasting(ByVal lefttoken As Token, ByVal righttoken As Token) As Boolean
        If IsTokenTypeString(lefttoken) AndAlso IsTokenTypeString(righttoken) Then
            Return True
        End If
        Return False
    End Function
    Public Function IsFunctionTypeString(ByVal fun As String) As Boolean
        ' Wrapping the name in pipes makes IndexOf match whole entries only, and ToUpper makes the
        ' test case-insensitive. For example, TRIM finds no entry even though RTRIM and LTRIM are
        ' listed.
        If "|REVERSE|CHOOSE|AES_DECRYPT|AES_ENCRYPT|CHR|CONCAT|DEC_BASE64|ENC_BASE64|RTRIM|LTRIM|TO_CHAR|UPPER|LOWER|SUBSTR|REPLACESTR|REPLACECHR|INITCAP|LPAD|RPAD|".IndexOf(String.Format("|{0}|", fun.ToUpper())) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function IsFunctionTypeBool(ByVal fun As String) As Boolean
        ' Uses the same whole-entry pipe lookup, for functions that return a boolean.
        If "|IS_DATE|ISNULL|IN|IS_NUMBER|IS_SPACES|".IndexOf(String.Format("|{0}|", fun.ToUpper())) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Applies the same string rule to input columns, matched by plain name only, with no component
    ''' prefix.
    ''' </summary>
    Public Function IsIdentifierTypeString(ByVal colName As String) As Boolean
        For Each inFld As ExpressionFieldInfo In Me.InputPorts
            If inFld.Name.ToLower = colName.ToLower Then
                If inFld.ISDatatype = Enums.SSISDataType.DT_WSTR OrElse inFld.ISDatatype = Enums.SSISDataType.DT_STR Then
                    Return True
                Else
                    Return False
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' String and number literals count as never null. So does a chr call whose converted text
    ''' starts with a quoted \x escape or matches the chr-with-digits pattern. Every other token,
    ''' identifiers and variables included, counts as possibly null. Checking a chr token runs its
    ''' full function conversion, which may raise conversion errors.
    ''' </summary>
    Public Function IsTokenCanBeNULL(ByVal tkn As Token) As Boolean
        If tkn.TokenType = Enums.enumTokenType.value_String OrElse tkn.TokenType = Enums.enumTokenType.value_number OrElse tkn.TokenType = Enums.enumTokenType.value_number Then
            Return False
        ElseIf tkn.TokenType = Enums.enumTokenType.value_function AndAlso tkn.RawString.ToLower = "chr" Then
            Dim tknSyntax As String = ConvertTokenSyntaxForFunction(tkn)
            If tknSyntax.ToLower.StartsWith("""\x") Then
                Return False
            ElseIf Regex.IsMatch(tknSyntax, "chr\s*(\s*\d+\s*)", RegexOptions.IgnoreCase) Then
                Return False
            End If
        End If
        Return True
    End Function
    '------------------------------- SharedFunctions ------------------------------
    Public Sub PerformIdentifierValidation()
        'Validate
        'Tokenized column
        For Each tkn As Token In tokenizer.TokensIdentifier.Values
            ' Checks every identifier, variable and connection the tokenizer collected against the
            ' matching input list, ignoring case. Each unknown name raises its own error, so one
            ' run can report several.
            If tkn IsNot Nothing Then
                Dim found As Boolean = False
                For Each portFld As ExpressionFieldInfo In Me.InputPorts
                    If portFld.Name.ToLower = tkn.RawString.ToLower Then
                        found = True : Exit For
                    End If
                Next
                If found = False Then
                    RaiseOnTokenConvertError("Invalid column or identifier [" & tkn.RawString & "]. Make sure column exists and it is selected in the input columns list.")
                End If
            End If
        Next

        For Each tkn As Token In tokenizer.TokensVariables.Values
            If tkn IsNot Nothing Then
                Dim found As Boolean = False
                For Each portFld As ExpressionFieldInfo In Me.InputVariables
                    ' Variables and connections also match on their normalized name, so either
                    ' spelling in the expression is accepted.
                    If portFld.Name.ToLower = tkn.RawString.ToLower OrElse portFld.NameNormalizedForISVariable.ToLower = tkn.RawString.ToLower Then
                        found = True : Exit For
                    End If
                Next
                If found = False Then
                    RaiseOnTokenConvertError("Invalid variable name [" & tkn.RawString & "]. Make sure variable exists in the current scope and spelled correctly.")
                End If
            End If
        Next

        For Each tkn As Token In tokenizer.TokensConnections.Values
            If tkn IsNot Nothing Then
                Dim found As Boolean = False
                For Each portFld As ExpressionFieldInfo In Me.InputConnections
                    If portFld.Name.ToLower = tkn.RawString.ToLower OrElse portFld.NameNormalizedForISVariable.ToLower = tkn.RawString.ToLower Then
                        found = True : Exit For
                    End If
                Next
                If found = False Then
                    RaiseOnTokenConvertError("Invalid connection name [" & tkn.RawString & "]. Make sure connection exists and its spelled correctly.")
                End If
            End If
        Next
    End Sub
    '-------------------------------------------------------------------------
    Public Shared Function ReplaceExpressionWithBufferIndex(ByVal compiledExpression As String, _
                                                            ByRef retColUsage As List(Of ExpressionFieldInfo), _
                                                            ByRef retVarUsage As List(Of ExpressionFieldInfo), _
                                                            ByRef retConnUsage As List(Of ExpressionFieldInfo), _
                                                            ByVal keepOldTestValues As Boolean, _
                                                            ByVal lngTarget As Enums.enumExpressionLanguage, _
                                                            ByVal testMode As Boolean, _
                                                            ByVal converter As PowerCenterToSSISConverter, _
                                                            ByVal pipelineCompInst As Object, _
                                                            ByVal dftExprFlag As Boolean) As String

        'Replace Column and Variable placeholders
        'If failed then throw exception
        Dim retExp As String = compiledExpression
        'Replace column names with Data Access methods.. GetData(idx);
        Dim colReg As MatchCollection = ParserUtil.FindAllColumnPlaceholders(retExp)
        ' Each match is a placeholder <<%name||id%>> as written by the GetTokenPlaceHolderFor
        ' methods, and the id picks the branch. Ids of 0 or more, -2 and -5 are columns, -3 is a
        ' connection, and any other value, such as -1 or -4, is a variable. pos numbers the
        ' columns resolved so far and serves as their buffer index in test mode.
        Dim pos As Integer

        'Backup Input usage -- Will post process test input data values
        Dim tempColumnInputUsage As Hashtable = Nothing
        Dim tempVarInputUsage As Hashtable = Nothing
        Dim tempConnInputUsage As Hashtable = Nothing

        ' Outside test mode the usage lists start fresh. In test mode the existing lists are
        ' cleared only after their test values are saved, so the values entered for each field
        ' survive the rebuild.
        If (testMode = False) Then
            retColUsage = New List(Of ExpressionFieldInfo)
            retVarUsage = New List(Of ExpressionFieldInfo)
            retConnUsage = New List(Of ExpressionFieldInfo)
        Else
            ' backup user test values Store into temp which will be used to post process the test value
            BackupTestValues(retColUsage, tempColumnInputUsage, keepOldTestValues)
            BackupTestValues(retVarUsage, tempVarInputUsage, keepOldTestValues)
            BackupTestValues(retConnUsage, tempConnInputUsage, keepOldTestValues)
        End If

        ' Keyed by lowercase placeholder text, so each distinct placeholder is resolved once.
        ' String.Replace already swaps all of its occurrences the first time.
        Dim dictionary As Hashtable = New Hashtable()

        ' len is the original length, and idxSeparator = current length - len shifts a match's
        ' original Index to its position in the edited text. For example, if an earlier
        ' 14-character placeholder became GetData(0), which is 10 characters, idxSeparator is -4.
        Dim len As Integer = retExp.Length
        Dim idxSeparator As Integer = 0

        For Each matchStr As Match In colReg
            idxSeparator = retExp.Length - len

            ' get normalized col 
            ' column name with part1.part2
            Dim rawPlaceHolder As String() = matchStr.Groups(1).Value.Replace("||", vbCr).Split(Chr(13))
            Dim colName As String = rawPlaceHolder(0)
            Dim lineageID As Integer
            '----------------------------------------------------
            Integer.TryParse(rawPlaceHolder(1).Replace("#", String.Empty), lineageID)

            Dim part1CompName As String = String.Empty
            Dim part2ColName As String = String.Empty
            Dim placeHolderTextNormalized As String = matchStr.Groups(1).Value.ToLower
            'Avoid duplicated entries 
            If Not dictionary.ContainsKey(placeHolderTextNormalized) Then
                dictionary.Add(placeHolderTextNormalized, lineageID)
                'brand new placeholder
                If lineageID >= 0 OrElse lineageID = -2 OrElse lineageID = -5 Then

                    ParserUtil.SplitQualifiedColumnName(colName, part1CompName, part2ColName)

                    Dim foundcolInfo As ExpressionFieldInfo = Nothing
                    Dim columnFound As Boolean
                    Dim bufferIdx As Integer
                    ' Test mode uses the running pos. At run time, a positive lineage ID is mapped
                    ' to the real input buffer index by calling FindInputBufferIndexByLineageID
                    ' through reflection on pipelineCompInst, so that object must expose this
                    ' public method.
                    If testMode Then
                        bufferIdx = pos
                    ElseIf lineageID > 0 Then
                        bufferIdx = CType(pipelineCompInst.GetType.InvokeMember("FindInputBufferIndexByLineageID", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.InvokeMethod, Nothing, pipelineCompInst, New Object() {lineageID}), Integer)
                        'if buffer index is invalid then throw exception
                        If bufferIdx < 0 Then
                            Throw New Exception(String.Format("Column {0} [LineageID {1}] Not found in Input Buffer", colName, lineageID))
                        End If
                    End If

                    If Not converter.InputPorts Is Nothing Then
                        foundcolInfo = converter.FindColumnInfo(lineageID, part1CompName, part2ColName, converter.InputPorts)
                    End If

                    columnFound = False
                    ' A column missing from InputPorts is accepted only when its id is 0, which
                    ' GetTokenPlaceHolderForColumn writes for names it could not resolve. The
                    ' placeholder is then replaced by the bare name, and pos does not advance. Any
                    ' other miss is an error in test mode or an exception at run time, and the
                    ' method returns an empty string.
                    If foundcolInfo Is Nothing Then
                        If lineageID = 0 Then
                            columnFound = True
                        End If
                        If columnFound = True Then
                            GoTo IgnorePrefixValidation
                        Else
                            Dim msg As String

                            msg = "Invalid column name or identifier [" & colName & "]. Make sure [" & _
                            colName & "] is part of your input or its spelled correctly."
                            If testMode Then
                                converter.RaiseOnTokenConvertError(msg)
                            Else
                                Throw New Exception(msg)
                            End If
                            Return String.Empty
                        End If
                    End If
                    ' Marked as used and recorded, so the caller's column usage list reflects this
                    ' expression.
                    foundcolInfo.IsUsed = True
                    retColUsage.Add(foundcolInfo)
IgnorePrefixValidation:
                    'Perform replacement in final compiled expression
                    If columnFound Then
                        retExp = retExp.Replace(matchStr.Value, colName)
                    Else
                        ' Variable columns become bracketed [__name] references, or a
                        ' DictionaryEntry built with Me for the by-reference -5 form. Ordinary
                        ' columns become buffer accessors whose form depends on the target
                        ' language.
                        If foundcolInfo.IsVariableColumn Then
                            If lineageID = -5 Then
                                retExp = retExp.Replace(matchStr.Value, "New DictionaryEntry(Me,""__" & foundcolInfo.NameWithoutInvalidChars & """)")
                            Else
                                retExp = retExp.Replace(matchStr.Value, "[__" & foundcolInfo.NameWithoutInvalidChars & "]")
                            End If
                        Else
                            If lngTarget = Enums.enumExpressionLanguage.csharp Then
                                retExp = retExp.Replace(matchStr.Value, "buffer[" & bufferIdx & "]")
                            Else
                                retExp = retExp.Replace(matchStr.Value, "GetData(" & bufferIdx & ")")
                            End If

                        End If
                        ' Only resolved columns advance pos, so indexes follow the order in which
                        ' distinct columns first appear.
                        pos = pos + 1
                    End If

                ElseIf lineageID = -3 Then
                    ' Connections go through ScanInfoFieldUsage with an exact, case-sensitive name
                    ' match. The returned field is marked as a connection and referenced as
                    ' [__conn__name].
                    Dim connFld As ExpressionFieldInfo = Nothing
                    Dim ret As Boolean

                    ret = ScanInfoFieldUsage(True, testMode, retConnUsage, colName, lineageID, converter, connFld)
                    If Not ret Then
                        Return String.Empty
                    End If
                    If connFld IsNot Nothing Then
                        connFld.IsConnection = True
                    End If
                    retExp = retExp.Replace(matchStr.Value, "[__conn__" & connFld.NameWithoutInvalidChars & "]")
                Else
                    'process variables
                    Dim varFld As ExpressionFieldInfo = Nothing
                    Dim ret As Boolean
                    ' Variables resolve through ScanInfoFieldUsage. A failure already reported or
                    ' thrown there ends this method with an empty string.
                    ret = ScanInfoFieldUsage(False, testMode, retVarUsage, colName, lineageID, converter, varFld)
                    If Not ret Then
                        Return String.Empty
                    End If

                    ' In test mode or for data-flow expressions, variables become [__name]
                    ' references with :: and $ removed, while the -4 string form puts the quoted
                    ' name in place of this single occurrence. At run time they become
                    ' ReadVariable calls with the normalized name.
                    If testMode OrElse dftExprFlag Then
                        If lineageID = -4 Then
                            ' Strings.Replace with a start position returns only the text from
                            ' that position onward, so the prefix before the match is glued back
                            ' on. For example, a match at original index 5 with idxSeparator -4
                            ' keeps the first character and replaces one occurrence starting at
                            ' position 2.
                            retExp = retExp.Substring(0, matchStr.Index + idxSeparator) & Replace(retExp, matchStr.Value, String.Concat("""", colName, """"), matchStr.Index + idxSeparator + 1, 1)
                        Else
                            retExp = retExp.Replace(matchStr.Value, "[__" & varFld.NameNormalizedForISVariable.Replace("::", String.Empty).Replace("$", "") & "]")
                        End If
                    Else  'if not Test mode then process runtime execute statement

                        retExp = retExp.Replace(matchStr.Value, "ReadVariable(""" & varFld.NameNormalizedForISVariable & """)")
                    End If
                End If

            ElseIf lineageID = -4 AndAlso (testMode OrElse dftExprFlag) Then
                ' A repeated -4 placeholder still needs its own single occurrence quoted.
                retExp = retExp.Substring(0, matchStr.Index + idxSeparator) & Replace(retExp, matchStr.Value, String.Concat("""", colName, """"), matchStr.Index + idxSeparator + 1, 1)
            End If 'placeholder duplicacy check
        Next ''Column loop

        ' Test values saved earlier are written back onto fields with the same lowercase name and
        ' lineage ID, including fields that were newly added during the rebuild.
        If testMode Then
            ' restore test input values , so that the user values are not lost
            RestoreTestValues(retColUsage, tempColumnInputUsage, keepOldTestValues)
            RestoreTestValues(retVarUsage, tempVarInputUsage, keepOldTestValues)
            RestoreTestValues(retConnUsage, tempConnInputUsage, keepOldTestValues)
        End If
        Return retExp
    End Function
    '----------------------------------
    Private Shared Function ScanInfoFieldUsage(ByVal scanForConn As Boolean, ByVal testMode As Boolean, ByVal retUsage As List(Of ExpressionFieldInfo), _
                                               ByVal objName As String, ByVal objID As Integer, _
        ByVal converter As PowerCenterToSSISConverter, ByRef retInfo As ExpressionFieldInfo) As Boolean
        ' Resolves a variable or connection name against the converter's list and adds the result
        ' to retUsage. With an empty list, any name is accepted and a new DT_STR field is created
        ' for it. With a non-empty list, an unknown name is an error in test mode or an exception
        ' otherwise, and False tells the caller to stop.
        Dim arrParams As List(Of ExpressionFieldInfo)
        Dim objectTypeName As String
        If scanForConn Then
            arrParams = converter.InputConnections
            objectTypeName = "connection"
        Else
            arrParams = converter.InputVariables
            objectTypeName = "variable"
        End If
        retInfo = Nothing
        If arrParams IsNot Nothing AndAlso arrParams.Count > 0 Then
            If arrParams IsNot Nothing Then
                If scanForConn Then
                    retInfo = converter.FindConnectionInfo(objName, arrParams)
                Else
                    retInfo = converter.FindVariableInfo(objName, arrParams)
                End If
            End If
            'if object info not found then throw exception Else it will allow the user to use it
            If retInfo Is Nothing Then
                Dim msg As String
                msg = String.Format("Invalid {0} name [{1}]. Make sure {0} [{1}] exists and spelled correctly [{0} names are Case-Sensitive].", _
                                    objectTypeName, objName)
                If testMode Then
                    converter.RaiseOnTokenConvertError(msg)
                Else
                    Throw New Exception(msg)
                End If
                Return False
            End If
            retInfo.IsUsed = True
            retUsage.Add(retInfo)
        Else  'testing scenario
            retInfo = New ExpressionFieldInfo(objName, objID, Enums.SSISDataType.DT_STR, 1000, 0, 0, String.Empty)
            retInfo.IsUsed = True
            retUsage.Add(retInfo)
        End If
        Return True
    End Function
    '------------------------Helper ---------------------------------------------
    Private Shared Sub BackupTestValues(ByRef retInputUsage As List(Of ExpressionFieldInfo), ByRef tempInputUsage As Hashtable, ByVal keepOldTestValues As Boolean)
        ' Saves test values only when keepOldTestValues is set, then empties the list in place, or
        ' creates it when it is Nothing. Without the flag, tempInputUsage stays Nothing and
        ' RestoreTestValues does not read it.
        If keepOldTestValues Then
            tempInputUsage = New Hashtable
        End If
        If retInputUsage Is Nothing Then
            retInputUsage = New List(Of ExpressionFieldInfo)
        Else
            If keepOldTestValues Then
                CopyTestValues(retInputUsage, tempInputUsage)
            End If
            retInputUsage.Clear()
        End If
    End Sub

    Private Shared Function GetTestValBackupKey(ByVal inused As ExpressionFieldInfo) As String
        ' The key is the lowercase name followed by the lineage ID; for example, Amount with id 7
        ' gives amount7.
        Return inused.Name.ToLower & inused.LineageID
    End Function
    Private Shared Sub RestoreTestValues(ByRef retInputUsage As List(Of ExpressionFieldInfo), ByRef tempInputUsage As Hashtable, ByVal keepOldTestValues As Boolean)
        ' Only entries whose key was saved get their value back; other fields keep their own
        ' TestValue.
        If keepOldTestValues Then
            Dim inUsed As ExpressionFieldInfo
            For Each inUsed In retInputUsage
                If inUsed IsNot Nothing Then
                    If tempInputUsage.ContainsKey(GetTestValBackupKey(inUsed)) = True Then
                        inUsed.TestValue = tempInputUsage.Item(GetTestValBackupKey(inUsed))
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The first field seen for a key wins. Later fields with the same name and id are skipped
    ''' instead of making Hashtable.Add throw.
    ''' </summary>
    Private Shared Sub CopyTestValues(ByVal listUsed As List(Of ExpressionFieldInfo), ByVal targetList As Hashtable)
        For Each inUsed As ExpressionFieldInfo In listUsed
            If inUsed IsNot Nothing Then
                Dim usrTestValKey As String = GetTestValBackupKey(inUsed)
                If Not targetList.ContainsKey(usrTestValKey) Then
                    targetList.Add(GetTestValBackupKey(inUsed), inUsed.TestValue)
                End If
            End If
        Next
    End Sub
    Public Function GetTokenPlaceHolderForConnection(ByVal name As String) As String
        ' All placeholders share the form <<%name||id%>>. Connections use -3, variables -1,
        ' variables read as strings -4 and variable columns by reference -5, and
        ' ReplaceExpressionWithBufferIndex branches on these ids.
        Return String.Format("<<%{0}||{1}%>>", name, -3)
    End Function
    Public Function GetTokenPlaceHolderForVariable(ByVal name As String) As String
        Return String.Format("<<%{0}||{1}%>>", name, -1)
    End Function
    '----------------------------------
    Public Function GetTokenPlaceHolderForVariableAsString(ByVal name As String) As String
        Return String.Format("<<%{0}||{1}%>>", name, -4)
    End Function
    '----------------------------------
    Public Function GetTokenPlaceHolderForVariableColumnByRef(ByVal name As String) As String
        Return String.Format("<<%{0}||{1}%>>", name, -5)
    End Function
    '-----------------------------------------------------------------------------
    Public Function GetTokenPlaceHolderForColumn(ByVal part1CompName As String, ByVal part2ColName As String) As String
        ' Columns carry #id, where id is the lineage ID from InputPorts, -2 for a variable column,
        ' or 0 when the name is not found. An id of 0 later makes the placeholder resolve to the
        ' bare name.
        Dim lineageId As Integer = GetColumnLineageID(part1CompName, part2ColName)
        Return String.Format("<<%{0}||#{1}%>>", ParserUtil.MakeQualifiedColumnName(part1CompName, part2ColName), lineageId)
    End Function


    ''' <summary>
    ''' Exact, case-sensitive match on Name; the first match wins.
    ''' </summary>
    Private Function FindConnectionInfo(ByVal connName As String, ByVal list As List(Of ExpressionFieldInfo)) As ExpressionFieldInfo
        Dim connInfo As ExpressionFieldInfo = Nothing
        For Each varFld As ExpressionFieldInfo In list
            If varFld.Name = connName Then
                connInfo = varFld
                Exit For
            End If
        Next
        Return connInfo
    End Function

    ''' <summary>
    ''' Returns the first entry whose Name equals varName exactly, or whose normalized name equals
    ''' the normalized form of varName. Both comparisons are case-sensitive.
    ''' </summary>
    Private Function FindVariableInfo(ByVal varName As String, ByVal list As List(Of ExpressionFieldInfo)) As ExpressionFieldInfo
        Dim varInfo As ExpressionFieldInfo = Nothing
        Dim normalizeVarName As String = ExpressionFieldInfo.GetNormalizedISVarName(varName)
        For Each varFld As ExpressionFieldInfo In list
            If varFld.Name = varName Then
                varInfo = varFld : Exit For
            End If
            If varFld.NameNormalizedForISVariable = normalizeVarName Then
                varInfo = varFld : Exit For
            End If
        Next
        Return varInfo
    End Function

    Private Function FindColumnInfo(ByVal lineageID As Integer, ByVal part1CompName As String, ByVal part2ColName As String, ByVal list As List(Of ExpressionFieldInfo)) As ExpressionFieldInfo

        ' A positive lineage ID is tried first. Otherwise, or when nothing matches, the column
        ' name is compared without case, and a component prefix, if given, must also match
        ' SourceComponent. Without a prefix, the first column with that name wins.
        If lineageID > 0 Then 'search by lineage first
            Dim foundColFld As ExpressionFieldInfo = list.Find(Function(x) x.LineageID = lineageID)
            If foundColFld IsNot Nothing AndAlso foundColFld.LineageID > 0 Then
                Return foundColFld
            End If
        End If

        'lineagId not found then now back to use part1 + part2
        Dim compNameSpecified As Boolean
        If Not String.IsNullOrEmpty(part1CompName) Then
            compNameSpecified = True
        End If
        For Each colFld As ExpressionFieldInfo In list
            If colFld.Name.ToLower = part2ColName.ToLower Then
                If compNameSpecified Then
                    If colFld.SourceComponent.ToLower = part1CompName.ToLower Then
                        Return colFld
                    End If
                Else
                    'We will use just the column name (part2ColName) to return the column information
                    Return colFld
                End If

            End If
        Next
        Return Nothing
    End Function

    '-----------------------------------------------------------------------------
    Public Function GetColumnLineageID(ByVal part1CompName As String, ByVal part2ColName As String) As Integer
        ' Searches by name only, passing 0 so the lineage lookup is skipped.
        Dim foundColInfo As ExpressionFieldInfo = FindColumnInfo(0, part1CompName, part2ColName, Me.InputPorts)
        If foundColInfo IsNot Nothing Then
            If foundColInfo.IsVariableColumn Then
                Return -2
            Else
                Return foundColInfo.LineageID
            End If
        End If
        Return 0
    End Function
    '-----------------------------------------------------------------------------
    Public Function GetCurrentPortInfo(ByRef dtName As String, ByRef dtLength As Integer, ByRef dtPrec As Integer, ByRef dtScale As Integer, ByRef dtCodePage As Integer) As Boolean
        ' Reports the current field's type to the helper converters. Length and precision both
        ' come from Precision, and the code page is a fixed value. Returns False when no field is
        ' set.
        If Me.CurrentExpressionPort IsNot Nothing Then
            dtName = Me.CurrentExpressionPort.ISDatatype.ToString
            dtLength = CurrentExpressionPort.Precision
            dtPrec = Me.CurrentExpressionPort.Precision
            dtScale = Me.CurrentExpressionPort.Scale
            dtCodePage = 1252
            Return True
        Else
            Return False
        End If
    End Function
    '----------------------------------
    Public Function GetIdentifierInfo(ByVal sIdentifier As String, ByRef dtName As String, ByRef dtLength As Integer, ByRef dtPrec As Integer, ByRef dtScale As Integer, ByRef dtCodePage As Integer) As Boolean
        ' Lowercased and trimmed once, so the loop compares against lowercase port names. Unlike
        ' GetCurrentPortInfo, the type name comes from ISDatatypeStr.
        sIdentifier = sIdentifier.ToLower().Trim
        For Each inField As ExpressionFieldInfo In Me.InputPorts
            If inField.Name.ToLower = sIdentifier Then
                dtName = inField.ISDatatypeStr
                dtLength = inField.Precision
                dtPrec = inField.Precision
                dtScale = inField.Scale
                dtCodePage = 1252
                Return True
            End If
        Next
        Return False
    End Function

    '----------------------------------
    Public Function GetCastExp(ByVal fld As ZENMEFEN.ExpressionEngine.ExpressionFieldInfo) As String
        ' Returns a format string for ConvertSyntax, which puts the converted expression into {0}.
        ' Only the isexpression target builds one, from the field's data type, precision and
        ' scale. Any other target reports an error and gets an empty string.
        If fld Is Nothing Then
            RaiseOnTokenConvertError("Outside cast failed. Expression field not set")
        End If
        Dim dataType As String = fld.DatatypeStr
        If TargetLanguage = Enums.enumExpressionLanguage.isexpression Then
            'UseMappings 
            Return ParserUtil.GetISTypeCastExpression(dataType, fld.precision, fld.scale)
        Else
            RaiseOnTokenConvertError("Outside cast failed. Language not supported or this feature is not implemented yet.")
            Return String.Empty
        End If
    End Function

    Friend Function ConvertTokenSyntax(ByVal tkn As Token) As String
        ' Once StopOnError is set and an error is recorded, every further token yields the
        ' >>>>>>FAILED marker instead of converted text.
        If Options.StopOnError AndAlso Errors.Count > 0 Then Return ">>>>>>FAILED"

        ' The Converted flag makes each token convert only once. A token reached a second time
        ' returns its current RawString.
        If tkn.Converted = True Then
            Return tkn.RawString
        End If
        tkn.Converted = True
        If tkn.TokenType = Enums.enumTokenType.value_function Then
            Return ConvertTokenSyntaxForFunction(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.value_variable Then
            Return ConvertTokenSyntaxForVariables(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.value_connection Then
            Return ConvertTokenSyntaxForConnection(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.value_identifier Then
            Return ConvertTokenSyntaxForIdentifier(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.value_string Then
            Return ConvertTokenSyntaxForStringLiteral(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.open_parenthesis Then
            ' An open parenthesis emits its own children, so its whole subtree is converted here
            ' rather than by the caller's loop.
            Return "(" + ConvertTokenListSyntax(tkn.ChildTokens)
        ElseIf tkn.TokenType = Enums.enumTokenType.close_parenthesis Then
            ' When closing parentheses are children of open ones, they contribute no text here.
            If Me.Tokenizer.Options.MakeEndParenthesisChildOfOpenParenthesis Then
                Return String.Empty
            End If
            Return ")"
        ElseIf tkn.TokenType = Enums.enumTokenType.operator_concat Then
            Return ConvertTokenSyntaxForStringConcat(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.whitespace Then
            Return ConvertTokenSyntaxForWhiteSpace(tkn)
        ElseIf tkn.TokenType = Enums.enumTokenType.comment Then
            Return ConvertTokenSyntaxForComment(tkn)
        ElseIf ParserUtil.IsTokenOperator(tkn) Then
            Return ConvertTokenSyntaxForOperator(tkn)
        Else
            Return tkn.RawString
        End If
    End Function
    '------------------------------------------------------------------------
    ''' <summary>
    ''' Returns converted argument syntax for the given argument list. Each directly child token of 
    ''' the function  is treated as an argument and evaluated.
    ''' </summary>        
    Private Function ConvertArgumentSyntax(ByVal argTokenToScan As List(Of Token)) As ArrayList
        ' Each direct child token of the function represent an argument. A comma separated argument is considered a multi-token argument.
        ' String "part1" as substr("part1with_part2", 1, 5) consists three arguments
        '1 "part1with_part2" 2 1 3 5

        'Following case verified (CHOOSE(contries, 'US', 'USA','US'))
        Dim argTokenList As New List(Of Token)
        ' Tokens between commas are gathered and converted together, and each comma is kept as its
        ' own entry. For example, the arguments of round(x, 2) give the converted x, then ',',
        ' then the converted 2. SplitAgrs later undoes this by splitting on the ',' entries.
        Dim argMemberList As New ArrayList
        If (argTokenToScan IsNot Nothing) Then
            For Each argTkn As Token In argTokenToScan
                If (argTkn IsNot Nothing) Then
                    ' With StopOnError set, the partial list is returned as soon as an error
                    ' exists.
                    If Options.StopOnError AndAlso Errors.Count > 0 Then Return argMemberList

                    If argTkn.TokenType = Enums.enumTokenType.comma Then
                        argMemberList.Add(ConvertTokenListSyntax(argTokenList))
                        argMemberList.Add(ConvertTokenSyntax(argTkn))
                        argTokenList.Clear()
                    Else
                        argTokenList.Add(argTkn)
                    End If
                End If
            Next
            ' The tokens after the last comma form the final argument. An empty argument list
            ' still adds one empty string; only a Nothing list returns no entries.
            argMemberList.Add(ConvertTokenListSyntax(argTokenList))
        End If
        Return argMemberList
    End Function
    '----------------------------------------------------------
    Private Function CombineFunctionAndArgs(ByVal tknFun As Token, ByVal convertedArgSyntax As ArrayList) As String
        ' Dispatches on the lowercase source name. IsFunctionSupportedByISLang also supplies the
        ' target name, so ceil becomes CEILING for isexpression, and it marks unknown names as
        ' unsupported. For other targets every name counts as supported and is kept as written.
        Dim funNameCheck As String = tknFun.RawString.ToLower
        Dim targetName As String = tknFun.RawString
        Dim unsupported As Boolean = IsFunctionSupportedByISLang(tknFun.RawString, targetName) = False
        Select Case funNameCheck

            ' iif and tryeval need custom runtime functions, so both set the converter flag and
            ' the token's flag before delegating.
            Case "iif" : CustomFunctionPatternFound = True : tknFun.CustomFunctionNeededFlag = True : Return SpecialFunctions.GetNewSyntax_IIF(tknFun, convertedArgSyntax, Me)
            Case "tryeval" : CustomFunctionPatternFound = True : tknFun.CustomFunctionNeededFlag = True : Return SpecialFunctions.GetNewSyntax_TryEval(tknFun, convertedArgSyntax, Me)

            Case "chr" : Return CharacterFunctions.GetNewSyntax_CHR(tknFun, convertedArgSyntax, Me)
            Case "concat" : Return CharacterFunctions.GetNewSyntax_CONCAT(tknFun, convertedArgSyntax, Me)
            Case "ltrim", "rtrim" : Return CharacterFunctions.GetNewSyntax_LTRIM_RTRIM(tknFun, convertedArgSyntax, Me)
            Case "replacestr", "replacechar" : Return CharacterFunctions.GetNewSyntax_REPLACESTR(tknFun, convertedArgSyntax, Me)
            Case "is_spaces", "isspaces" : Return CharacterFunctions.GetNewSyntax_IS_SPACES(tknFun, convertedArgSyntax, Me)
            Case "to_char", "tochar" : Return CharacterFunctions.GetNewSyntax_TO_CHAR(tknFun, convertedArgSyntax, Me)
            Case "is_date", "isdate" : Return CharacterFunctions.GetNewSyntax_IS_DATE(tknFun, convertedArgSyntax, Me)
            Case "to_date", "todate" : Return CharacterFunctions.GetNewSyntax_TO_DATE(tknFun, convertedArgSyntax, Me)
            Case "get_date_part", "datepart", "getdatepart" : Return CharacterFunctions.GetNewSyntax_GET_DATE_PART(tknFun, convertedArgSyntax, Me)
            Case "last_date", "last_day", "lastday" : Return CharacterFunctions.GetNewSyntax_LAST_DAY(tknFun, convertedArgSyntax, Me)
            ' These cases fix the output name but still pass the unsupported flag. Under
            ' isexpression, a name missing from the compatibility hash, such as error or mod,
            ' therefore still raises the not-supported error.
            Case "datediff", "date_diff" : Return GetNewSyntax_Generic(tknFun, "DATEDIFF", convertedArgSyntax, unsupported)
            Case "isnull" : Return GetNewSyntax_Generic(tknFun, targetName, convertedArgSyntax, unsupported)
            Case "error" : Return GetNewSyntax_Generic(tknFun, "[ERROR]", convertedArgSyntax, unsupported)
            Case "mod" : Return GetNewSyntax_Generic(tknFun, "[MOD]", convertedArgSyntax, unsupported)
            Case "in", "find" : Return GetNewSyntax_Generic(tknFun, "[In]", convertedArgSyntax, unsupported)

            ' Aggregates go to GetNewSyntax_AGGR_FUN, which adds the ___aggrfun___ marker as a
            ' first argument.
            Case "sum", "count", "avg", "min", "max", "first", "last", "median", "percentile", "stddev", "variance"

                Return GetNewSyntax_AGGR_FUN(tknFun, targetName, convertedArgSyntax, Me, unsupported)
            Case Else : Return GetNewSyntax_Generic(tknFun, targetName, convertedArgSyntax, unsupported)
        End Select
    End Function
    '---aggrgation functions---
    Public Function GetNewSyntax_AGGR_FUN(ByVal tknFun As Token, ByVal newName As String, ByVal convertedArgSyntax As ArrayList, ByVal caller As PowerCenterToSSISConverter, ByVal throwUnSupportedError As Boolean) As String
        ' Also edits the token tree. An internal ___aggrfun___ identifier and a comma are inserted
        ' at the front of the function's first child token, so token-based output carries the same
        ' extra argument as the returned text.
        Dim splitArgsList As ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 1)
        Dim aggrFunToken As Token = tknFun.ChildTokens.Item(0)

        Dim aggrTkn As New Token(Enums.enumTokenType.value_identifier, "___aggrfun___", String.Empty, aggrFunToken)
        Dim commaToken As Token = New Token(Enums.enumTokenType.comma, ",", String.Empty, aggrFunToken)
        aggrTkn.InternalToken = True
        commaToken.InternalToken = True
        aggrFunToken.ChildTokens.Insert(0, commaToken)
        aggrFunToken.ChildTokens.Insert(0, aggrTkn)

        Dim aggr_arg1_exp As String = String.Empty
        Dim aggr_arg2_exp As String = String.Empty

        If caller.TargetLanguage = Enums.enumExpressionLanguage.vbnet OrElse caller.TargetLanguage = Enums.enumExpressionLanguage.csharp Then

            ' For vbnet and csharp, every argument text is checked, with spaces and line breaks
            ' removed, for sum(, avg(, min(, max( or count(. Any hit is reported as an unsupported
            ' nested aggregate.
            For Each exp As String In convertedArgSyntax
                exp = exp.ToLower.Replace(" ", String.Empty).Replace(vbCrLf, String.Empty)
                If exp.Contains("sum(") OrElse exp.Contains("avg(") OrElse exp.Contains("min(") OrElse exp.Contains("max(") OrElse exp.Contains("count(") Then
                    RaiseOnTokenConvertError("Nested aggregation function not supported.")
                End If

            Next

            aggr_arg1_exp = CType(splitArgsList.Item(0), String)

            'Recognize if the agg1 is count and it is * then replace with 1
            If newName.ToUpper = "COUNT" Then
                'correcting for count(*,...) function
                If aggr_arg1_exp.Replace(" ", String.Empty).Trim = "*" OrElse aggr_arg1_exp.Replace(" ", String.Empty).Trim = "*)" OrElse aggr_arg1_exp.Replace(" ", String.Empty).Trim = "*," Then
                    ' count(*) becomes a count of 1. The text argument is rewritten, and the first
                    ' * operator token among the first child's children becomes a number token 1,
                    ' so the tree agrees with the text.
                    aggr_arg1_exp = aggr_arg1_exp.Replace("*", "1")
                    For Each arg1Tkn As Token In aggrFunToken.ChildTokens
                        If arg1Tkn.TokenType = Enums.enumTokenType.operator_mul Then
                            arg1Tkn.ChangeSyntax("*", "1")
                            arg1Tkn.TokenType = Enums.enumTokenType.value_number
                            Exit For
                        End If
                    Next
                End If
            End If

            ' A second argument is kept, and any arguments after the second are dropped. For
            ' example, sum(amt) written in lowercase, targeting vbnet, returns
            ' sum(___aggrfun___,amt).
            If splitArgsList.Count = 2 Then
                aggr_arg2_exp = CType(splitArgsList.Item(1), String)
                Return String.Format(newName & "({0},{1},{2})", "___aggrfun___", aggr_arg1_exp, aggr_arg2_exp)
            Else
                Return String.Format(newName & "({0},{1})", "___aggrfun___", aggr_arg1_exp)
            End If
        Else

            Return String.Format(newName & "({0},{1})", "___aggrfun___", aggr_arg1_exp)

        End If
    End Function


    '-------------------------------------------- Function Compatibility --------------------------------------------
#Region " Function Compatibility Hashtable : IS to FW "
    ''' <summary>
    ''' Maps a lowercase source function name to its name in the isexpression target.
    ''' InitSSISExpFunctionHash builds it on first use.
    ''' </summary>
    Private hashValidFun As Hashtable
    Private Sub AddEntryToFunHash(ByVal fOld As String)
        ' The one-argument form maps a name to its own uppercase, so abs maps to ABS.
        Me.AddEntryToFunHash(fOld, fOld.ToUpper)
    End Sub
    Private Sub AddEntryToFunHash(ByVal fOld As String, ByVal fNew As String)
        ' Hashtable.Add throws on a duplicate key, so each source name can be listed only once.
        hashValidFun.Add(fOld.ToLower(), fNew)
    End Sub
    Private Sub InitSSISExpFunctionHash()
        ' Filled once per converter instance. Names not listed here are reported as unsupported
        ' for isexpression.
        If hashValidFun Is Nothing Then
            hashValidFun = New Hashtable
            '-------------------------- String Function -------------------------
            AddEntryToFunHash("ascii", "CODEPOINT")
            Me.AddEntryToFunHash("chr")
            Me.AddEntryToFunHash("concat")
            Me.AddEntryToFunHash("length")
            Me.AddEntryToFunHash("lower")
            Me.AddEntryToFunHash("ltrim")
            Me.AddEntryToFunHash("replacestr")
            Me.AddEntryToFunHash("rtrim")
            Me.AddEntryToFunHash("upper")

            Me.AddEntryToFunHash("to_char")
            Me.AddEntryToFunHash("tochar")
            Me.AddEntryToFunHash("is_spaces")

            Me.AddEntryToFunHash("isnull")
            '------------------------- Math Functions ---------------------------
            Me.AddEntryToFunHash("abs") 'Returns the absolute value of a numeric value. 
            Me.AddEntryToFunHash("ceil", "CEILING")
            Me.AddEntryToFunHash("exp")
            Me.AddEntryToFunHash("floor")
            Me.AddEntryToFunHash("ln")
            Me.AddEntryToFunHash("power")
            Me.AddEntryToFunHash("sign")
            Me.AddEntryToFunHash("sqrt")


            Me.AddEntryToFunHash("iif")
            Me.AddEntryToFunHash("get_date_part", "datepart")
            Me.AddEntryToFunHash("getdatepart", "get_date_part")
            Me.AddEntryToFunHash("last_day", "last_date") '(date, rpt)
        End If
    End Sub

    Private Function IsFunctionSupportedByISLang(ByVal funName As String, ByRef ssisName As String) As Boolean
        ' ssisName defaults to the name as written, which non-isexpression targets keep. For
        ' example, CEIL under isexpression is lowercased to ceil and yields CEILING.
        ssisName = funName
        funName = funName.ToLower
        If TargetLanguage <> Enums.enumExpressionLanguage.isexpression Then
            Return True
        End If
        InitSSISExpFunctionHash()
        If hashValidFun.ContainsKey(funName) = True Then
            ssisName = hashValidFun.Item(funName)
            Return True
        Else
            Return False
        End If
    End Function
#End Region
    '-----------------------------------------------------
    ''' <summary>
    ''' Wraps the function around the converted args
    ''' Checks if function is not supported.
    ''' </summary>        
    Friend Function GetNewSyntax_Generic_ArgMisMatch(ByVal tknFun As Token, ByVal funNameInSSIS As String, _
                                                     ByVal convertedArgSyntax As ArrayList, _
                                                     ByVal throwUnSupportedAlert As Boolean, _
                                                     ByVal expected As Integer, ByVal totalArgs As Integer) As String
        ' Builds an argument-count message only when the alert flag is set, then produces the call
        ' in the same way as GetNewSyntax_Generic.
        Dim err As String = String.Empty
        If throwUnSupportedAlert Then
            err = String.Format("Function [{0}] is expecting {1} arguments in SSIS but {2} arguments passed.", funNameInSSIS, expected, totalArgs)
        End If
        Return GetNewSyntax_Generic(tknFun, funNameInSSIS, convertedArgSyntax, throwUnSupportedAlert, err)

    End Function
    '--------------------------------------------------------------------------------

    ''' <summary>
    ''' Wraps the function around the converted args
    ''' Checks if function is not supported.
    ''' </summary>        
    Friend Function GetNewSyntax_Generic(ByVal tknFun As Token, ByVal funNameInSSIS As String, ByVal convertedArgSyntax As ArrayList, ByVal throwUnSupportedAlert As Boolean) As String
        Dim err As String = String.Empty
        If throwUnSupportedAlert AndAlso Me.TargetLanguage = Enums.enumExpressionLanguage.isexpression Then
            err = String.Format("Function [{0}] is not supported by SSIS Expression engine.", tknFun.RawString)
        End If
        Return GetNewSyntax_Generic(tknFun, funNameInSSIS, convertedArgSyntax, throwUnSupportedAlert, err)
    End Function
    Friend Function GetNewSyntax_Generic(ByVal tknFun As Token, ByVal funNameInSSIS As String, ByVal convertedArgSyntax As ArrayList, ByVal throwUnSupportedAlert As Boolean, ByVal errMsg As String) As String
        ' Raises the error but still returns the converted call, so conversion continues and the
        ' text stays available alongside the error. Arguments, commas included, are concatenated
        ' in order and passed with the target name to ParserUtil.GetFunctionNameAndArgs.
        If throwUnSupportedAlert Then
            RaiseOnTokenConvertError(errMsg)
        End If
        Dim convertedSB As New System.Text.StringBuilder

        For Each argTkn As String In convertedArgSyntax
            convertedSB.Append(argTkn)
        Next
        Return ParserUtil.GetFunctionNameAndArgs(funNameInSSIS, convertedSB.ToString)
    End Function
    '-----------------------------------------------
    Friend Function SplitAgrs(ByVal tknFun As Token, ByVal convertedArgsTokens As ArrayList, ByVal exactArgCnt As Integer) As ArrayList

        ' Reverses the comma entries made by ConvertArgumentSyntax by joining consecutive
        ' non-comma entries into one argument. For example, x, ',', 2 gives x and 2, and an empty
        ' input gives one empty argument.
        Dim returnList As New ArrayList()
        'convertedArgsTokens has comma separated arg tokens. Split them
        'further and return the arg list.
        Dim argTkn As String = String.Empty
        For Each convTkn As String In convertedArgsTokens
            If convTkn = "," Then
                returnList.Add(argTkn)
                argTkn = String.Empty
            Else
                argTkn = argTkn & convTkn
            End If
        Next
        returnList.Add(argTkn)
        Return returnList
    End Function
    '-----------------------------------------------------
    ''' <summary>
    ''' Convert expression syntax
    ''' </summary>        

    Public Function GetNewSyntax_Functions(ByVal tkn As Token, ByVal caller As PowerCenterToSSISConverter) As String
        ' ERROR, IN and MOD get their names bracketed on the token itself.
        Dim newFunName As String = "[" & tkn.RawString & "]"
        Dim funNameCheck As String = tkn.RawString.ToUpper
        If funNameCheck = "ERROR" OrElse funNameCheck = "IN" OrElse funNameCheck = "MOD" Then
            tkn.ChangeSyntax(tkn.RawString, newFunName)
        End If
        ' :LKP. calls are rewritten into LookupData calls with an extra leading connection
        ' argument, before their arguments are converted.
        If tkn.RawString.ToUpper.StartsWith(":LKP.") Then
            ProcessLKPConstruct(tkn)
        End If

        Dim tknConvertedArgSyntax As New ArrayList()

        ' Arguments are the children of the first open-parenthesis child. A function without one
        ' gets Nothing, which ConvertArgumentSyntax turns into an empty list.
        Dim tknArgList As List(Of Token) = GetFunctionArgumentTokens(tkn)

        'Process startign with top-level tokens
        tknConvertedArgSyntax = ConvertArgumentSyntax(tknArgList)
        Return CombineFunctionAndArgs(tkn, tknConvertedArgSyntax)
    End Function
    '-----------------------------------------------
    Public Function InsertToken(ByVal insertAt As Integer, ByVal tknType As Enums.enumTokenType, ByVal tokenText As String, ByVal qouteChar As String, ByVal parentToken As Token, ByVal tokenCollection As List(Of Token)) As Token
        ' A negative insertAt appends the token. The new token is also passed to the tokenizer's
        ' AddTokenToIdentifierList.
        Dim tkn As New Token(tknType, tokenText, CType(qouteChar, Char), parentToken)
        If insertAt < 0 Then
            insertAt = tokenCollection.Count
        End If
        tokenCollection.Insert(insertAt, tkn)
        Tokenizer.AddTokenToIdentifierList(tkn)
        Return tkn
    End Function
    '-----------------------------------------------
    Private Sub ProcessLKPConstruct(ByVal tknLKPFun As Token)
        'change syntax fro lookup->lookupdata
        Dim newSyntax As String = "LookupData"
        ' For example, :LKP.lkp_cust(id) gets @@[conn], a comma and then id inside its first
        ' child, where conn is the cache connection name ParserUtil derives from the data-flow
        ' name and lkp_cust. The first child must exist.
        Dim oldSyntax As String = "LookupData"
        tknLKPFun.ChangeSyntax(oldSyntax, newSyntax)
        'change Token inside function
        Dim lkpConName As String = GetCacheConnectionNameFromLookupToken(tknLKPFun.RawStringOriginal)
        InsertToken(0, Enums.enumTokenType.value_connection, "@@[" & lkpConName & "]", String.Empty, tknLKPFun.ChildTokens.Item(0), tknLKPFun.ChildTokens.Item(0).ChildTokens)

        Me.InsertToken(1, Enums.enumTokenType.comma, ",", String.Empty, tknLKPFun.ChildTokens.Item(0), tknLKPFun.ChildTokens.Item(0).ChildTokens)
    End Sub


    Private Function GetCacheConnectionNameFromLookupToken(ByVal displayTknText As String) As String
        ' Drops the 5-character :LKP. prefix from the original token text.
        Dim lookupName As String = displayTknText.Remove(0, 5)
        Return ParserUtil.GetCacheConnectionName(Me.Options.DataFlowName, lookupName)
    End Function
    '----------------------------------------------------------------------------
    Public Function GetFunctionArgumentTokens(ByVal tknFun As Token) As List(Of Token)
        ' Returns the live child list, so edits made to it change the tree.
        For Each tkn As Token In tknFun.ChildTokens
            If tkn IsNot Nothing AndAlso tkn.TokenType = Enums.enumTokenType.open_parenthesis Then
                Return tkn.ChildTokens
            End If
        Next
        Return Nothing
    End Function
    '----------------------------------------------------------------------------
    Private Function ConvertTokenSyntaxForFunction(ByVal tknFun As Token) As String
        ' Each ConvertTokenSyntaxFor wrapper hands its token type to a helper module. The wrappers
        ' pass this converter so the helper can read options, languages and input lists and raise
        ' errors.
        Return GetNewSyntax_Functions(tknFun, Me)
    End Function
    Private Function ConvertTokenSyntaxForIdentifier(ByVal tknFun As Token) As String
        Return Identifiers.GetNewSyntax_Identifier(tknFun, Me)
    End Function
    Private Function ConvertTokenSyntaxForStringLiteral(ByVal tkn As Token) As String
        Return Identifiers.GetNewSyntax_StringLiterals(tkn, Me)
    End Function
    Private Function ConvertTokenSyntaxForStringConcat(ByVal tkn As Token) As String
        Return Identifiers.GetNewSyntax_StringConcat(tkn, Me)
    End Function
    Private Function ConvertTokenSyntaxForOperator(ByVal tkn As Token) As String
        Return Identifiers.GetNewSyntax_Operator(tkn, Me)
    End Function
    Private Function ConvertTokenSyntaxForWhiteSpace(ByVal tkn As Token) As String
        Return Identifiers.GetNewSyntax_WhiteSpace(tkn, Me)
    End Function
    Private Function ConvertTokenSyntaxForComment(ByVal tkn As Token) As String
        Return Identifiers.GetNewSyntax_Comment(tkn, Me)
    End Function
    Private Function ConvertTokenSyntaxForConnection(ByVal tknFun As Token) As String
        Return Identifiers.GetNewSyntax_Connection(tknFun, Me)
    End Function

    Private Function ConvertTokenSyntaxForVariables(ByVal tknFun As Token) As String
        Return Identifiers.GetNewSyntax_Variables(tknFun, Me)
    End Function

    Private Function ConvertTokenListSyntax(ByVal tknList As List(Of Token)) As String
        ' Concatenates the converted text of each non-Nothing token in order.
        ' BeforeTokenSyntaxConvert fires before each token so handlers can inspect it first, and
        ' Nothing slots left by operator rewriting are skipped.
        If Options.StopOnError AndAlso Errors.Count > 0 Then Return ">>>>>>FAILED"

        Dim str As New StringBuilder()
        For Each t As Token In tknList
            If t IsNot Nothing Then
                Dim tknArg As New TokenSyntaxConvertEventArgs(t)
                RaiseEvent BeforeTokenSyntaxConvert(Me, tknArg)
                Dim expTokens As String = ConvertTokenSyntax(t)
                str.Append(expTokens)
            End If
        Next
        Return str.ToString()
    End Function


#Region "----- ISyntaxConverter Access functions -----"

    Public Sub RaiseOnTokenConvertError(ByVal e As TokenConvertAlertEventArgs) Implements ISyntaxConverter.RaiseOnTokenConvertError
        ' Errors is filled before the event fires, so handlers already see the new count.
        Errors.Add(e.ErrorMessage)
        RaiseEvent OnTokenConvertError(Me, e)
    End Sub

    Public Sub RaiseOnTokenConvertError(ByVal err As String)
        RaiseOnTokenConvertError(New TokenConvertAlertEventArgs(err, String.Empty, String.Empty))
    End Sub

    Public Sub RaiseOnTokenConvertInfo(ByVal info As String)
        RaiseOnTokenConvertInfo(New TokenConvertAlertEventArgs(info, String.Empty, String.Empty))
    End Sub

    Public Sub RaiseOnTokenConvertInfo(ByVal e As TokenConvertAlertEventArgs) Implements ISyntaxConverter.RaiseOnTokenConvertInfo
        ' Info messages are only raised as events and are not recorded, so they never make
        ' TestConvertSyntax fail.
        RaiseEvent OnTokenConvertInfo(Me, e)
    End Sub

    Public Sub RaiseOnTokenConvertWarning(ByVal e As TokenConvertAlertEventArgs) Implements ISyntaxConverter.RaiseOnTokenConvertWarning
        ' Warnings are recorded too, and they make TestConvertSyntax report failure just as errors
        ' do.
        Warnings.Add(e.ErrorMessage)
        RaiseEvent OnTokenConvertWarning(Me, e)
    End Sub

    Public Sub RaiseOnTokenConvertWarning(ByVal warning As String)
        RaiseOnTokenConvertWarning(New TokenConvertAlertEventArgs(warning, String.Empty, String.Empty))
    End Sub

    Public Sub RaiseBeforeTokenSyntaxConvert(ByVal e As TokenSyntaxConvertEventArgs) Implements ISyntaxConverter.RaiseBeforeTokenSyntaxConvert
        ' Lets helpers that hold an ISyntaxConverter raise these events, which Visual Basic allows
        ' only from inside the declaring class.
        RaiseEvent BeforeTokenSyntaxConvert(Me, e)
    End Sub

    Public Sub RaiseBeforeTokenCompileSyntaxConvert(ByVal e As TokenSyntaxConvertEventArgs) Implements ISyntaxConverter.RaiseBeforeTokenCompileSyntaxConvert
        RaiseEvent BeforeTokenCompileSyntaxConvert(Me, e)
    End Sub


#End Region
End Class
