' Resolves SSIS catalog objects through a package connection manager. GetEnvironment chooses the
' folder and environment names, taking them either from a "folder\environment" name or from the
' folder segment of a catalog package path. It then walks the SSISDB catalog on the server that
' GetIsServer returns. GetIsServer wraps the connection's SqlConnection when there is one.
' Otherwise it builds an SMO Server from the data source name. GetPackagePathArray only accepts
' paths of exactly four segments.
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Management.IntegrationServices
Imports Microsoft.SqlServer.Management.Smo

Public Class AdvancedExecuteShared

    Public Shared Function GetEnvironment(environmentName As String, packagePath As String, connections As Connections, connectionManagerName As String) As EnvironmentInfo
        Dim catalogEnvironment As String = environmentName
        Dim environmentFolder As String
        ' For a name such as "Prod\Nightly", the folder is "Prod" and the environment is
        ' "Nightly". Only the first two parts are read, so "A\B\C" drops "C".
        If environmentName.Contains("\") Then
            Dim parts As String() = environmentName.Split("\"c)
            environmentFolder = parts(0)
            catalogEnvironment = parts(1)
        Else
            ' Without a folder in the name, the folder is segment 1 of the package path;
            ' "\SSISDB\Finance\Proj\Load.dtsx" gives "Finance".
            environmentFolder = GetPackagePathArray(packagePath)(1)
        End If

        ' The catalog is always looked up as "SSISDB", whatever the first segment of the package
        ' path says. Folders and environments are looked up by name through the collection
        ' indexers.
        Return GetIsServer(connections, connectionManagerName).Catalogs("SSISDB").Folders(environmentFolder).Environments(catalogEnvironment)

    End Function

    Public Shared Function GetIsServer(ByVal connections As Connections, ByVal connectionManager As String) As IntegrationServices
        ' get the connection manager from the collection in the local package
        Dim cn As ConnectionManager = connections(connectionManager)
        ' May be Nothing; both branches below handle that.
        Dim isConnection As System.Data.Common.DbConnection = SharedMethods.GetConnectionFromConnectionManager(cn)

        ' set an integrationservices object
        Dim isObject As IntegrationServices = Nothing

        ' if the connection manager is not null, then get a sql connection
        If Not isConnection Is Nothing Then
            ' TryCast gives Nothing for any connection that is not a SqlConnection, so those
            ' connections fall through to the server-name branch.
            Dim sqlConn As System.Data.SqlClient.SqlConnection = TryCast(isConnection, System.Data.SqlClient.SqlConnection)
            If sqlConn IsNot Nothing Then
                isObject = New IntegrationServices(sqlConn)
            End If
        End If

        ' if there is no sql connection, then use the server/catalog provided
        If isObject Is Nothing Then
            Dim serverName As String
            If isConnection IsNot Nothing Then
                serverName = isConnection.DataSource
            Else
                ' With no connection object, the server name is parsed from the connection string.
                ' The builder's indexer throws if there is no "Data Source" key.
                Dim builder As New System.Data.Common.DbConnectionStringBuilder()
                builder.ConnectionString = cn.ConnectionString
                serverName = CStr(builder("Data Source"))
            End If
            Dim packageServer As New Server(serverName)
            isObject = New IntegrationServices(packageServer)
        End If

        Return isObject
    End Function

    Public Shared Function GetPackagePathArray(packagePath As String) As String()

        ' A leading backslash is removed first, so "\SSISDB\F\P\K" splits into four parts, not
        ' five with an empty first one.
        If (packagePath.StartsWith("\")) Then
            packagePath = packagePath.Substring(1)
        End If
        Dim packagePathArray() As String = packagePath.Split(New Char() {"\"c})
        ' "F\P\K" has three parts and throws; "SSISDB\F\P\K" passes.
        If packagePathArray.Length <> 4 Then
            Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
        End If

        Return packagePathArray
    End Function


End Class
