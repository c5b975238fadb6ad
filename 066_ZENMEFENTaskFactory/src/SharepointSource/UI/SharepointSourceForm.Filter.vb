Imports DevExpress.Data.Filtering

Namespace SharepointSource.UI
Partial Public Class SharepointSourceForm

    ''' <summary>
    ''' Checks every clause of the filter built in the filter control. Returns an empty string when
    ''' all clauses are valid, otherwise the messages of ValidateFilterCriteria.
    ''' </summary>
    Private Function ValidateFilter(ByVal criteria As CriteriaOperator) As String
        Dim group = TryCast(criteria, GroupOperator)
        If group IsNot Nothing Then
            Dim messages As String = ""
            For Each operand As CriteriaOperator In group.Operands
                messages &= ValidateFilter(operand)
            Next
            Return messages
        End If
        Dim binary = TryCast(criteria, BinaryOperator)
        If binary IsNot Nothing AndAlso TypeOf binary.LeftOperand Is OperandProperty Then
            Return ValidateFilterCriteria(DirectCast(binary.LeftOperand, OperandProperty), TryCast(binary.RightOperand, OperandValue), binary.OperatorType)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Turns the filter into the body of a CAML Where element. Groups become nested And/Or elements
    ''' (CAML takes two children each); a clause becomes its compare element with a FieldRef to the
    ''' SharePoint field and a typed Value. An empty filter gives an empty string.
    ''' </summary>
    Private Function CreateSharepointSourceWhere(ByVal criteria As CriteriaOperator) As String
        Dim group = TryCast(criteria, GroupOperator)
        If group IsNot Nothing Then
            Dim parts As New List(Of String)
            For Each operand As CriteriaOperator In group.Operands
                Dim part As String = CreateSharepointSourceWhere(operand)
                If part.Length > 0 Then parts.Add(part)
            Next
            If parts.Count = 0 Then Return ""
            Dim element As String = If(group.OperatorType = GroupOperatorType.Or, "Or", "And")
            Dim result As String = parts(parts.Count - 1)
            For i As Integer = parts.Count - 2 To 0 Step -1
                result = String.Format("<{0}>{1}{2}</{0}>", element, parts(i), result)
            Next
            Return result
        End If
        Dim binary = TryCast(criteria, BinaryOperator)
        If binary IsNot Nothing AndAlso TypeOf binary.LeftOperand Is OperandProperty Then
            Dim propertyName As String = DirectCast(binary.LeftOperand, OperandProperty).PropertyName
            Dim operandValue = TryCast(binary.RightOperand, OperandValue)
            Dim value As String = If(operandValue Is Nothing OrElse operandValue.Value Is Nothing, "", operandValue.Value.ToString())
            Dim fieldType As String = GetFieldTypeFromIdentifactionString(propertyName)
            Dim compare As String = CreateSharepointSourceOperator(binary.OperatorType, value)
            If binary.OperatorType = BinaryOperatorType.Like Then value = RemovePercentagesFromLikeClause(value)
            Return String.Format("<{0}><FieldRef Name=""{1}"" /><Value Type=""{2}"">{3}</Value></{0}>", compare,
                                 System.Security.SecurityElement.Escape(GetFieldDescriptionFromIdentifactionString(propertyName)),
                                 fieldType, System.Security.SecurityElement.Escape(getValue(value, fieldType)))
        End If
        Return ""
    End Function

End Class
End Namespace
