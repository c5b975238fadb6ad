' Holds the fixed strings that the package-execution task shares: storage type labels, persisted
' property keys, the UI type name, a variable prefix and the task type. A stateless helper splits
' a catalog package path into its parts and can be called at any time.
Imports System.IO

Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace AdvancedExecutePackageTask

Public Class Constants
#Region "File Based Constants"
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedExecutePackage.ico"
#End Region

#Region "Storage Types"
    Public Const PROPERTY_STORAGETYPE_FILE_SYSTEM As String = "File System"
    Public Const PROPERTY_STORAGETYPE_INTEGRATION_SERVICES As String = "Integration Services Store"
    Public Const PROPERTY_STORAGETYPE_SQL_SERVER As String = "SQL Server"
#End Region

#Region "Property Name Constants"
    Public Const PROPERTY_CONNECTIONMANAGER As String = "ConnectionManager"
    Public Const PROPERTY_PACKAGE_PATH As String = "PackagePath"
    Public Const PROPERTY_PACKAGE_LOCATION As String = "PackageLocation"
    Public Const PROPERTY_MAPPINGS As String = "Mappings"
    Public Const PROPERTY_PACKAGE_PASSWORD As String = "PackagePassword"
    Public Const PropertyCatalogEnvironment As String = "CatalogEnvironment"
    Public Const PropertyCatalogExecutionMode As String = "CatalogExecutionMode"
    Public Const RunIn32BitMode As String = "RunIn32BitMode"
#End Region

    ''' <summary>
    ''' This is an assembly-qualified type name. Its type, assembly, version, culture and token
    ''' parts must all match the built UI assembly, or loading a type from this string fails.
    ''' </summary>
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedExecutePackageTask.UI.AdvancedExecutePackageUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const EnvironmentVariablePrefix As String = "$Environment::"


    'Task type string, hardcoded and should never change
    Public Const TASK_TYPE As String = "DTS100"

End Class

End Namespace

Public Class AdvancedExecuteShared
    Public Shared Function GetPackagePathArray(ByVal packagePath As String) As String()
        ' Only one leading backslash is dropped, so "\\a\b\c\d" keeps an empty first part, has
        ' five parts in total, and is rejected. Null input throws at StartsWith.
        If packagePath.StartsWith("\") Then packagePath = packagePath.Substring(1)
        Dim packageInfo As String() = packagePath.Split("\"c)
        ' "\SSISDB\F\P\Pkg.dtsx" gives SSISDB, F, P and Pkg.dtsx. A trailing backslash adds an
        ' empty fifth part and throws, while "a\\c\d" still passes with an empty second part.
        If packageInfo.Length <> 4 Then Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
        Return packageInfo
    End Function 'GetPackagePathArray
End Class 'AdvancedExecuteShared
