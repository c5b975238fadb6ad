' Expands IIF and TRYEVAL calls inside an expression into separate generated methods; the IIF
' method evaluates only the selected branch, and the TRYEVAL method catches evaluation errors.
' AddCustomFunction re-parses the expression into tokens. GetExpression_For_CustomFunction
' rebuilds the text token by token and replaces each flagged call with a call to a new numbered
' method. AddIIFFunction and AddTryEvalFunction write those methods and recurse into their
' arguments, so nested calls get methods of their own. CustomFunctionCounter keeps the generated
' names distinct.
Imports System.Text

Partial Public Class AsmGen
    ''' <summary>
    ''' Incremented for each custom call and not reset here, so helper names stay distinct across
    ''' expressions and regenerations of this instance.
    ''' </summary>
    Public CustomFunctionCounter As Int32 = 0
    Private Sub AddCustomFunction(ByVal sbSource As StringBuilder, ByVal exptWithPlaceholders As String, ByVal funName As String, ByVal signature As String, ByVal outcol As ExpressionFieldInfo)

        Dim blprnDetc As New PowerCenterToSSISConverter
        Dim exprParser As New ExpressionParser
        Dim tempExprFld As ExpressionFieldInfo = outcol.Clone
        ' "_" plus CRLF is three characters, so "A + _" followed by CRLF becomes "A + " before
        ' re-parsing.
        If exptWithPlaceholders.EndsWith("_" & vbCrLf) Then
            exptWithPlaceholders = exptWithPlaceholders.Remove(exptWithPlaceholders.Length - 3)
        End If
        tempExprFld.Expression = exptWithPlaceholders
        ' Converting VB to VB re-tokenises the expression into tempExprFld.Tokens; the clone keeps
        ' outcol's own expression unchanged.
        blprnDetc.ConvertSyntax(exprParser, tempExprFld, Enums.enumExpressionLanguage.VBNet, Enums.enumExpressionLanguage.VBNet)

        ' Helper methods for each custom call are appended to sbSource while the expression text
        ' is built, ahead of the outer function itself.
        Dim calculatedExpr As String = GetExpression_For_CustomFunction(outcol, signature, sbSource, tempExprFld.Tokens, Nothing)
        AddExpressionFunction(sbSource, calculatedExpr, funName, signature, outcol)

    End Sub
    Private Function IsCustomFunctionFoundInChildTokenRecursive(ByVal tkn As Token) As Boolean
        If tkn.CustomFunctionNeededFlag Then Return True
        Dim found As Boolean = False
        If tkn.ChildTokens.Count > 0 Then
            For Each c As Token In tkn.ChildTokens
                found = IsCustomFunctionFoundInChildTokenRecursive(c)
                If found Then Exit For
            Next
        End If
        Return found
    End Function
    ''' <summary>
    ''' Rebuilds expression text into sbexpr, recursing into child tokens after appending the
    ''' parent's compiled text. A flagged token becomes a call to a new helper, and the helper's
    ''' signature is recomputed to match that call. With the counter at 2 and compiled text "IIF",
    ''' the name is "IIF3". It is called as IIF3(arrVars,buffer,rowChanged) in data flow, or as
    ''' IIF3() otherwise. Identifiers keep RawString; other tokens use RawStringCompiled.
    ''' </summary>
    Public Function GetExpression_For_CustomFunction(ByVal exprFld As ExpressionFieldInfo, ByVal signature As String, ByVal sbCode As StringBuilder, ByVal tokenlist As List(Of Token), ByVal sbexpr As StringBuilder) As String
        If (sbexpr Is Nothing) Then sbexpr = New StringBuilder
        For Each tkn As Token In tokenlist
            If (tkn Is Nothing) Then Continue For
            If (tkn.CustomFunctionNeededFlag) Then
                CustomFunctionCounter = CustomFunctionCounter + 1
                Dim funName As String = tkn.RawStringCompiled & CustomFunctionCounter
                Dim args As List(Of List(Of Token)) = ParserUtil.SplitFunctionArgsAsTokenList(tkn)
                If IsDataFlowExpression Then
                    signature = GetFunctionSignature(TestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.DataFlow3Args)
                    sbexpr.Append(funName & "(arrVars,buffer,rowChanged)")
                Else
                    signature = GetFunctionSignature(TestMode, CType(SourceCodeLanguage, Enums.enumExpressionLanguage), enumStyleID.NoArgs)
                    sbexpr.Append(funName & "()")
                End If
                ' Only IIF and TRYEVAL are recognised, ignoring case, with two or three arguments;
                ' anything else throws.
                If (String.Equals(tkn.RawString, "iif", StringComparison.InvariantCultureIgnoreCase)) Then
                    If (args.Count = 3) Then
                        AddIIFFunction(exprFld, sbCode, funName, signature, args(0), args(1), args(2))
                    ElseIf (args.Count = 2) Then
                        AddIIFFunction(exprFld, sbCode, funName, signature, args(0), args(1), Nothing)
                    Else
                        Throw New Exception("Invalid number of arguments found for IIF function")
                    End If
                ElseIf (String.Equals(tkn.RawString, "tryeval", StringComparison.InvariantCultureIgnoreCase)) Then
                    If (args.Count = 3) Then
                        AddTryEvalFunction(exprFld, sbCode, funName, signature, args(0), args(1), args(2))
                    ElseIf (args.Count = 2) Then
                        AddTryEvalFunction(exprFld, sbCode, funName, signature, args(0), args(1), Nothing)
                    Else
                        Throw New Exception("Invalid number of arguments found for tryeval function")
                    End If

                Else
                    Throw New Exception("Custom function [" & tkn.RawString & "] is not supported")
                End If
            ElseIf (tkn.ChildTokens.Count > 0) Then
                sbexpr.Append(tkn.RawStringCompiled)
                GetExpression_For_CustomFunction(exprFld, signature, sbCode, tkn.ChildTokens, sbexpr)
            ElseIf (tkn.TokenType = Enums.enumTokenType.value_identifier) Then
                sbexpr.Append(tkn.RawString)
            Else
                sbexpr.Append(tkn.RawStringCompiled)
            End If
        Next
        Return sbexpr.ToString
    End Function
    ''' <summary>
    ''' Each argument is rendered with its own builder, so nested helpers are collected separately
    ''' and written after this function. Without a false part, the else branch returns a default by
    ''' result type: String.Empty for string types, 0 for numeric and Nothing otherwise. A false
    ''' part that renders to empty text is treated the same way.
    ''' </summary>
    Private Sub AddIIFFunction(ByVal exprFld As ExpressionFieldInfo, ByVal sbCode As StringBuilder, ByVal funName As String, ByVal signature As String, ByVal condition As List(Of Token), ByVal truepart As List(Of Token), ByVal falsepart As List(Of Token))
        Dim sbIIF_Condition As New StringBuilder
        Dim sbIIF_TruePart As New StringBuilder
        Dim sbIIF_FalsePart As StringBuilder = Nothing
        Dim conditionExpr As String = GetExpression_For_CustomFunction(exprFld, signature, sbIIF_Condition, condition, Nothing)
        Dim truepartExpr As String = GetExpression_For_CustomFunction(exprFld, signature, sbIIF_TruePart, truepart, Nothing)
        Dim falsepartExpr As String = String.Empty
        If (falsepart IsNot Nothing) Then
            sbIIF_FalsePart = New StringBuilder
            falsepartExpr = GetExpression_For_CustomFunction(exprFld, signature, sbIIF_FalsePart, falsepart, Nothing)
        End If

        sbCode.AppendLine("  Public Function " & funName & signature)
        If Not String.IsNullOrEmpty(falsepartExpr) Then
            sbCode.AppendLine("   If (" & conditionExpr & ")")
            sbCode.AppendLine("     Return (" & truepartExpr & ")")
            sbCode.AppendLine("   Else")
            sbCode.AppendLine("     Return (" & falsepartExpr & ")")
            sbCode.AppendLine("   End If")
        Else
            sbCode.AppendLine("   If (" & conditionExpr & ")")
            sbCode.AppendLine("     Return (" & truepartExpr & ")")
            sbCode.AppendLine("   Else")


            If ParserUtil.IsSSISDataTypeString(exprFld.ISDatatype) Then
                sbCode.AppendLine("     Return String.Empty")
            ElseIf ParserUtil.IsSSISDataTypeNumeric(exprFld.ISDatatype) Then
                sbCode.AppendLine("     Return 0")
            Else
                sbCode.AppendLine("     Return Nothing")
            End If

            sbCode.AppendLine("   End If")
        End If

        sbCode.AppendLine("  End Function")
        sbCode.AppendLine(sbIIF_Condition.ToString)
        sbCode.AppendLine(sbIIF_TruePart.ToString)
        If sbIIF_FalsePart IsNot Nothing Then sbCode.AppendLine(sbIIF_FalsePart.ToString)
    End Sub
    ''' <summary>
    ''' Evaluates the first argument inside Try. On an exception it reports the row number and
    ''' message through FireInfo, gated by the third argument when one is given, and returns the
    ''' second argument. For example, TRYEVAL(CInt(x), 0) yields a method that returns 0 when the
    ''' conversion throws.
    ''' </summary>
    Private Sub AddTryEvalFunction(ByVal exprFld As ExpressionFieldInfo, ByVal sbCode As StringBuilder, ByVal funName As String, ByVal signature As String, ByVal arg1Tokens As List(Of Token), ByVal arg2Tokensa As List(Of Token), ByVal arg3Tokens As List(Of Token))
        Dim sbARG1_Tokens As New StringBuilder
        Dim sbARG2_Tokens As New StringBuilder
        Dim sbARG3_Tokens As StringBuilder = Nothing
        Dim arg1Expr As String = GetExpression_For_CustomFunction(exprFld, signature, sbARG1_Tokens, arg1Tokens, Nothing)
        Dim arg2Expr As String = GetExpression_For_CustomFunction(exprFld, signature, sbARG2_Tokens, arg2Tokensa, Nothing)
        Dim arg3Expr As String = String.Empty
        If (arg3Tokens IsNot Nothing) Then
            sbARG3_Tokens = New StringBuilder
            arg3Expr = GetExpression_For_CustomFunction(exprFld, signature, sbARG3_Tokens, arg3Tokens, Nothing)
        End If

        sbCode.AppendLine("  Public Function " & funName & signature)
        sbCode.AppendLine("   Try")
        sbCode.AppendLine("     Return (" & arg1Expr & ")")
        sbCode.AppendLine("   Catch ex As Exception")
        If Not String.IsNullOrEmpty(arg3Expr) Then
            sbCode.AppendLine("     If (" & arg3Expr & ")")
            sbCode.AppendLine("         FireInfo(String.Format(""<<EVAL-ERROR at ROW# {0}>> {1}"", ROWNUM(),ex.Message))")
            sbCode.AppendLine("     End If")
        Else
            sbCode.AppendLine("         FireInfo(String.Format(""<<EVAL-ERROR at ROW# {0}>> {1}"", ROWNUM(),ex.Message))")
        End If
        sbCode.AppendLine("     Return (" & arg2Expr & ")")
        sbCode.AppendLine("   End Try")
        sbCode.AppendLine("  End Function")
        sbCode.AppendLine(sbARG1_Tokens.ToString)
        sbCode.AppendLine(sbARG2_Tokens.ToString)
        If sbARG3_Tokens IsNot Nothing Then sbCode.AppendLine(sbARG3_Tokens.ToString)
    End Sub

End Class
