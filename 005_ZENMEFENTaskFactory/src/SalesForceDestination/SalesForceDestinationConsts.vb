' Collects the fixed values the destination component shares: the icon and UI type names, the
' success output and its column names, and the keys, descriptions and a default for custom
' properties. Both classes are NotInheritable with private constructors, so their members are
' reached only through the class name.
Namespace SalesForceDestination
Public NotInheritable Class Constants
    ''' <summary>
    ''' Private so that no instance can be created, since every member is a Const.
    ''' </summary>
    Private Sub New()
    End Sub


    Public Const IconFile As String = "ZENMEFEN.TaskFactory.salesforcedestination.ico"
    ''' <summary>
    ''' An assembly-qualified type name in which the Version, Culture and PublicKeyToken parts must
    ''' match the built UI assembly exactly, or the type will not resolve.
    ''' </summary>
    Public Const UiTypeName As String = "ZENMEFEN.TaskFactory.SalesForceDestination.UI.SalesForceDestinationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"


    ''' <summary>
    ''' Names for the success output and for two of its columns.
    ''' </summary>
    Public Const SuccessOutputName As String = "SalesForce Destination Success Output"
    Public Const SuccessOutputIdColumnName As String = "SalesForceId"
    Public Const RowResult As String = "RowResult"

    Public Const AssignmentRuleNone As String = "[No Assignment Rule]"

End Class

Public NotInheritable Class CustomProperties

    'Component Properties
    Public Const PropertyDestinationObject As String = "DestinationObjectName"
    Public Const PropertyBatchSize As String = "BatchSize"
    Public Const PropertyAction As String = "Action"
    Public Const PropertyUpsertExternalid As String = "UpsertExternalID"
    Public Const PropertyMode As String = "DestinationMode"
    Public Const PropertyAssignmentRule As String = "AssignmentRule"
    Public Const PropertyAssignmentRuleId As String = "AssignmentRuleId"
    Public Const PropertyAssignmentRuleIdDescription As String = "The assignment rule id for lead, case and account objects"

    Public Const PropertyColumnRelationshipname As String = "RelationshipName"
    Public Const PropertyColumnReferencetype As String = "ReferenceType"
    Public Const PropertyColumnExternalid As String = "ExternalID"
    Public Const PropertyColumnAvailableFields As String = "AvailableRefFields"

    ''' <summary>
    ''' These three constants give a setting's name, its description and its default; the default of
    ''' False leaves the multiple-output mode off.
    ''' </summary>
    Public Const UseLegacyOutputModeName As String = "UseLegacyOutputMode"
    Public Const UseLegacyOutputModeDescription As String = "Use multiple outputs and separate success results from error output"
    Public Const UseLegacyOutputModeDefaultValue As Boolean = False

    ''' <summary>
    ''' Each of the four settings below pairs a name, written as a full phrase with spaces, with a
    ''' matching Description constant; none of them has a default constant here.
    ''' </summary>
    Public Const UseFileBufferInBulkMode As String = "Use File Based Buffer In Bulk Zip Mode"
    Public Const UseFileBufferInBulkModeDescription As String = "Set this option to true to store the temporary zip file created to send to SalesForce on disk instead of in memory"

    Public Const BulkJobConcurrencyMode As String = "Bulk Mode Job Concurrency Mode (Parallel or Serial)"
    Public Const BulkJobConcurrencyModeDescription As String = "This sets the processing mode of the salesforce bulk api job. Parallel is the default and should be left as parallel unless you have a reason to select Serial"

    Public Const BulkJobMonitorStatus As String = "Monitor the bulk batch and wait for results"
    Public Const BulkJobMonitorStatusDescription As String = "Use this setting if you want to monitor each batch for the results of the rows being transferred. If this option is not selected, the ID outputted to the success output is the batch id."

    Public Const BulkModeTempDirectory As String = "Bulk Mode Temporary Directory"
    Public Const BulkModeTempDirectoryDescription As String = "Set this property to override the temporary directory (default of the current users personal folder) of where the zip files are created in bulkzip mode"
    

    ''' <summary>
    ''' Private, as in Constants, so that no instance can be created.
    ''' </summary>
    Private Sub New()

    End Sub
End Class
End Namespace
