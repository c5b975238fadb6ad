' Keeps in one place the string names of the destination component's custom properties, with
' description text for several of them and one typed default value. Component-level names come
' first, then names used with columns, then the options whose names are full phrases. The private
' constructor prevents instantiation, so members are reached only as shared constants.
Namespace SalesForceDestination
    ''' <summary>
    ''' Common and destination related properties used to define the component behavior
    ''' </summary>
    Public NotInheritable Class CustomProperties
        ''' <summary>
        ''' The string value, not the constant's identifier, is the stored name: PropertyMode maps
        ''' to "DestinationMode" and PropertyUpsertExternalid to "UpsertExternalID".
        ''' </summary>
        Public Const PropertyDestinationObject As String = "DestinationObjectName"

        Public Const PropertyBatchSize As String = "BatchSize"

        Public Const PropertyAction As String = "Action"

        Public Const PropertyUpsertExternalid As String = "UpsertExternalID"

        Public Const PropertyMode As String = "DestinationMode"

        Public Const PropertyAssignmentRule As String = "AssignmentRule"

        Public Const PropertyAssignmentRuleId As String = "AssignmentRuleId"
        ''' <summary>
        ''' The paired description names lead, case and account as the objects that take an
        ''' assignment rule id.
        ''' </summary>
        Public Const PropertyAssignmentRuleIdDescription As String = "The assignment rule id for lead, case and account objects"

        ''' <summary>
        ''' These column names differ from every component-level name above, ExternalID included,
        ''' which is distinct from UpsertExternalID, so a lookup by string cannot confuse the two
        ''' groups.
        ''' </summary>
        Public Const PropertyColumnRelationshipname As String = "RelationshipName"

        Public Const PropertyColumnReferencetype As String = "ReferenceType"

        Public Const PropertyColumnExternalid As String = "ExternalID"

        Public Const PropertyColumnAvailableFields As String = "AvailableRefFields"

        Public Const UseLegacyOutputModeName As String = "UseLegacyOutputMode"
        Public Const UseLegacyOutputModeDescription As String = "Use multiple outputs and separate success results from error output"
        ''' <summary>
        ''' This is the only entry with a typed default; False leaves the multiple-output mode
        ''' described above turned off.
        ''' </summary>
        Public Const UseLegacyOutputModeDefaultValue As Boolean = False

        ''' <summary>
        ''' From here on the names are whole phrases with spaces and parentheses, and this option
        ''' has no default constant.
        ''' </summary>
        Public Const UseFileBufferInBulkMode As String = "Use File Based Buffer In Bulk Zip Mode"
        Public Const UseFileBufferInBulkModeDescription As String = "Set this option to true to store the temporary zip file created to send to SalesForce on disk instead of in memory"


        ''' <summary>
        ''' The description calls Parallel the default, but no constant here sets that value.
        ''' </summary>
        Public Const BulkJobConcurrencyMode As String = "Bulk Mode Job Concurrency Mode (Parallel or Serial)"
        Public Const BulkJobConcurrencyModeDescription As String = "This sets the processing mode of the salesforce bulk api job. Parallel is the default and should be left as parallel unless you have a reason to select Serial"

        Public Const BulkJobMonitorStatus As String = "Monitor the bulk batch and wait for results"
        ''' <summary>
        ''' Per the description, with monitoring off the success output carries the batch id instead
        ''' of a per-row id.
        ''' </summary>
        Public Const BulkJobMonitorStatusDescription As String = "Use this setting if you want to monitor each batch for the results of the rows being transferred. If this option is not selected, the ID outputted to the success output is the batch id."

        Public Const BulkModeTempDirectory As String = "Bulk Mode Temporary Directory"
        ''' <summary>
        ''' The fallback directory is stated only in this description; no default constant is
        ''' declared for it.
        ''' </summary>
        Public Const BulkModeTempDirectoryDescription As String = "Set this property to override the temporary directory (default of the current users personal folder) of where the zip files are created in bulkzip mode"


        Private Sub New()
        End Sub
    End Class
End Namespace
