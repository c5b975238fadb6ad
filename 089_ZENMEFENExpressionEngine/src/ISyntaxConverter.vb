Imports System

''' <summary>
''' This is the contract for converters that rewrite a parsed token list from SourceLanguage
''' into TargetLanguage. Each of the five events has a matching Raise method because a Visual
''' Basic event can only be raised inside the class that declares it. Code outside the converter
''' must call these methods to notify listeners.
''' </summary>
Public Interface ISyntaxConverter

    ''' <summary>
    ''' Gets the current token list analyzed by the syntax converter.
    ''' </summary>
    ''' <value></value>
    ''' <returns>Returns the list of tokens.</returns>
    ''' <remarks></remarks>
    Property TokenList() As System.Collections.Generic.List(Of Token)

    ''' <summary>
    ''' It will process the current set of token/syntax to a target syntax
    ''' </summary>
    ''' <param name="ep">The ExpressionParser instance</param>
    ''' <param name="expInfo">The ExpressionFieldInfo instance</param>
    ''' <param name="sourceLanguage">The source language.</param>
    ''' <param name="targetLanguage">The target language.</param>
    ''' <returns>The target syntax.</returns>
    ''' <remarks></remarks>
    Function ConvertSyntax(ByVal ep As ExpressionParser, ByVal expInfo As ExpressionFieldInfo, ByVal sourceLanguage As enumExpressionLanguage, ByVal targetLanguage As enumExpressionLanguage) As String

    ''' <summary>
    ''' It will test the syntax converion result as appropriate, returns True if no error.
    ''' </summary>
    ''' <param name="ep">The ExpressionParser instance</param>
    ''' <param name="expInfo">The ExpressionFieldInfo instance</param>
    ''' <param name="sourceLanguage">The source language.</param>
    ''' <param name="targetLanguage">The target language.</param>
    ''' <param name="retNewExpSyntax"></param>
    ''' <returns></returns>
    ''' <remarks>This is special version of Convert function to test the syntax convertibility.
    ''' It will suppress generic error and prevent the convert progress to proceed to next step.
    ''' The result converted syntac is not reliable, and should only use to convey converstion message.  
    ''' </remarks>
    Function TestConvertSyntax(ByVal ep As ExpressionParser, ByVal expInfo As ExpressionFieldInfo, ByVal sourceLanguage As enumExpressionLanguage, ByVal targetLanguage As enumExpressionLanguage, ByRef retNewExpSyntax As String) As Boolean

    ''' <summary>
    ''' Triggers before Token conversion takes place.
    ''' </summary>
    ''' <remarks></remarks>
    Event BeforeTokenSyntaxConvert(ByVal sender As Object, ByVal e As TokenSyntaxConvertEventArgs)

    ''' <summary>
    ''' Triggers before Token is compiled at the end.
    ''' </summary>
    ''' <remarks></remarks>
    Event BeforeTokenCompileSyntaxConvert(ByVal sender As Object, ByVal e As TokenSyntaxConvertEventArgs)

    ''' <summary>
    ''' Trigger when an error is encountered in the syntax convert.
    ''' </summary>
    ''' <remarks></remarks>
    Event OnTokenConvertError(ByVal sender As Object, ByVal e As TokenConvertAlertEventArgs)

    ''' <summary>
    ''' Trigger when a warning is encountered in the syntax convert.
    ''' </summary>
    ''' <remarks></remarks>
    Event OnTokenConvertWarning(ByVal sender As Object, ByVal e As TokenConvertAlertEventArgs)

    ''' <summary>
    ''' Trigger when an information is encountered in the syntax convert.
    ''' </summary>
    ''' <remarks></remarks>
    Event OnTokenConvertInfo(ByVal sender As Object, ByVal e As TokenConvertAlertEventArgs)

    ''' <summary>
    ''' Pairs with BeforeTokenSyntaxConvert, which fires before a token is converted.
    ''' </summary>
    Sub RaiseBeforeTokenSyntaxConvert(ByVal e As TokenSyntaxConvertEventArgs)

    ''' <summary>
    ''' Pairs with BeforeTokenCompileSyntaxConvert, which fires when tokens are compiled at the
    ''' end.
    ''' </summary>
    Sub RaiseBeforeTokenCompileSyntaxConvert(ByVal e As TokenSyntaxConvertEventArgs)

    ''' <summary>
    ''' Error, warning and info all use TokenConvertAlertEventArgs. The severity is carried only
    ''' by which of the three Raise methods is called.
    ''' </summary>
    Sub RaiseOnTokenConvertError(ByVal e As TokenConvertAlertEventArgs)

    Sub RaiseOnTokenConvertWarning(ByVal e As TokenConvertAlertEventArgs)

    Sub RaiseOnTokenConvertInfo(ByVal e As TokenConvertAlertEventArgs)

    ''' <summary>
    ''' Gets or sets the source language.
    ''' </summary>
    Property SourceLanguage() As enumExpressionLanguage

    ''' <summary>
    ''' Gets or sets the target language.
    ''' </summary>
    Property TargetLanguage() As enumExpressionLanguage

End Interface
