Imports System.Text

''' <summary>
''' Splits an expression into a token tree. A function token holds its "(" token, and a "(" token
''' holds what stands between it and its ")" (the ")" too while
''' Options.MakeEndParenthesisChildOfOpenParenthesis is set). Operators stay flat in their list;
''' the converter applies precedence. Columns, variables, connections and functions met on the way
''' are also kept by name in the Tokens* dictionaries.
''' </summary>
Public Class Tokenizer

    Public Event OnTokenSplit(ByVal sender As Object, ByVal e As TokenSplitEventArg)

    Public Property SourceLanguage As Enums.enumExpressionLanguage
    Public Property Expression As String
    Public Options As New ParserOptions
    Public Property Errors As New List(Of String)
    Public Property Tokens As New List(Of Token)
    Public Property TokensVariables As New Dictionary(Of String, Token)
    Public Property TokensFunctions As New Dictionary(Of String, Token)
    Public Property TokensIdentifier As New Dictionary(Of String, Token)
    Public Property TokensConnections As New Dictionary(Of String, Token)

    ''' <summary>
    ''' Words that are values or keywords rather than column names.
    ''' </summary>
    Private Shared ReadOnly _keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "true", "false", "null", "nothing", "sysdate", "workflowstarttime", "sessstarttime",
        "dd_update", "dd_insert", "dd_reject", "dd_delete", "proc_result", "succeeded", "failed",
        "typeof", "is", "isnot", "new", "me"}

    Private _text As String
    Private _pos As Integer
    Private _openStack As Stack(Of Token)
    Private _currentList As List(Of Token)
    Private _currentParent As Token
    Private _pendingFunction As Token

    Public Sub New(ByVal expression As String, ByVal lang As Enums.enumExpressionLanguage)
        Me.Expression = expression
        Me.SourceLanguage = lang
    End Sub

    ''' <summary>
    ''' New lists rather than cleared ones: a converted port keeps the dictionaries of its own run.
    ''' </summary>
    Public Sub Reset()
        Errors = New List(Of String)
        Tokens = New List(Of Token)
        TokensVariables = New Dictionary(Of String, Token)
        TokensFunctions = New Dictionary(Of String, Token)
        TokensIdentifier = New Dictionary(Of String, Token)
        TokensConnections = New Dictionary(Of String, Token)
    End Sub

    Public Sub GenerateTokens(ByVal expression As String)
        Me.Expression = expression
        _text = If(expression, String.Empty)
        _pos = 0
        _openStack = New Stack(Of Token)
        _currentList = Tokens
        _currentParent = Nothing
        _pendingFunction = Nothing
        Dim isVB As Boolean = (SourceLanguage = Enums.enumExpressionLanguage.VBNet)

        Do While _pos < _text.Length
            Dim start As Integer = _pos
            Dim c As Char = _text(_pos)
            If Char.IsWhiteSpace(c) Then
                Do While _pos < _text.Length AndAlso Char.IsWhiteSpace(_text(_pos))
                    _pos += 1
                Loop
                AddToken(Enums.enumTokenType.whitespace, _text.Substring(start, _pos - start), start)
            ElseIf (isVB AndAlso c = "'"c) OrElse (Not isVB AndAlso (IsAt("--") OrElse IsAt("//"))) Then
                ' A comment runs to the end of its line, line break included.
                Do While _pos < _text.Length AndAlso _text(_pos) <> vbCr AndAlso _text(_pos) <> vbLf
                    _pos += 1
                Loop
                If IsAt(vbCrLf) Then
                    _pos += 2
                ElseIf _pos < _text.Length Then
                    _pos += 1
                End If
                AddToken(Enums.enumTokenType.comment, _text.Substring(start, _pos - start), start)
            ElseIf c = """"c OrElse c = "'"c Then
                ReadString(c)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(PeekChar(1))) Then
                ReadNumber()
            ElseIf IsAt("@@[") Then
                Dim name As String = ReadBracketed(start + 2)
                If name IsNot Nothing Then AddToken(Enums.enumTokenType.value_connection, "@@[" & name & "]", start)
            ElseIf IsAt("@[") Then
                Dim name As String = ReadBracketed(start + 1)
                If name IsNot Nothing Then AddToken(Enums.enumTokenType.value_variable, name, start)
            ElseIf c = "$"c Then
                Do While _pos < _text.Length AndAlso _text(_pos) = "$"c
                    _pos += 1
                Loop
                ReadWordChars()
                AddToken(Enums.enumTokenType.value_variable, _text.Substring(start, _pos - start), start)
            ElseIf c = "["c Then
                Dim name As String = ReadBracketed(start)
                If name IsNot Nothing Then ReadIdentifierRest(name, start, isVB)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse (c = ":"c AndAlso Char.IsLetter(PeekChar(1))) Then
                _pos += 1
                ReadWordChars()
                ReadWord(_text.Substring(start, _pos - start), start, isVB)
            ElseIf c = "("c Then
                _pos += 1
                Dim open As Token = AddToken(Enums.enumTokenType.open_parenthesis, "(", start)
                _openStack.Push(open)
                _currentList = open.ChildTokens
                _currentParent = open
            ElseIf c = ")"c Then
                _pos += 1
                CloseParenthesis(start)
            ElseIf c = ","c Then
                _pos += 1
                AddToken(Enums.enumTokenType.comma, ",", start)
            ElseIf c = "."c Then
                _pos += 1
                AddToken(Enums.enumTokenType.dot, ".", start)
            Else
                Dim opType As Enums.enumTokenType = ReadOperator()
                If opType = Enums.enumTokenType.none Then
                    _pos += 1
                    ReportError(String.Format("Invalid character [{0}] at position {1}.", c, start), start)
                Else
                    AddToken(opType, _text.Substring(start, _pos - start), start)
                End If
            End If
        Loop

        If _openStack.Count > 0 Then
            ReportError(String.Format("Missing closing parenthesis ')' for '(' in [{0}].", _text.Trim), _text.Length)
        End If
    End Sub

    ''' <summary>
    ''' Registers a column, variable, connection or function token by its lower-case name, once.
    ''' </summary>
    Public Sub AddTokenToIdentifierList(ByVal tkn As Token)
        If tkn Is Nothing OrElse String.IsNullOrEmpty(tkn.RawString) Then Return
        Dim dict As Dictionary(Of String, Token)
        Select Case tkn.TokenType
            Case Enums.enumTokenType.value_identifier
                If _keywords.Contains(tkn.RawString) Then Return
                dict = TokensIdentifier
            Case Enums.enumTokenType.value_variable
                dict = TokensVariables
            Case Enums.enumTokenType.value_connection
                dict = TokensConnections
            Case Enums.enumTokenType.value_function
                dict = TokensFunctions
            Case Else
                Return
        End Select
        Dim key As String = tkn.RawString.ToLower
        If Not dict.ContainsKey(key) Then dict.Add(key, tkn)
    End Sub

    ''' <summary>
    ''' Joins the token tree depth first: the display text (RawString) and the compiled text
    ''' (RawStringCompiled). Empty slots left by the converter are skipped.
    ''' </summary>
    Public Sub GetExpressionsFromToken(Optional ByRef displayExpression As String = Nothing, Optional ByRef compiledExpression As String = Nothing)
        Dim sbDisplay As New StringBuilder
        Dim sbCompiled As New StringBuilder
        AppendTokenText(Tokens, sbDisplay, sbCompiled)
        displayExpression = sbDisplay.ToString
        compiledExpression = sbCompiled.ToString
    End Sub

    Private Sub AppendTokenText(ByVal list As List(Of Token), ByVal sbDisplay As StringBuilder, ByVal sbCompiled As StringBuilder)
        For Each tkn As Token In list
            If tkn Is Nothing Then Continue For
            sbDisplay.Append(tkn.RawString)
            sbCompiled.Append(tkn.RawStringCompiled)
            AppendTokenText(tkn.ChildTokens, sbDisplay, sbCompiled)
        Next
    End Sub

