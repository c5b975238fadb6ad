''' <summary>
''' Settings that control how parsing treats errors and parenthesis tokens.
''' </summary>
Public Class ParserOptions
    Public ThrowExceptionOnParseError As Boolean = True
    Public MakeEndParenthesisChildOfOpenParenthesis As Boolean = True
End Class
