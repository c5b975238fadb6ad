''' <summary>
''' Wraps a Tokenizer and turns an expression string into a token list for a chosen source language.
''' Parse resets the tokenizer before generating tokens, and the tokenizer's split events are
''' re-raised to this class's subscribers.
''' </summary>
Public Class ExpressionParser

    Private _tokens As List(Of Token)

    Public WithEvents Tokenizer As New Tokenizer("", Enums.enumExpressionLanguage.Unknown)
    Public Event OnTokenSplit(ByVal sender As Object, ByVal e As TokenSplitEventArg)


    Public Sub Parse(ByVal expression As String, ByVal srcLang As Enums.enumExpressionLanguage)
        Try
            Tokenizer.SourceLanguage = srcLang
            Tokenizer.Reset()
            Tokenizer.GenerateTokens(expression)
            _tokens = Tokenizer.Tokens
        Catch ex As Exception
            Tokenizer.Errors.Add(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the tokenizer's list directly rather than the copy kept in _tokens.
    ''' </summary>
    Public ReadOnly Property TokenList As List(Of Token)
        Get
            Return Tokenizer.Tokens
        End Get
    End Property

    Private Sub tokenizer_OnTokenSplit(ByVal sender As Object, ByVal e As TokenSplitEventArg) Handles Tokenizer.OnTokenSplit
        RaiseEvent OnTokenSplit(sender, e)
    End Sub

End Class
