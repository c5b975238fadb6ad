' Holds one SalesForce assignment rule: its name, active flag, target object type and optional Id.
' TryParse builds a rule from the generic XML fields of an sObject record, and the other methods
' compare the rule's name and object type without regard to case. Only the four-argument
' constructor sets Id, so rules built by TryParse have no Id.
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports System.Xml
Imports System.Linq

Namespace SalesForceDestination.UI
    Public Class AssignmentRule
        ''' <summary>
        ''' These are the element local names that TryParse looks for in the record's fields.
        ''' </summary>
        Private Const NamePropertyName As String = "Name"
        Private Const ActivePropertyName As String = "Active"
        Private Const SobjectTypePropertyName As String = "SobjectType"

        ''' <summary>
        ''' IsStandard lowercases Name before comparing, so both "Standard" and "STANDARD" match
        ''' this value.
        ''' </summary>
        Private Const StandardAssignmentRuleName As String = "standard"

        Public Property Name As String
        Public Property Active As Boolean
        Public Property SobjectType As String
        Public Property Id As String

        Public Sub New(ByVal name As String, ByVal active As Boolean, ByVal sobjectType As String)
            Me.Name = name
            Me.Active = active
            Me.SobjectType = sobjectType
        End Sub

        Public Sub New(ByVal name As String, ByVal active As Boolean, ByVal sobjectType As String, ByVal id As String)
            Me.Name = name
            Me.Active = active
            Me.SobjectType = sobjectType
            Me.Id = id
        End Sub

        Public Overrides Function ToString() As String
            Return Me.Name
        End Function

        Public Function AppliesTo(ByVal sobjectType As String) As Boolean
            If sobjectType Is Nothing Then Return False
            ' Only the argument is trimmed; both sides are lowercased. For example, a stored
            ' "Lead" with the argument " lead " gives "lead" = "lead", which is True, but a stored
            ' "Lead " would never match.
            Return Me.SobjectType.ToLower = sobjectType.Trim.ToLower
        End Function

        Public Function IsStandard() As Boolean
            Return Me.Name.ToLower = StandardAssignmentRuleName
        End Function

        ''' <summary>
        ''' On any False return, assignmentRule is left as the caller passed it.
        ''' </summary>
        Public Shared Function TryParse(ByVal record As sObject, ByRef assignmentRule As AssignmentRule) As Boolean
            If record Is Nothing Then Return False

            Dim attributes As List(Of XmlElement) = record.Any.ToList
            If attributes Is Nothing OrElse attributes.Count < 1 Then Return False

            ' FirstOrDefault takes the first matching element, so any later duplicates of a field
            ' are ignored.
            Dim nameElement = attributes.FirstOrDefault(Function(element) (element.LocalName = NamePropertyName))
            Dim activeElement = attributes.FirstOrDefault(Function(element) (element.LocalName = ActivePropertyName))
            Dim sobjectTypeElement = attributes.FirstOrDefault(Function(element) (element.LocalName = SobjectTypePropertyName))

            If nameElement Is Nothing OrElse activeElement Is Nothing OrElse sobjectTypeElement Is Nothing Then Return False

            Dim isActive As Boolean = False
            ' Boolean.TryParse accepts "true" or "false" in any case; a value such as "1" makes
            ' the whole parse fail.
            If Boolean.TryParse(activeElement.InnerText, isActive) = False Then Return False

            ' Whitespace-only values are rejected, but the untrimmed text is stored in the new
            ' rule.
            If String.IsNullOrEmpty(nameElement.InnerText.Trim) OrElse String.IsNullOrEmpty(sobjectTypeElement.InnerText.Trim) Then Return False

            assignmentRule = New AssignmentRule(nameElement.InnerText, isActive, sobjectTypeElement.InnerText)

            Return True
        End Function

    End Class
End Namespace
