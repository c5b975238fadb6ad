' Holds fixed strings for the destination component: an icon resource name, an assembly-qualified
' type name for its UI, the names of the success output and its id column, a row-result label, and
' the placeholder meaning no assignment rule. The private constructor prevents instantiation.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace SalesForceDestination
    ' Summary:
    '     Represents the common data elements utilized by the component at design time.
    Public NotInheritable Class Constants
        Public Const IconFile As String = "ZENMEFEN.TaskFactory.salesforcedestination.ico"

        Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.SalesForceDestination.UI.SalesForceDestinationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

        Public Const SuccessOutputName As String = "SalesForce Destination Success Output"

        Public Const SuccessOutputIdColumnName As String = "SalesForceId"

        Public Const RowResult As String = "RowResult"

        Public Const AssignmentRuleNone As String = "[No Assignment Rule]"

        Private Sub New()
        End Sub
    End Class
End Namespace
