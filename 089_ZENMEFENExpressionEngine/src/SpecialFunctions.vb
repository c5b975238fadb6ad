Option Strict On
Option Explicit On

Imports System

Friend Module SpecialFunctions

    ''' <summary>
    ''' Rewrites an IIF call from its already converted arguments. For IS Expression, or an
    ''' undefined target, exactly three arguments are required and any other count goes to the
    ''' generic mismatch handler.
    ''' VB.NET and C# accept two or three. Example: IIF(a,b,c) becomes (a ? b : c) in IS
    ''' Expression.
    ''' </summary>
    Public Function GetNewSyntax_IIF(ByVal tknFun As Token, ByVal convertedArgSyntax As System.Collections.ArrayList, ByVal caller As PowerCenterToSSISConverter) As String

        Dim result As String
        Dim tokens As System.Collections.ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 3)

        If tokens.Count <> 3 AndAlso caller.TargetLanguage <> enumExpressionLanguage.VBNet AndAlso caller.TargetLanguage <> enumExpressionLanguage.CSharp Then
            result = caller.GetNewSyntax_Generic_ArgMisMatch(tknFun, tknFun.RawString, convertedArgSyntax, True, 3, tokens.Count)
        Else

            If caller.TargetLanguage = enumExpressionLanguage.VBNet OrElse caller.TargetLanguage = enumExpressionLanguage.CSharp Then
                'User wants to convert IIF to VB.Net IIF                 
                'WARNING! THE VB.NET IIF IS NOT LAZY-EVALUATED!!! SO JUST BE AWARE.

                'VB.NET or C#
                If tokens.Count = 2 Then
                    ' The C# target gets the same IIF(...) text as VB.NET.
                    result = String.Format("IIF({0},{1})", tokens.Item(0), tokens.Item(1))
                ElseIf tokens.Count = 3 Then
                    result = String.Format("IIF({0},{1},{2})", tokens.Item(0), tokens.Item(1), tokens.Item(2))
                Else
                    ' On a bad argument count the error event is raised and an empty string is
                    ' returned instead of throwing.
                    caller.RaiseOnTokenConvertError("Argument mismatch in IIF Function.")
                    result = ""
                End If
            Else
                'The target language is either IS Expression or undefined.
                'if it is undefined (or not target for specific Syntax), we will default to use IS Expression syntax
                result = String.Format("({0} ? {1} : {2})", tokens.Item(0), tokens.Item(1), tokens.Item(2))

            End If

        End If

        Return result
    End Function


    ''' <summary>
    ''' Unlike IIF, only more than three arguments counts as a mismatch for IS Expression here.
    ''' Two or three arguments emit TRYEVAL for every target. Zero or one raise an error and
    ''' return an empty string.
    ''' </summary>
    Public Function GetNewSyntax_TryEval(ByVal tknFun As Token, ByVal convertedArgSyntax As System.Collections.ArrayList, ByVal caller As PowerCenterToSSISConverter) As String
        Dim result As String
        Dim tokens As System.Collections.ArrayList = caller.SplitAgrs(tknFun, convertedArgSyntax, 3)

        If tokens.Count > 3 AndAlso caller.TargetLanguage = enumExpressionLanguage.ISExpression Then
            result = caller.GetNewSyntax_Generic_ArgMisMatch(tknFun, tknFun.RawString, convertedArgSyntax, True, 3, tokens.Count)

        ElseIf tokens.Count = 2 Then
            result = String.Format("TRYEVAL({0},{1})", tokens.Item(0), tokens.Item(1))
        ElseIf tokens.Count = 3 Then
            result = String.Format("TRYEVAL({0},{1},{2})", tokens.Item(0), tokens.Item(1), tokens.Item(2))
        Else
            caller.RaiseOnTokenConvertError("Argument mismatch in TRYEVAL Function.")
            result = ""
        End If

        Return result
    End Function

End Module
