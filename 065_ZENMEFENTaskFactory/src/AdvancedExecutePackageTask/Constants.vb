' Holds the fixed strings for the package-execution task: an icon resource name, three
' storage-type labels, a set of property names, an assembly-qualified UI type name, a variable
' prefix and a task type.
Namespace AdvancedExecutePackageTask
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedExecutePackage.ico"
    ''' <summary>
    ''' Each of the three storage-type labels is a display string, not a path or a key.
    ''' </summary>
    Public Const PROPERTY_STORAGETYPE_FILE_SYSTEM As String = "File System"
    Public Const PROPERTY_STORAGETYPE_INTEGRATION_SERVICES As String = "Integration Services Store"
    Public Const PROPERTY_STORAGETYPE_SQL_SERVER As String = "SQL Server"

    Public Const PROPERTY_CONNECTIONMANAGER As String = "ConnectionManager"
    Public Const PROPERTY_PACKAGE_PATH As String = "PackagePath"
    Public Const PROPERTY_PACKAGE_LOCATION As String = "PackageLocation"
    Public Const PROPERTY_MAPPINGS As String = "Mappings"
    Public Const PROPERTY_PACKAGE_PASSWORD As String = "PackagePassword"
    Public Const PropertyCatalogEnvironment As String = "CatalogEnvironment"
    Public Const PropertyCatalogExecutionMode As String = "CatalogExecutionMode"
    Public Const RunIn32BitMode As String = "RunIn32BitMode"

    ''' <summary>
    ''' Uses the .NET assembly-qualified form: the full type name, then the assembly name, version,
    ''' culture and public key token, separated by commas.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedExecutePackageTask.UI.AdvancedExecutePackageUI," + _
            "ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    ''' <summary>
    ''' Ends in "::", the separator SSIS puts between a namespace and a variable name.
    ''' </summary>
    Public Const EnvironmentVariablePrefix As String = "$Environment::"
    ''' <summary>
    ''' Same value as the TaskType in the attribute on the process task.
    ''' </summary>
    Public Const TASK_TYPE As String = "DTS100"

End Class
End Namespace
