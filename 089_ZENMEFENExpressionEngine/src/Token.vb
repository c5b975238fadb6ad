''' <summary>
''' Represents a single element in the expression being built (such as a constant or operator)
''' </summary>
Public Class Token

    Public TokenType As Enums.enumTokenType
    Public ChildTokens As New List(Of Token)
    ''' <summary>
    ''' Character that opened and will close a string token. The constructor takes it as given and
    ''' Clone copies it.
    ''' </summary>
    Public QuoteChar As Char ''#change : 091909 - char of character that defines the start/end of string
    ''' <summary>
    ''' Nesting depth. The constructor sets it to the parent's Level plus one, so a token with no
    ''' parent starts at 0. ShiftLevel can adjust it afterwards.
    ''' </summary>
    Public Level As Integer
    Public Converted As Boolean
    Public CustomFunctionNeededFlag As Boolean

    Public ParentToken As Token

    Sub New(ByVal type As Enums.enumTokenType, ByVal val As String, ByVal qteChar As Char, ByVal parent As Token)
        ' All three text forms start as the same value. Later ChangeSyntax calls make them differ.
        _RawString = val
        _RawStringCompiled = val
        _RawStringOriginal = val
        Me.TokenType = type
        Me.QuoteChar = qteChar
        Me.ParentToken = parent
        If Not parent Is Nothing Then
            Me.Level = parent.Level + 1
        End If
    End Sub

    ''' <summary>
    ''' Clones the token for instantiation elsewhere
    ''' </summary>
    ''' <returns>The cloned Token</returns>
    ''' <remarks>We do this when executing a PWExpression - we don't usually want to be modifying syntax on the original token tree.</remarks>
    Public Function Clone() As Token
        ' The parent passed here is only used to compute Level, which is overwritten below. A
        ' cloned root keeps pointing at the original's parent.
        Dim newToken As New Token(Me.TokenType, Me.RawString, Me.QuoteChar, Me.ParentToken)
        ' The blank-allowed overload copies the compiled text exactly, even when it is empty. It
        ' also sets RawStringOriginal to the current RawString, not to the source's
        ' RawStringOriginal.
        newToken.ChangeSyntax(Me.RawString, Me.RawStringCompiled, True)
        newToken.Level = Me.Level
        newToken.InternalToken = Me.InternalToken
        For Each sub_tkn As Token In Me.ChildTokens
            If Not sub_tkn Is Nothing Then
                Dim clonedToken As Token = sub_tkn.Clone()
                ' Each cloned child is re-parented to the new token, so NextToken on the copy
                ' walks the copied tree.
                clonedToken.ParentToken = newToken
                newToken.ChildTokens.Add(clonedToken)
            Else
                ' Empty slots are kept as Nothing so child positions match the source list.
                newToken.ChildTokens.Add(Nothing)
            End If
        Next

        Return newToken
    End Function

    ''' <summary>
    ''' Acts on the token passed in, not on Me. Nothing is ignored. With recursive set, every
    ''' descendant moves by the same amount.
    ''' </summary>
    Public Sub ShiftLevel(ByVal tkn As Token, ByVal incr As Integer, ByVal recursive As Boolean)
        If Not tkn Is Nothing Then
            tkn.Level += incr
            If recursive Then
                For Each sub_tkn As Token In tkn.ChildTokens
                    ShiftLevel(sub_tkn, incr, recursive)
                Next
            End If
        End If
    End Sub

    Private _InternalToken As Boolean
    Public Property InternalToken() As Boolean
        Get
            Return _InternalToken
        End Get
        Set(ByVal value As Boolean)
            _InternalToken = value
        End Set
    End Property


    Public ReadOnly Property IsOperator() As Boolean
        Get
            ' The operator test is delegated to ParserUtil with this token.
            Return ParserUtil.IsTokenOperator(Me)
        End Get
    End Property

    Private _RawString As String
    Public ReadOnly Property RawString() As String
        Get
            Return _RawString
        End Get
    End Property

    Private _RawStringOriginal As String
    Public ReadOnly Property RawStringOriginal() As String
        Get
            Return _RawStringOriginal
        End Get
    End Property

    Private _RawStringCompiled As String
    Public ReadOnly Property RawStringCompiled() As String
        Get
            Return _RawStringCompiled
        End Get
    End Property

    Public Sub ChangeSyntax(ByVal newDisplayTknText As String, ByVal newCompiledTknText As String)
        ChangeSyntax(newDisplayTknText, newCompiledTknText, False)
    End Sub

    Public Sub ChangeSyntax(ByVal newDisplayTknText As String, ByVal newCompiledTknText As String, ByVal allowBlankCompiledVal As Boolean)
        ' Only the display text from just before this call is kept, not the very first value.
        _RawStringOriginal = Me.RawString
        ' An empty display text leaves RawString unchanged. VB compares Nothing as equal to
        ' String.Empty, so Nothing is treated the same way.
        If newDisplayTknText <> String.Empty Then
            _RawString = newDisplayTknText
        End If


        ' Example: ChangeSyntax("a+b", "") sets the compiled text to "a+b". With
        ' allowBlankCompiledVal True it becomes "".
        If allowBlankCompiledVal OrElse Not String.IsNullOrEmpty(newCompiledTknText) Then
            _RawStringCompiled = newCompiledTknText
        Else
            ' If both arguments are empty, the compiled text becomes empty while RawString keeps
            ' its old value.
            _RawStringCompiled = newDisplayTknText
        End If
    End Sub

    Public Function NextToken() As Token
        Return NextToken(Enums.enumTokenType.none)
    End Function

    ''' <summary>
    ''' With none, returns the immediate next sibling. Otherwise returns the first later sibling of
    ''' the given type.
    ''' </summary>
    Public Function NextToken(ByVal tknType As Enums.enumTokenType) As Token
        If Not ParentToken Is Nothing Then
            'get my index in the parent list
            Dim myIndex As Integer = -1
            Dim counter As Integer = 0
            Dim childList As List(Of Token) = ParentToken.ChildTokens
            For Each tkn As Token In childList
                ' Token does not override Equals, so this matches by reference identity.
                If tkn.Equals(Me) Then
                    ' Holds the index just after this token, not this token's own index.
                    myIndex = counter + 1
                    Exit For
                End If
                counter += 1
            Next

            ' Example: a token at index 2 of 3 children gives myIndex 3, which is not below Count
            ' 3, so Nothing is returned.
            If myIndex > 0 AndAlso childList.Count > myIndex Then
                If tknType <> Enums.enumTokenType.none Then
                    For idx As Integer = myIndex To childList.Count - 1
                        Dim tkn As Token = childList(idx)
                        If tkn.TokenType = tknType Then
                            Return tkn
                        End If
                    Next
                Else
                    Return ParentToken.ChildTokens.Item(myIndex)
                End If
            End If
        End If
        ' Reached when there is no parent, when the token is last, or when no later sibling
        ' matches.
        Return Nothing
    End Function

    Public Overrides Function ToString() As String
        ' Gives the raw text followed by the type name in parentheses and a trailing space.
        Return Me.RawString & " (" & Me.TokenType.ToString & ") "
    End Function
End Class
