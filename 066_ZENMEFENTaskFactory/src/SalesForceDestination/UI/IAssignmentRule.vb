' Declares what an assignment rule exposes: name, active flag, object type, id, and checks for
' applicability and standard status.
Namespace SalesForceDestination.UI
    ' ReSharper disable once InconsistentNaming
    Public Interface IAssignmentRule
        Property Name As String
        Property Active As Boolean
        Property SobjectType As String
        Property Id As String
        Function AppliesTo(ByVal sobjectType As String) As Boolean
        Function IsStandard() As Boolean

    End Interface
End Namespace