#Region "Reading"

    Private Function IsAt(ByVal s As String) As Boolean
        Return String.CompareOrdinal(_text, _pos, s, 0, s.Length) = 0
    End Function

    Private Function PeekChar(ByVal offset As Integer) As Char
        If _pos + offset < _text.Length Then Return _text(_pos + offset)
        Return ChrW(0)
    End Function

    Private Sub ReadWordChars()
        Do While _pos < _text.Length AndAlso (Char.IsLetterOrDigit(_text(_pos)) OrElse _text(_pos) = "_"c OrElse _text(_pos) = ":"c _
                                             OrElse (_text(_pos) = "."c AndAlso (Char.IsLetter(PeekChar(1)) OrElse PeekChar(1) = "_"c)))
            _pos += 1
        Loop
    End Sub

    ''' <summary>
    ''' A quote doubled inside the literal stands for one quote; the token holds the text between
    ''' the quotes and the quote character.
    ''' </summary>
    Private Sub ReadString(ByVal quote As Char)
        Dim start As Integer = _pos
        Dim sb As New StringBuilder
        _pos += 1
        Do
            If _pos >= _text.Length Then
                ReportError(String.Format("String literal starting at position {0} is not closed by [{1}].", start, quote), start)
                Return
            End If
            If _text(_pos) = quote Then
                If PeekChar(1) = quote Then
                    sb.Append(quote)
                    _pos += 2
                Else
                    _pos += 1
                    Exit Do
                End If
            Else
                sb.Append(_text(_pos))
                _pos += 1
            End If
        Loop
        AddToken(Enums.enumTokenType.value_string, sb.ToString, start, quote)
    End Sub

    Private Sub ReadNumber()
        Dim start As Integer = _pos
        Do While _pos < _text.Length AndAlso Char.IsDigit(_text(_pos))
            _pos += 1
        Loop
        If _pos < _text.Length AndAlso _text(_pos) = "."c AndAlso Char.IsDigit(PeekChar(1)) Then
            _pos += 1
            Do While _pos < _text.Length AndAlso Char.IsDigit(_text(_pos))
                _pos += 1
            Loop
        End If
        If _pos < _text.Length AndAlso (_text(_pos) = "e"c OrElse _text(_pos) = "E"c) Then
            Dim expLen As Integer = 1
            If PeekChar(1) = "+"c OrElse PeekChar(1) = "-"c Then expLen = 2
            If Char.IsDigit(PeekChar(expLen)) Then
                _pos += expLen
                Do While _pos < _text.Length AndAlso Char.IsDigit(_text(_pos))
                    _pos += 1
                Loop
            End If
        End If
        AddToken(Enums.enumTokenType.value_number, _text.Substring(start, _pos - start), start)
    End Sub

    ''' <summary>
    ''' Reads "[name]" whose "[" is at openPos and returns the name, or Nothing after reporting an
    ''' unclosed bracket.
    ''' </summary>
    Private Function ReadBracketed(ByVal openPos As Integer) As String
        Dim closePos As Integer = _text.IndexOf("]"c, openPos + 1)
        If closePos < 0 Then
            _pos = _text.Length
            ReportError(String.Format("Missing closing bracket ']' for '[' at position {0}.", openPos), openPos)
            Return Nothing
        End If
        _pos = closePos + 1
        Return _text.Substring(openPos + 1, closePos - openPos - 1)
    End Function

    ''' <summary>
    ''' After a bracketed name, ".[col]" or ".col" makes it a qualified column name.
    ''' </summary>
    Private Sub ReadIdentifierRest(ByVal name As String, ByVal start As Integer, ByVal isVB As Boolean)
        If Not isVB AndAlso PeekChar(0) = "."c AndAlso (PeekChar(1) = "["c OrElse Char.IsLetter(PeekChar(1)) OrElse PeekChar(1) = "_"c) Then
            _pos += 1
            Dim colName As String
            If PeekChar(0) = "["c Then
                colName = ReadBracketed(_pos)
                If colName Is Nothing Then Return
            Else
                Dim colStart As Integer = _pos
                ReadWordChars()
                colName = _text.Substring(colStart, _pos - colStart)
            End If
            name = ParserUtil.MakeQualifiedColumnName(name, colName)
        End If
        If NextNonWhiteSpaceChar() = "("c Then
            AddFunctionToken(name, start)
        Else
            AddToken(Enums.enumTokenType.value_identifier, name, start)
        End If
    End Sub

    Private Sub ReadWord(ByVal word As String, ByVal start As Integer, ByVal isVB As Boolean)
        Dim isCall As Boolean = (NextNonWhiteSpaceChar() = "("c)
        Select Case word.ToLower
            Case "and", "andalso"
                AddToken(Enums.enumTokenType.operator_and, word, start)
            Case "or", "orelse"
                AddToken(Enums.enumTokenType.operator_or, word, start)
            Case "not"
                AddToken(Enums.enumTokenType.operator_not, word, start)
            Case "xor"
                AddToken(Enums.enumTokenType.operator_xor, word, start)
            Case "like"
                AddToken(Enums.enumTokenType.operator_like, word, start)
            Case "mod"
                If isCall AndAlso Not isVB Then
                    AddFunctionToken(word, start)
                Else
                    AddToken(Enums.enumTokenType.operator_mod, word, start)
                End If
            Case Else
                If isCall Then
                    AddFunctionToken(word, start)
                ElseIf Not isVB AndAlso word.IndexOf("."c) > 0 AndAlso Not word.StartsWith(":") Then
                    Dim dotPos As Integer = word.LastIndexOf("."c)
                    AddToken(Enums.enumTokenType.value_identifier, ParserUtil.MakeQualifiedColumnName(word.Substring(0, dotPos), word.Substring(dotPos + 1)), start)
                Else
                    AddToken(Enums.enumTokenType.value_identifier, word, start)
                End If
        End Select
    End Sub

    Private Function NextNonWhiteSpaceChar() As Char
        Dim i As Integer = _pos
        Do While i < _text.Length AndAlso Char.IsWhiteSpace(_text(i))
            i += 1
        Loop
        If i < _text.Length Then Return _text(i)
        Return ChrW(0)
    End Function

    Private Function ReadOperator() As Enums.enumTokenType
        Dim ops As String() = {"||", "&&", "<>", "!=", "^=", "==", ">=", "<=", ">>", "<<", "&", "!", "=", ">", "<", "+", "-", "*", "/", "%"}
        Dim types As Enums.enumTokenType() = {Enums.enumTokenType.operator_concat, Enums.enumTokenType.operator_and, Enums.enumTokenType.operator_ne, Enums.enumTokenType.operator_ne,
            Enums.enumTokenType.operator_ne, Enums.enumTokenType.operator_eq, Enums.enumTokenType.operator_gte, Enums.enumTokenType.operator_lte, Enums.enumTokenType.operator_gtgt,
            Enums.enumTokenType.operator_ltlt, Enums.enumTokenType.operator_concat, Enums.enumTokenType.operator_not, Enums.enumTokenType.operator_eq, Enums.enumTokenType.operator_gt,
            Enums.enumTokenType.operator_lt, Enums.enumTokenType.operator_plus, Enums.enumTokenType.operator_minus, Enums.enumTokenType.operator_mul, Enums.enumTokenType.operator_div,
            Enums.enumTokenType.operator_mod}
        For i As Integer = 0 To ops.Length - 1
            If IsAt(ops(i)) Then
                _pos += ops(i).Length
                Return types(i)
            End If
        Next
        Return Enums.enumTokenType.none
    End Function

#End Region

#Region "Tree"

    Private Function AddToken(ByVal type As Enums.enumTokenType, ByVal text As String, ByVal start As Integer, Optional ByVal quote As Char = Nothing) As Token
        Dim list As List(Of Token) = _currentList
        Dim parent As Token = _currentParent
        ' Whitespace and the "(" after a function name belong to the function token.
        If _pendingFunction IsNot Nothing Then
            If type = Enums.enumTokenType.whitespace OrElse type = Enums.enumTokenType.open_parenthesis Then
                list = _pendingFunction.ChildTokens
                parent = _pendingFunction
            End If
            If type <> Enums.enumTokenType.whitespace Then _pendingFunction = Nothing
        End If
        Dim tkn As New Token(type, text, quote, parent)
        list.Add(tkn)
        AddTokenToIdentifierList(tkn)
        RaiseEvent OnTokenSplit(Me, New TokenSplitEventArg(tkn, start))
        Return tkn
    End Function

    Private Sub AddFunctionToken(ByVal name As String, ByVal start As Integer)
        _pendingFunction = AddToken(Enums.enumTokenType.value_function, name, start)
    End Sub

    Private Sub CloseParenthesis(ByVal start As Integer)
        If _openStack.Count = 0 Then
            ReportError(String.Format("Unexpected ')' at position {0}: no '(' to close.", start), start)
            Return
        End If
        Dim open As Token = _openStack.Pop
        ' The list that holds the "(", or the function token that owns it, is current again.
        Dim owner As Token = open
        If open.ParentToken IsNot Nothing AndAlso open.ParentToken.TokenType = Enums.enumTokenType.value_function Then
            owner = open.ParentToken
        End If
        Dim closeParent As Token = If(Options.MakeEndParenthesisChildOfOpenParenthesis, open, open.ParentToken)
        Dim close As New Token(Enums.enumTokenType.close_parenthesis, ")", Nothing, closeParent)
        If closeParent Is Nothing Then
            Tokens.Add(close)
        Else
            closeParent.ChildTokens.Add(close)
        End If
        RaiseEvent OnTokenSplit(Me, New TokenSplitEventArg(close, start))
        _currentParent = owner.ParentToken
        _currentList = If(owner.ParentToken Is Nothing, Tokens, owner.ParentToken.ChildTokens)
        _pendingFunction = Nothing
    End Sub

    ''' <summary>
    ''' Throws a ParserException while Options.ThrowExceptionOnParseError is set (the first error
    ''' ends the run); otherwise the message is collected in Errors and reading goes on.
    ''' </summary>
    Private Sub ReportError(ByVal message As String, ByVal position As Integer)
        If Options.ThrowExceptionOnParseError Then
            _pos = _text.Length
            Throw New ParserException(message, _text, position)
        End If
        Errors.Add(message)
    End Sub

#End Region

End Class
