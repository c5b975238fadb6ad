' Runs a child SSIS package from a parent package, loading it from the file system, from SQL
' Server through a connection manager, or from the SSISDB catalog, and moves values between the
' two through a list of mapping records. For file, SQL Server and in-process catalog packages,
' Execute loads the package, pushes mapped variables, parameters and connection strings into it,
' validates it, splices nugget components found in its data flows into real pipeline components,
' runs it and copies read-direction variables back. In the other catalog mode the package is
' started on the server instead: mappings go as execution parameters, and the task polls the
' execution and relays its messages as events. The task properties and the mapping list are
' written to and read from the task's own XML by SaveToXML and LoadFromXML.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Reflection
Imports ZENMEFEN.TaskFactory.DynamicData
Imports Microsoft.SqlServer.Management.IntegrationServices
Imports System.Threading
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper


Namespace AdvancedExecutePackageTask
    ''' <summary>
    ''' Control-flow task registered through DtsTask, whose attribute names the UI type that edits
    ''' it. It implements IDTSComponentPersist so it writes its own XML, which lets the mapping list
    ''' be stored next to the TaskProperty values.
    ''' </summary>
    <Runtime.InteropServices.Guid("37986CE7-1D86-41a2-B74F-45D5AC6FDD79")> _
    <DtsTask(TaskContact:="Advanced Execute Package Task; Sample Vendor, Inc; Task Factory (c) 2009-2016 Sample Vendor, Inc; http://www.samplevendor.example;support@samplevendor.example", TaskType:="DTS100", DisplayName:="TF Advanced Execute Package Task", UITypeName:="ZENMEFEN.TaskFactory.AdvancedExecutePackageTask.UI.AdvancedExecutePackageUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", Description:="Use the Advanced Execute Package to execute a child package using variable mappings to send or retrieve values", IconResource:="ZENMEFEN.TaskFactory.AdvancedExecutePackage.ico")> _
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Class AdvancedExecutePackageTask
        Inherits Task
        Implements Wrapper.ITaskSupportProject100, IDTSComponentPersist

#Region "Private Instance Variables"
        Private _Project As Wrapper.IDTSProject100
        ''' <summary>
        ''' Read by every mapping method. SourceObject always names the parent side (a parent
        ''' variable, a parent connection or an $Environment:: entry). TargetObject names the child
        ''' side (a child variable, a child connection, or a $Package:: or $Project:: parameter).
        ''' MappingType "Variable" or "Connection" selects the handling, and MappingDirection
        ''' matters only for Variable records.
        ''' </summary>
        Private _mappings As New List(Of MappingCollection.mappingRecord)
        ''' <summary>
        ''' Its format depends on PackageLocation: a file path for File_System, server\package-path
        ''' for SQL_Server, and \catalog\folder\project\package for SSIS_Catalog.
        ''' </summary>
        Private _packagePath As String = ""
        ''' <summary>
        ''' Backs NuggetPackageSaveLocation. When it is non-empty, child packages rewritten by
        ''' nugget splicing are also written to this folder as .dtsx files.
        ''' </summary>
        Private _packageNuggetLoadPath As String = ""
        Private _packagelocation As Enums.SSISStorageLocation
        Private _packagePassword As String = String.Empty
        ''' <summary>
        ''' Name of the parent connection manager. It is used to load SQL Server packages and to
        ''' reach the catalog server for catalog packages.
        ''' </summary>
        Private _connectionManager As String = String.Empty
        ''' <summary>
        ''' Either an environment name or folder\environment. Empty means no environment variables
        ''' are loaded and no environment reference is sent.
        ''' </summary>
        Private _catalogEnvironment As String = String.Empty
        ''' <summary>
        ''' Chooses between loading the catalog package and running it inside this process, or
        ''' starting it as a server-side catalog execution.
        ''' </summary>
        Private _catalogExecutionMode As Enums.SsisCatalogExecutionMode
        ''' <summary>
        ''' Passed as the 32-bit flag to the catalog Execute call, so it only affects server-side
        ''' catalog executions.
        ''' </summary>
        Private _runIn32BitMode As Boolean
#End Region

#Region "ITaskSupportProject100 Implementations"
        Public Sub SetProject(project As Wrapper.IDTSProject100) Implements Wrapper.ITaskSupportProject100.SetProject
            _Project = project
        End Sub
        Public Overrides Sub InitializeTask(connections As Connections, _
                                            variableDispenser As VariableDispenser, _
                                            events As IDTSInfoEvents, _
                                            log As IDTSLogging, _
                                            eventInfos As EventInfos, _
                                            logEntryInfos As LogEntryInfos, _
                                            refTracker As ObjectReferenceTracker)
            MyBase.InitializeTask(connections, variableDispenser, events, log, eventInfos, logEntryInfos, refTracker)
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Not marked TaskProperty. SaveToXML and LoadFromXML persist this list by hand as a
        ''' separate Mappings element. The setter replaces the list object, so code still holding
        ''' the old list no longer sees the task's mappings.
        ''' </summary>
        Property Mappings() As List(Of MappingCollection.mappingRecord)
            Get
                Return _mappings
            End Get
            Set(value As List(Of MappingCollection.mappingRecord))
                _mappings = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property PackagePath() As String
            Get
                Return _packagePath
            End Get
            Set(ByVal value As String)
                _packagePath = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property NuggetPackageSaveLocation() As String
            Get
                Return _packageNuggetLoadPath
            End Get
            Set(ByVal value As String)
                _packageNuggetLoadPath = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property PackageLocation() As Enums.SSISStorageLocation
            Get
                Return _packagelocation
            End Get
            Set(ByVal value As Enums.SSISStorageLocation)
                _packagelocation = value
            End Set
        End Property


        ''' <summary>
        ''' PasswordPropertyText masks the value in property grids. When it is non-empty, Execute
        ''' assigns it to the Application before loading, so password-protected child packages can
        ''' be opened.
        ''' </summary>
        <TaskProperty(), System.ComponentModel.PasswordPropertyText(True)> _
        Public Property PackagePassword() As String
            Get
                Return _packagePassword
            End Get
            Set(ByVal value As String)
                _packagePassword = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property ConnectionManager() As String
            Get
                Return _connectionManager
            End Get
            Set(ByVal value As String)
                _connectionManager = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property CatalogEnvironment() As String
            Get
                Return _catalogEnvironment
            End Get
            Set(ByVal value As String)
                _catalogEnvironment = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property CatalogExecutionMode() As Enums.SsisCatalogExecutionMode
            Get
                Return _catalogExecutionMode
            End Get
            Set(ByVal value As Enums.SsisCatalogExecutionMode)
                _catalogExecutionMode = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property RunIn32BitMode() As Boolean
            Get
                Return _runIn32BitMode
            End Get
            Set(value As Boolean)
                _runIn32BitMode = value
            End Set
        End Property

#End Region

#Region "Task Execution"
        ''' <summary>
        ''' Resolves PackagePath to a catalog PackageInfo. For "\SSISDB\Sales\Proj\Load.dtsx", the
        ''' leading backslash is stripped and the split gives four parts: folder "Sales", project
        ''' "Proj", package "Load.dtsx". Any other segment count throws.
        ''' </summary>
        Private Function GetPackageInfo(ByVal connections As Connections) As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo
            Dim name = PackagePath.Trim()
            If name.StartsWith("\") Then
                name = PackagePath.Substring(1)
            End If
            Dim paths = name.Split("\"c)

            If paths.Length <> 4 Then
                Throw New System.Exception("The path is invalid. Path should be catalog\folder\project\package")
            End If

            Dim folderName = paths(1)
            Dim projectName = paths(2)
            Dim packageName = paths(3)

            ' The first path segment is never read; the lookup always goes to the catalog named
            ' SSISDB on the server from the task's connection manager.
            Return GetIntegrationServices(connections).Catalogs("SSISDB").Folders(folderName).Projects(projectName).Packages(packageName)
        End Function

        Private Function GetIntegrationServices(ByVal connections As Connections) As Microsoft.SqlServer.Management.IntegrationServices.IntegrationServices
            Return AdvancedExecuteShared.GetIsServer(connections, _connectionManager)
        End Function

        ''' <summary>
        ''' Parses the path the same way as GetPackageInfo, downloads the project's bytes from the
        ''' catalog and opens them as an in-memory Project. It returns the package item whose
        ''' StreamName equals the last path segment, for example "Load.dtsx". If several match, the
        ''' last one wins; if none match, Nothing is returned.
        ''' </summary>
        Private Function LoadCatalogPackage(connections As Connections, connectionManagerName As String, catalogPath As String) As Package
            Dim name = catalogPath.Trim()
            If name.StartsWith("\") Then
                name = catalogPath.Substring(1)
            End If
            Dim paths = name.Split("\"c)

            If paths.Length <> 4 Then
                Throw New System.Exception("The path is invalid. Path should be catalog\folder\project\package")
            End If

            Dim folderName = paths(1)
            Dim projectName = paths(2)
            Dim packageName = paths(3)

            Dim catalogProject As Project = Project.OpenProject(New MemoryStream(AdvancedExecuteShared.GetIsServer(connections, connectionManagerName).Catalogs("SSISDB").Folders(folderName).Projects(projectName).GetProjectBytes()))

            Dim pkg As Package = Nothing
            For Each foundPackage As Package In From item In catalogProject.PackageItems Where item.StreamName = packageName Select item.Package
                pkg = foundPackage
            Next

            Return pkg
        End Function

        ''' <summary>
        ''' Server-side execution path. It builds the parameters and the environment reference,
        ''' starts the execution, then polls the catalog until the run completes while forwarding
        ''' new operation messages as events. The resulting DTSExecResult depends only on the final
        ''' server status.
        ''' </summary>
        Private Function ExecuteCatalogPackage(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, selectedEnvironment As EnvironmentInfo) As DTSExecResult
            Dim execResult As DTSExecResult
            Try
                Dim catalogPackage As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo = GetPackageInfo(connections)
                Dim executionParameters As Collection(Of Microsoft.SqlServer.Management.IntegrationServices.PackageInfo.ExecutionValueParameterSet) = CreateExecutionParameters(variableDispenser, selectedEnvironment)
                Dim environmentReference As EnvironmentReference = GetEnvironmentReference(catalogPackage, CatalogEnvironment)
                ' Execute only returns the new execution id. A Nothing environment reference
                ' starts the run without an environment.
                Dim executionId As Long = catalogPackage.Execute(RunIn32BitMode, environmentReference, executionParameters)
                Dim ssisCatalog As Catalog = GetIntegrationServices(connections).Catalogs("SSISDB")
                Dim processedMessageIds As New List(Of Long)

                Dim execution As ExecutionOperation = Nothing
                ' The new execution may not be listed yet right after Execute returns, so the
                ' Executions collection is refreshed every 50 ms until the id appears.
                Do While execution Is Nothing
                    Thread.Sleep(50)
                    ssisCatalog.Executions.Refresh()
                    execution = (From op In ssisCatalog.Executions Where op.Id = executionId Select op).FirstOrDefault()
                Loop

                ' Polls every 50 ms, relaying messages on each pass so the parent log follows the
                ' child run while it is still running.
                Do While Not execution.Completed
                    Thread.Sleep(50)
                    execution.Refresh()
                    ReportOperationMessages(catalogPackage, execution, ssisCatalog, processedMessageIds, componentEvents)
                Loop

                Dim status As Operation.ServerOperationStatus = execution.Status
                ' One last pass after completion picks up messages written between the final poll
                ' and the end of the run. processedMessageIds stops messages already relayed from
                ' being sent again.
                ReportOperationMessages(catalogPackage, execution, ssisCatalog, processedMessageIds, componentEvents)

                ' Only Success maps to DTSExecResult.Success; every other final status returns
                ' Failure.
                If status = Operation.ServerOperationStatus.Success Then
                    Return DTSExecResult.Success
                End If
                execResult = DTSExecResult.Failure
            Catch ex As Exception
                Dim retValue As Boolean = componentEvents.FireError(0, "ExecuteCatalogPackage", ex.ToString(), String.Empty, 0)
                execResult = DTSExecResult.Failure
            End Try

            Return execResult
        End Function

        ''' <summary>
        ''' Builds the catalog environment reference key. "Other\Prod" looks up reference "Prod" in
        ''' folder "Other". A plain "Prod" takes the folder from the second element of the package
        ''' path array. When that folder is the one holding the package's project, "." is used
        ''' instead of the name. Empty input or a Nothing package gives Nothing.
        ''' </summary>
        Private Function GetEnvironmentReference(catalogPackage As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo, environmentName As String) As EnvironmentReference
            Dim reference As EnvironmentReference
            If catalogPackage Is Nothing OrElse String.IsNullOrEmpty(environmentName) Then
                reference = Nothing
            Else
                Dim folderName As String
                Dim referenceName As String = environmentName
                If environmentName.Contains("\") Then
                    ' Only the first two parts are used, so "A\B\C" looks up reference "B" in
                    ' folder "A".
                    Dim parts = environmentName.Split("\"c)
                    folderName = parts(0)
                    referenceName = parts(1)
                Else
                    folderName = AdvancedExecuteShared.GetPackagePathArray(PackagePath)(1)
                End If

                If catalogPackage.Parent IsNot Nothing Then
                    If catalogPackage.Parent.Parent IsNot Nothing Then
                        ' The package's Parent is its project and Parent.Parent is the folder
                        ' containing that project. Example: PackagePath
                        ' "\SSISDB\Sales\Proj\Load.dtsx" with CatalogEnvironment "Prod" is looked
                        ' up as ("Prod", ".").
                        If folderName = catalogPackage.Parent.Parent.Name Then
                            folderName = "."
                        End If
                    End If
                End If

                Dim foundReference As EnvironmentReference = Nothing
                ' If the lookup throws for any reason, the reference stays Nothing and the
                ' execution starts without an environment.
                Try
                    foundReference = catalogPackage.Parent.References(referenceName, folderName)
                Catch ex As Exception
                End Try
                reference = foundReference
            End If

            Return reference
        End Function

        ''' <summary>
        ''' Turns each Variable mapping whose direction writes to the child into an execution
        ''' parameter. Read-only mappings are skipped, because this mode never copies values back:
        ''' Execute returns before RetrieveVariableMappings.
        ''' </summary>
        Private Function CreateExecutionParameters(variableDispenser As VariableDispenser, selectedEnvironment As EnvironmentInfo) As Collection(Of Microsoft.SqlServer.Management.IntegrationServices.PackageInfo.ExecutionValueParameterSet)
            Dim executionParameters As New Collection(Of Microsoft.SqlServer.Management.IntegrationServices.PackageInfo.ExecutionValueParameterSet)

            For Each m As MappingCollection.mappingRecord In Mappings
                If String.Compare(m.MappingType, "Variable", StringComparison.Ordinal) = 0 Then
                    Dim targetVariable As String = m.TargetObject
                    Dim sourceObject As String = m.SourceObject

                    If m.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse m.MappingDirection = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package Then
                        Dim parameterSet As New Microsoft.SqlServer.Management.IntegrationServices.PackageInfo.ExecutionValueParameterSet()
                        ' "$Package::BatchId" becomes parameter "BatchId" with ObjectType 30, and
                        ' "$Project::BatchId" becomes "BatchId" with ObjectType 20. A target with
                        ' neither prefix keeps its name and leaves ObjectType unset.
                        If m.TargetObject.ToString().Contains("$Package") Then
                            parameterSet.ObjectType = 30S
                            targetVariable = targetVariable.Replace("$Package::", "")
                        ElseIf m.TargetObject.ToString().Contains("$Project") Then
                            parameterSet.ObjectType = 20S
                            targetVariable = targetVariable.Replace("$Project::", "")
                        End If
                        parameterSet.ParameterName = targetVariable
                        ' The value comes from the parent variable, or from the loaded environment
                        ' when the source has the $Environment:: prefix.
                        parameterSet.ParameterValue = GetVariableOrEnvironmentVariable(sourceObject, variableDispenser, selectedEnvironment)
                        executionParameters.Add(parameterSet)
                    End If
                End If
            Next

            Return executionParameters
        End Function

        ''' <summary>
        ''' Relays catalog operation messages for one execution as parent events. It refreshes the
        ''' operation whose id matches the execution id and its message list on every call, so it
        ''' can be called repeatedly during polling.
        ''' </summary>
        Private Sub ReportOperationMessages(catalogPackage As Microsoft.SqlServer.Management.IntegrationServices.PackageInfo, execution As ExecutionOperation, ssisCatalog As Catalog, processedMessageIds As List(Of Long), componentEvents As IDTSComponentEvents)
            Dim operations = From op In ssisCatalog.Operations Where op.Id = execution.Id Select op

            For Each currentOperation As Operation In operations
                currentOperation.Refresh()
                currentOperation.Messages.Refresh(True)

                ' Messages go out in MessageTime order. Each message id is recorded in the shared
                ' list on first sight, so repeated calls emit each message once.
                For Each message As OperationMessage In currentOperation.Messages.OrderBy(Function(msg) msg.MessageTime)
                    If Not processedMessageIds.Contains(message.Id) Then
                        processedMessageIds.Add(message.Id)
                        Dim messageType As Short? = message.MessageType

                        ' Message type 110 is raised as a warning and types 120 and 130 as errors.
                        ' Everything else, including a Nothing type, goes out as information.
                        If messageType = 110 Then
                            componentEvents.FireWarning(0, catalogPackage.Name, message.Message, String.Empty, 0)
                        ElseIf messageType = 120 OrElse messageType = 130 Then
                            Dim retValue As Boolean = componentEvents.FireError(0, catalogPackage.Name, message.Message, String.Empty, 0)
                        Else
                            componentEvents.FireInformation(0, catalogPackage.Name, message.Message, String.Empty, 0, False)
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Main entry point. It loads the child according to PackageLocation (catalog packages in
        ''' server mode are handed to ExecuteCatalogPackage and return early), then applies
        ''' mappings, validates and splices nuggets, runs the child and reads variables back. Any
        ''' exception along the way is reported once and turns the result into Failure.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult

            Dim execResult As DTSExecResult = Nothing
            ' The wrapper around the parent's event interface is passed wherever the child takes
            ' an events sink: loading, validation, nugget loading and execution.
            Dim nullableDataEventWrapper As New EventDataWrapper(componentEvents)
            ' Only set for catalog packages with a CatalogEnvironment. For other locations it
            ' stays Nothing, so any $Environment:: mapping fails in
            ' GetVariableOrEnvironmentVariable.
            Dim ssisEnvironmentVars As EnvironmentInfo = Nothing
            Dim inProcessProject As Project = Nothing

            '<-Actually do the execution
            Try
                Dim app As New Application
                Dim pkg As Package = Nothing
                componentEvents.FireInformation(0, "Executing Package: ", PackagePath, "", 0, Nothing)

                ' The password must be on the Application before LoadPackage or LoadFromSqlServer2
                ' is called, or protected packages cannot be opened.
                If Not String.IsNullOrEmpty(PackagePassword) Then
                    app.PackagePassword = PackagePassword
                End If

                If PackageLocation = Enums.SSISStorageLocation.File_System Then
                    Try
                        pkg = app.LoadPackage(PackagePath, nullableDataEventWrapper)
                    Catch ex As Exception
                        Throw New Exception("Could not load package '" & PackagePath & "'. Error was '" & ex.Message)
                    End Try
                ElseIf PackageLocation = Enums.SSISStorageLocation.SQL_Server Then
                    Dim conman As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = connections(_connectionManager)
                    ' "MYSRV\Maint\Nightly" gives packageName "Maint\Nightly". The first segment
                    ' is only used to compute that offset; the server actually contacted comes
                    ' from the connection manager. A path without a backslash makes Substring
                    ' throw, and the outer catch reports it.
                    Dim serverName As String = PackagePath.Substring(0, PackagePath.IndexOf("\", StringComparison.Ordinal))
                    Dim packageName As String = PackagePath.Substring(serverName.Length + 1)
                    Dim sqlConnection As Object = Nothing
                    Try
                        ' The connection is released in Finally only if it was acquired, whether
                        ' or not the load succeeded.
                        sqlConnection = conman.AcquireConnection(Nothing)
                        pkg = app.LoadFromSqlServer2(packageName, sqlConnection, nullableDataEventWrapper)
                    Catch ex As Exception
                        Throw New Exception("Could not load package '" & packageName & "'. Error was '" & ex.Message)
                    Finally
                        If sqlConnection IsNot Nothing Then
                            conman.ReleaseConnection(sqlConnection)
                        End If
                    End Try
                ElseIf PackageLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
                    Try

                        ' The environment is loaded before the mode is chosen, so $Environment::
                        ' sources resolve in both catalog modes.
                        If Not String.IsNullOrEmpty(CatalogEnvironment) Then
                            ssisEnvironmentVars = AdvancedExecuteShared.GetEnvironment(CatalogEnvironment, PackagePath, connections, ConnectionManager)
                        End If


                        If CatalogExecutionMode = Enums.SsisCatalogExecutionMode.InProcess Then
                            pkg = LoadCatalogPackage(connections, _connectionManager, PackagePath)

                            ' The catalog package is rebuilt inside a fresh temporary project with
                            ' copied connection managers and project parameters. The package that
                            ' runs is taken from that project's only item, so $Project:: mappings
                            ' can target inProcessProject.
                            inProcessProject = CreateInProcessProject(connections, pkg)

                            pkg = inProcessProject.PackageItems(0).Package
                        Else
                            ' Server mode returns here, skipping connection mappings, validation,
                            ' nugget splicing and the read-back of variables.
                            execResult = ExecuteCatalogPackage(connections, variableDispenser, componentEvents, ssisEnvironmentVars)
                            Return execResult
                        End If
                    Catch ex As Exception
                        ' Every catalog failure is rethrown with the package path added. Messages
                        ' containing 0x800C0006 get an explanatory text about a file that could
                        ' not be opened or parsed as XML.
                        If ex.Message.Contains("0x800C0006") Then
                            Throw New Exception("Could not load package '" & PackagePath & "' due to error 0x800C0006 'The system cannot locate the object specified.' This occurs when loading a package and the file cannote be opened or loaded correctly into the XML document. This can be the result of specifying an incorrect file name when calling LoadPackage or the specified XML file has an incorrect format.")
                        Else
                            Throw New Exception(String.Format("Could not load package '" & PackagePath & "' due to error: {0}.", ex.Message))
                        End If
                    End Try
                End If

                ' Order matters: values and connection strings are set first, so validation and
                ' nugget splicing see the mapped values, and the run uses the rewritten package.
                SetVariableMappings(pkg, variableDispenser, ssisEnvironmentVars, inProcessProject)
                SetProjectAndl2pConnectionManagers(connections, pkg)
                ValidatePackage(pkg, componentEvents, connections, nullableDataEventWrapper)
                ' Forces the child's own event handlers on before it runs.
                pkg.DisableEventHandlers = False

                ' Runs with no parent connections or variables, so the child only sees values
                ' copied in by the mapping steps. Its events are routed through the wrapper.
                execResult = pkg.Execute(Nothing, Nothing, nullableDataEventWrapper, Nothing, Nothing)

                ' Each error recorded on the child is forwarded as a parent error. The result from
                ' pkg.Execute is returned unchanged.
                For Each dtsError As DtsError In pkg.Errors
                    componentEvents.FireError(0, "Execute", "Execute Package Failed Error: " & dtsError.Description, String.Empty, 0)
                Next

                ' Runs whether the child succeeded or failed, so parent variables receive whatever
                ' values the child left behind.
                RetrieveVariableMappings(pkg, variableDispenser)

            Catch generalException As Exception
                Dim retValue As Boolean = componentEvents.FireError(0, "Execute", generalException.ToString(), String.Empty, 0)
                execResult = DTSExecResult.Failure
            End Try

            Return execResult
        End Function

        ''' <summary>
        ''' For every Connection mapping, the child connection named by TargetObject takes the
        ''' connection string of the parent connection named by SourceObject. Example: a parent
        ''' "StagingDb" mapped to a child "Target" makes the child's "Target" point where the
        ''' parent's "StagingDb" points.
        ''' </summary>
        Private Sub SetProjectAndl2pConnectionManagers(connections As Connections, ByRef pkg As Package)
            'set the connectionStrings based on the connection mappings
            'loop thru mappings
            For Each m As MappingCollection.mappingRecord In Mappings
                If String.Compare(m.MappingType, "Connection", StringComparison.Ordinal) = 0 Then
                    pkg.Connections(m.TargetObject).ConnectionString = connections(m.SourceObject).ConnectionString
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies child values back after the run. For Read and Read-and-Write mappings, the child
        ''' variable named by TargetObject is written into the parent variable named by SourceObject
        ''' through the variable dispenser.
        ''' </summary>
        Private Sub RetrieveVariableMappings(pkg As Package, variableDispenser As VariableDispenser)
            'prepare to retrieve variables from child package
            'loop thru mappings
            For Each m As MappingCollection.mappingRecord In Mappings
                If String.Compare(m.MappingType, "Variable", StringComparison.Ordinal) = 0 Then
                    'find variable and set it to value
                    Try
                        Dim packageVariableName As String = m.TargetObject
                        Dim childVariableName As String = m.SourceObject

                        Select Case m.MappingDirection

                            ' Example: TargetObject "User::RowCount" with SourceObject
                            ' "User::LoadedRows" sets the parent's LoadedRows to the child's
                            ' RowCount value.
                            Case Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package, Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package
                                SharedMethods.SetVariable(variableDispenser, childVariableName, pkg.Variables(packageVariableName).Value)

                            Case Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package
                                'no action is needed

                        End Select
                    Catch ex As Exception
                        ' The first failing mapping stops the loop. The exception names both ends,
                        ' the package path and the direction text.
                        Throw New System.Exception($"Failed to map variable {m.SourceObject} to {m.TargetObject} for package {_packagePath} [Mapping Type={m.MappingDirectionText}]. Error: {ex.Message}")
                    End Try
                End If
            Next
        End Sub

        Private Sub SetVariableMappings(ByRef pkg As Package, variableDispenser As VariableDispenser)

            For Each m As MappingCollection.mappingRecord In Mappings

                If String.Compare(m.MappingType, "Variable", StringComparison.Ordinal) = 0 Then

                    Dim targetVariable As String = String.Empty
                    Dim sourceObject As String = String.Empty
                    Try
                        targetVariable = m.TargetObject
                        sourceObject = m.SourceObject

                        Select Case m.MappingDirection
                            Case Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package, Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package
                                If Not m.TargetObject.Contains("$Package") AndAlso Not m.TargetObject.Contains("$Project") Then
                                    pkg.Variables(targetVariable).Value = SharedMethods.GetVariable(variableDispenser, sourceObject)
                                Else
                                    If targetVariable.Contains("$Package") Then
                                        targetVariable = targetVariable.Replace("$Package::", "")
                                    End If
                                    pkg.Parameters(targetVariable).Value = SharedMethods.GetVariable(variableDispenser, sourceObject)
                                End If


                        End Select

                    Catch ex As Exception
                        Throw New System.Exception($"Failed to map variable {m.SourceObject} to {m.TargetObject} for package {_packagePath} [Mapping Type={m.MappingDirectionText}]. Error: {ex.Message}")
                    End Try

                End If
            Next
        End Sub

        ''' <summary>
        ''' Resolves a mapping source. "$Environment::ConnStr" looks up "ConnStr" in the loaded
        ''' environment and throws if there is no environment or no such variable. Any other name is
        ''' read from the parent through the variable dispenser.
        ''' </summary>
        Private Function GetVariableOrEnvironmentVariable(sourceVariable As String, variableDispenser As VariableDispenser, selectedEnvironment As EnvironmentInfo) As Object
            Dim returnValue As Object

            If sourceVariable.Contains("$Environment::") Then
                If selectedEnvironment IsNot Nothing Then
                    Dim environmentVar = selectedEnvironment.Variables(sourceVariable.Replace("$Environment::", ""))
                    If environmentVar IsNot Nothing Then
                        returnValue = environmentVar.Value
                    Else
                        Throw New Exception($"An environment variable '{sourceVariable}' was mapped, but was not found in environment '{selectedEnvironment.Name}'.")
                    End If
                Else
                    Throw New Exception("An environment variable was mapped but the environment could not be loaded. Verify the environment has been configured for use.")
                End If
            Else
                returnValue = SharedMethods.GetVariable(variableDispenser, sourceVariable)
            End If

            Return returnValue
        End Function

        ''' <summary>
        ''' Pushes parent values into the child before validation. Only Variable mappings with a
        ''' writing direction are handled. Each target is routed to a child variable, a package
        ''' parameter or a temporary project parameter, and every value goes through
        ''' GetVariableOrEnvironmentVariable so $Environment:: sources work.
        ''' </summary>
        Private Sub SetVariableMappings(ByRef pkg As Package, variableDispenser As VariableDispenser, selectedEnvironment As EnvironmentInfo, inProcessProject As Project)

            For Each m As MappingCollection.mappingRecord In Mappings

                If String.Compare(m.MappingType, "Variable", StringComparison.Ordinal) = 0 Then


                    Dim targetVariable As String = String.Empty
                    Dim sourceObject As String = String.Empty
                    Try

                        targetVariable = m.TargetObject
                        sourceObject = m.SourceObject

                        Select Case m.MappingDirection
                            Case Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package, Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package

                                ' A target with neither prefix is a child variable. "$Package::X"
                                ' is stripped to the package parameter "X".
                                If Not m.TargetObject.Contains("$Package") AndAlso Not m.TargetObject.Contains("$Project") Then
                                    pkg.Variables(targetVariable).Value = GetVariableOrEnvironmentVariable(sourceObject, variableDispenser, selectedEnvironment)
                                Else
                                    If targetVariable.Contains("$Package") Then
                                        targetVariable = targetVariable.Replace("$Package::", "")
                                    End If

                                    'check if targetVariable contains "$Project::" prefix
                                    If targetVariable.Contains("$Project") AndAlso inProcessProject IsNot Nothing Then
                                        targetVariable = targetVariable.Replace("$Project::", "")
                                        inProcessProject.Parameters(targetVariable).Value = GetVariableOrEnvironmentVariable(sourceObject, variableDispenser, selectedEnvironment)
                                    Else
                                        pkg.Parameters(targetVariable).Value = GetVariableOrEnvironmentVariable(sourceObject, variableDispenser, selectedEnvironment)
                                    End If

                                End If
                        End Select

                    Catch ex As Exception
                        ' Wraps the first failure with the mapping's names, the package path and
                        ' the direction, and stops processing.
                        Throw New System.Exception($"Failed to map variable {m.SourceObject} to {m.TargetObject} for package {_packagePath} [Mapping Type={m.MappingDirectionText}]. Error: {ex.Message}")
                    End Try

                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds an in-memory project holding only the given package, so it can run in this
        ''' process with the catalog project's connection managers and project parameters. A second
        ''' copy of the catalog project is opened only as the source of those connection managers
        ''' and parameters.
        ''' </summary>
        Private Function CreateInProcessProject(connections As Connections, pkg As Package) As Project
            Dim pathString As String() = AdvancedExecuteShared.GetPackagePathArray(PackagePath)
            Dim folderName As String = pathString(1)
            Dim projectName = pathString(2)
            Dim packageName = pathString(3)

            Dim project As Project = Project.OpenProject(New MemoryStream(AdvancedExecuteShared.GetIsServer(connections, ConnectionManager).Catalogs("SSISDB").Folders(folderName).Projects(projectName).GetProjectBytes()))

            Dim tempProject As Project

            Dim tempProjectXML As String

            Using projectStream As New MemoryStream()
                tempProject = Project.CreateProject(projectStream)
                tempProject.Name = "Task Factory InProcess Execution"

                tempProjectXML = String.Empty

                ' Calls the runtime's non-public DereferencePackage through reflection, on a type
                ' named with a fixed assembly version, to detach pkg from the project it was
                ' loaded from before it is added to the temporary one.
                Dim dereferencedPackage = Type.GetType("Microsoft.SqlServer.Dts.Runtime.Interop.ProjectInterop, Microsoft.SqlServer.ManagedDTS, Version=14.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91").GetMethod("DereferencePackage", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(pkg.Project, New Object() {pkg})

                ' Sets the package's protection level before it is added to the temporary project
                ' and serialized.
                pkg.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey


                tempProject.PackageItems.Add(pkg, packageName)

                ' The XML is taken before the connection managers are copied, so it still holds
                ' the original connection manager IDs that the loop below rewrites.
                pkg.SaveToXML(tempProjectXML, Nothing)

                ' add connection managers
                For Each cm As ConnectionManagerItem In project.ConnectionManagerItems
                    ' Each copy keeps the creation name, stream name, name and connection string.
                    ' The new manager gets a new ID, so every occurrence of the old ID in the
                    ' package XML is replaced with it.
                    Dim tempCm = tempProject.ConnectionManagerItems.Add(cm.ConnectionManager.CreationName, cm.StreamName)
                    tempCm.ConnectionManager.Name = cm.ConnectionManager.Name
                    tempCm.ConnectionManager.ConnectionString = cm.ConnectionManager.ConnectionString
                    tempProjectXML = tempProjectXML.Replace(cm.ConnectionManager.ID, tempCm.ConnectionManager.ID)
                Next
                ' Reloading after all replacements points the package's references to the copied
                ' connection managers.
                tempProject.PackageItems(0).Package.LoadFromXML(tempProjectXML, Nothing)

                'add project parameters
                For Each projectParameter As Parameter In project.Parameters
                    ' Project parameters are copied with name, type and value. SetVariableMappings
                    ' can later overwrite them for $Project:: mappings.
                    tempProject.Parameters.Add(projectParameter.Name, projectParameter.DataType).Value = projectParameter.Value
                Next

                tempProject.Save()
            End Using

            Return tempProject
        End Function

        ''' <summary>
        ''' Runs the licensing check for this task before delegating to the base validation.
        ''' </summary>
        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
            Licensing.CheckLicense("IsAdvancedExecutePackageTaskEnabled")
            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
        End Function

#End Region

#Region "XML Task Persistence"
        ''' <summary>
        ''' Restores the task from its XML element. A differently named element throws. Properties
        ''' are loaded by PropertyPersister, and the mapping records are rebuilt from every Mapping
        ''' child of each Mappings element.
        ''' </summary>
        Private Sub LoadFromXML(node As Xml.XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            If node.Name <> "AdvancedExecutePackageTask" Then
                Throw New System.Exception($"Unexpected task element when loading task - {NameOf(AdvancedExecutePackageTask)}.")
            End If

            PropertyPersister.LoadFromXML(Me, node, infoEvents)

            Dim mLoadNodes As Xml.XmlNodeList = node.GetElementsByTagName("Mappings")
            ' Cleared first so loading replaces the mappings instead of adding to any already
            ' present.
            Mappings.Clear()
            For Each m As Xml.XmlNode In mLoadNodes
                For Each childNode As Xml.XmlElement In m.ChildNodes()
                    If String.Compare(childNode.Name, "Mapping", StringComparison.Ordinal) = 0 Then
                        Dim record As New MappingCollection.mappingRecord
                        record.TargetObject = childNode.Attributes.GetNamedItem("TargetObject").Value.ToString()
                        record.SourceObject = childNode.Attributes.GetNamedItem("SourceObject").Value.ToString()
                        record.MappingType = childNode.Attributes.GetNamedItem("MappingType").Value.ToString()

                        If record.MappingType = "Variable" Then
                            ' An empty direction leaves the default. CType converts a numeric
                            ' string such as "2". A name such as
                            ' "Write_Variable_To_Child_Package", as SaveToXML writes it, makes
                            ' CType throw, and Enum.Parse then reads the name. Non-Variable
                            ' records never read the attribute.
                            If childNode.Attributes.GetNamedItem("MappingDirection").Value.Length > 0 Then
                                Try
                                    record.MappingDirection = CType(childNode.Attributes.GetNamedItem("MappingDirection").Value, Enums.AdvancedPackageMappingDirection)
                                Catch ex As Exception
                                    record.MappingDirection = CType([Enum].Parse(GetType(Enums.AdvancedPackageMappingDirection), childNode.Attributes.GetNamedItem("MappingDirection").Value), Enums.AdvancedPackageMappingDirection)
                                End Try
                            End If

                        End If
                        Mappings.Add(record)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Writes the properties through PropertyPersister, then adds a Mappings element with one
        ''' Mapping element per record, and appends the result to the document.
        ''' </summary>
        Private Sub SaveToXML(doc As Xml.XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            'Here we are saving all the properties to the XML
            Dim element As Xml.XmlElement = PropertyPersister.SaveToXML(Me, doc)

            Dim mSaveNode = doc.CreateElement("Mappings")
            element.AppendChild(mSaveNode)

            ' Each record becomes a Mapping element with TargetObject, SourceObject,
            ' MappingDirection and MappingType attributes, the form LoadFromXML reads back.
            For Each m As MappingCollection.mappingRecord In Mappings
                Dim mappingNode = doc.CreateElement("Mapping")

                Dim mappingAttribute = doc.CreateAttribute("TargetObject")
                mappingAttribute.Value = m.TargetObject
                Dim result = mappingNode.Attributes.Append(mappingAttribute)

                mappingAttribute = doc.CreateAttribute("SourceObject")
                mappingAttribute.Value = m.SourceObject
                result = mappingNode.Attributes.Append(mappingAttribute)


                mSaveNode.AppendChild(mappingNode)

                mappingAttribute = doc.CreateAttribute("MappingDirection")
                ' The enum is written by name, which LoadFromXML handles through its Enum.Parse
                ' fallback.
                mappingAttribute.Value = m.MappingDirection.ToString
                result = mappingNode.Attributes.Append(mappingAttribute)

                Dim mmNode2 As Xml.XmlNode = mSaveNode.AppendChild(mappingNode)

                mappingAttribute = doc.CreateAttribute("MappingType")
                mappingAttribute.Value = m.MappingType
                result = mappingNode.Attributes.Append(mappingAttribute)
                Dim mmNode3 As Xml.XmlNode = mSaveNode.AppendChild(mappingNode)

            Next

            'and adding all those changes to the document
            Dim sourceElement As Xml.XmlNode = doc.AppendChild(element)
        End Sub
#End Region

#Region "Set Values"

        ''' <summary>
        ''' Reads a nugget component's custom property holding serialized SimpleMapping records and
        ''' turns it into a dictionary. With isSourceKey False, Target is the key and Source the
        ''' value. Records with an empty TargetObject, or "&lt;ignore&gt;" on the key side, are
        ''' skipped. An empty property gives Nothing, not an empty dictionary. A duplicate key makes
        ''' Add throw.
        ''' </summary>
        Private Function CreateValuesDictionary(component As IDTSComponentMetaData100, name As String, Optional isSourceKey As Boolean = True) As Dictionary(Of String, String)

            Dim mapping As String = component.CustomPropertyCollection(name).Value.ToString()

            Dim valuesDic As Dictionary(Of String, String) = Nothing
            If Not String.IsNullOrEmpty(mapping) Then
                valuesDic = New Dictionary(Of String, String)
                Dim mappingsList As List(Of SimpleMapping) = Nothing
                mappingsList = SharedMethods.DeserializeListObject(Of SimpleMapping)(mapping)

                For Each m2 As SimpleMapping In mappingsList
                    If Not String.IsNullOrEmpty(m2.TargetObject) Then
                        If isSourceKey Then
                            If m2.SourceObject <> "<ignore>" Then
                                valuesDic.Add(m2.SourceObject, m2.TargetObject)
                            End If
                        Else
                            If m2.TargetObject <> "<ignore>" Then
                                valuesDic.Add(m2.TargetObject, m2.SourceObject)
                            End If
                        End If

                    End If
                Next
            End If

            Return valuesDic
        End Function

        ''' <summary>
        ''' Validates the child against its own variables. On failure, every recorded error is
        ''' raised under PackagePath and an exception ends the run. On success, the nugget splicing
        ''' walk starts with the package as both root and first container.
        ''' </summary>
        Private Sub ValidatePackage(pkg As Package, componentEvents As IDTSComponentEvents, connections As Connections, Optional lEvent As EventDataWrapper = Nothing)
            If pkg.Validate(connections, pkg.Variables, Nothing, Nothing) <> DTSExecResult.Success Then
                For Each dtsError As DtsError In pkg.Errors
                    Dim retValue As Boolean = componentEvents.FireError(0, PackagePath, dtsError.Description, "", 0)
                Next
                Throw New System.Exception("Could not validate package '" & PackagePath & ".")
            Else
                ValidateChildPackages(pkg, pkg, componentEvents, lEvent)
            End If
        End Sub

        ''' <summary>
        ''' Recursively walks a container's executables. In every data flow it replaces each nugget
        ''' component with the data flow taken from the nugget's own package, mapping columns
        ''' across, and optionally saves the rewritten package. mainADOPackage stays the root
        ''' package throughout, supplying connections and receiving parameters.
        ''' </summary>
        Private Sub ValidateChildPackages(mainADOPackage As Package, executableSource As IDTSSequence, componentEvents As IDTSComponentEvents, Optional lEvent As EventDataWrapper = Nothing)

            Dim app As Application = New Application

            Dim exeEnum As ExecutableEnumerator
            exeEnum = executableSource.Executables.GetEnumerator()
            Do While exeEnum.MoveNext
                Dim e As Executable = exeEnum.Current
                Dim t As TaskHost = Nothing
                ' A failed cast leaves t as Nothing, and the executable is then treated as a
                ' container.
                Try
                    t = CType(e, TaskHost)
                Catch
                End Try
                If t Is Nothing Then
                    ' Containers with children are walked recursively with a fresh Application, so
                    ' nested data flows are also processed.
                    Dim sequence As IDTSSequence = CType(e, IDTSSequence)
                    If sequence.Executables.Count > 0 Then
                        ValidateChildPackages(mainADOPackage, sequence, componentEvents, lEvent)
                    End If
                Else
                    If TypeOf t.InnerObject Is MainPipe Then
                        Dim mainPipeLine As MainPipe = CType(t.InnerObject, MainPipe)

                        ' Nugget components are matched by class id and name, then copied into a
                        ' list. That keeps iteration independent of the pipeline's component
                        ' collection, which is modified later.
                        Dim currentDataNuggets As List(Of IDTSComponentMetaData100) = New List(Of IDTSComponentMetaData100)(DynamicFlowHelper.FindMatchingComponents(mainPipeLine, "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}", "ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget", True))

                        Dim removedObjectID As New List(Of Integer)

                        Dim readPackagesToWrite As New Dictionary(Of String, Package)

                        If currentDataNuggets.Any() Then

                            For Each component As IDTSComponentMetaData100 In currentDataNuggets

                                ' Both dictionaries are keyed by the mapping's TargetObject and
                                ' are Nothing when the property is empty.
                                Dim connectionManagerMappingDictionary As Dictionary(Of String, String) = CreateValuesDictionary(component, "ConnectionManagerMappings", False)
                                Dim variableMappingList As Dictionary(Of String, String) = CreateValuesDictionary(component, "VariableMappings", False)

                                Dim upstreamComponent = DynamicFlowHelper.FindDynamicFlowUpstreamOutput(mainPipeLine, component)
                                Dim dataflownuggetTransform = DynamicFlowHelper.FindDynamicFlowDownflowInput(mainPipeLine, component)

                                Dim nuggetPassword As String = component.CustomPropertyCollection("DataFlowNuggetPackagePassword").Value.ToString()

                                ' Assigned only when the nugget has a password. It stays on this
                                ' Application for later nuggets in the same data flow.
                                If Not String.IsNullOrEmpty(nuggetPassword) Then
                                    app.PackagePassword = nuggetPassword
                                End If

                                Dim nuggetPackagePath As String = component.CustomPropertyCollection("DataFlowNuggetPackage").Value.ToString()
                                Dim nuggetPackageLocation As Enums.SSISStorageLocation = CInt(component.CustomPropertyCollection("PackageLocation").Value)
                                Dim dataflownuggetPackage As Package = Nothing
                                If nuggetPackageLocation = Enums.SSISStorageLocation.File_System Then
                                    dataflownuggetPackage = app.LoadPackage(nuggetPackagePath, lEvent)
                                ElseIf nuggetPackageLocation = Enums.SSISStorageLocation.SQL_Server Then
                                    ' SQL Server and catalog nuggets are reached through a
                                    ' connection manager of the root package, taken from the
                                    ' component's first runtime connection.
                                    Dim conman As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = mainADOPackage.Connections(component.RuntimeConnectionCollection(0).ConnectionManagerID)
                                    Dim serverName As String = nuggetPackagePath
                                    Dim sqlConnection As Object = conman.AcquireConnection(Nothing)
                                    Try
                                        dataflownuggetPackage = app.LoadFromSqlServer2(serverName, sqlConnection, lEvent)
                                    Finally
                                        conman.ReleaseConnection(sqlConnection)
                                    End Try
                                ElseIf nuggetPackageLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
                                    dataflownuggetPackage = LoadCatalogPackage(mainADOPackage.Connections, component.RuntimeConnectionCollection(0).ConnectionManagerID, nuggetPackagePath)
                                End If

                                ' The DataFlowTaskID property selects which data flow inside the
                                ' nugget package is spliced in.
                                Dim dataflowTask As TaskHost = CType(dataflownuggetPackage.Executables(component.CustomPropertyCollection("DataFlowTaskID").Value), TaskHost)
                                Dim dataflowContainer As MainPipe = CType(dataflowTask.InnerObject, MainPipe)

                                Dim dataFlowupstreamComponent = DynamicFlowHelper.FindStartOutput(dataflowContainer)
                                Dim dataFlowdownstreamComponent = DynamicFlowHelper.FindStartInput(dataflowContainer)

                                Dim dataFlowtransformComponent = DynamicFlowHelper.FindEnd(dataflowContainer)
                                DynamicFlowHelper.FindEndOutput(dataflowContainer)

                                Dim inputColumnMappingDictionary As New Dictionary(Of String, String)
                                Dim selectColumnMappingDictionary As New Dictionary(Of String, String)

                                Dim outputRenamingDictionary As New Dictionary(Of String, String)

                                ' For each nugget input column carrying a MappedColumnID, the
                                ' nugget's start output column is mapped to the reference of the
                                ' matching column upstream in the parent flow.
                                For Each input As IDTSInputColumn100 In component.InputCollection(0).InputColumnCollection

                                    Dim customprops = input.CustomPropertyCollection
                                    Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customprops, "MappedColumnID")

                                    If prop IsNot Nothing Then
                                        If prop.Value.ToString().Length > 0 Then

                                            Dim outcol = dataFlowupstreamComponent.OutputColumnCollection(DynamicFlowHelper.GetColumnNameFromRefID(prop.Value.ToString()))

                                            Dim upstreamInputCol As IDTSOutputColumn100 = Nothing
                                            Dim upstreamInputColumnLineageID = String.Empty
                                            Try
                                                ' A missing upstream output column throws, and the
                                                ' empty catch sends the lookup to the virtual-input
                                                ' search below.
                                                upstreamInputCol = upstreamComponent.OutputColumnCollection(input.Name)
                                                upstreamInputColumnLineageID = upstreamInputCol.IdentificationString
                                            Catch
                                            End Try

                                            ' When the upstream component has no output column of
                                            ' that name, its inputs' virtual columns are searched
                                            ' by name instead.
                                            If upstreamInputCol Is Nothing Then
                                                For Each inputUpstream As IDTSInput100 In upstreamComponent.Component.InputCollection
                                                    Dim virtualInput As IDTSVirtualInputColumn100 = FindVirtualInputByName(inputUpstream.GetVirtualInput().VirtualInputColumnCollection, input.Name)
                                                    If virtualInput IsNot Nothing Then
                                                        ' The parenthesized number in the identification
                                                        ' string is swapped for the lineage ID. An
                                                        ' identification string ending in "(7)" for a column
                                                        ' whose LineageID is 42 becomes one ending in
                                                        ' "(42)".
                                                        upstreamInputColumnLineageID = Regex.Replace(virtualInput.IdentificationString, "\(\-?[0-9]+\)", "(" & virtualInput.LineageID & ")") 'our RefId's required lineageID
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            ' An input column found nowhere upstream ends the walk
                                            ' with an exception naming the column and the nugget
                                            ' package.
                                            If String.IsNullOrEmpty(upstreamInputColumnLineageID) Then
                                                Throw New Exception(String.Format("Could not find output column '{0}' in the output. Most likely because it was not setup as an input column in '{1}'.", input.Name, nuggetPackagePath))
                                            End If

                                            inputColumnMappingDictionary.Add(outcol.IdentificationString, upstreamInputColumnLineageID)
                                            ' With a synchronous nugget output, the start output
                                            ' column is also mapped to the nugget's own input
                                            ' column reference.
                                            If component.OutputCollection(0).SynchronousInputID > 0 Then
                                                selectColumnMappingDictionary.Add(outcol.IdentificationString, input.IdentificationString)
                                            End If

                                        End If
                                    End If
                                Next


                                ' For each nugget output column carrying an OutputColumnName,
                                ' finds the column with that name at the nugget's end component
                                ' and links it to the parent transform downstream of the nugget.
                                For Each ourOutput As IDTSOutputColumn100 In component.OutputCollection(0).OutputColumnCollection

                                    Dim customprops = ourOutput.CustomPropertyCollection
                                    Dim outColName = SharedMethods.GetCustomPropertyInCollection(customprops, "OutputColumnName")

                                    If outColName IsNot Nothing Then

                                        If outColName.Value.ToString().Length > 0 Then

                                            Dim downstreamInput As IDTSObject100 = DynamicFlowHelper.FindColumnByName(dataFlowtransformComponent.InputColumnCollection, outColName.Value.ToString())

                                            Dim downstreamInputRefid As String = String.Empty

                                            'Virtual Workaround
                                            If downstreamInput Is Nothing Then
                                                ' If the end component has no real input column of
                                                ' that name, its virtual inputs are searched, and
                                                ' the reference is rewritten with the lineage ID as
                                                ' for the upstream case.
                                                Dim virtualInput As IDTSVirtualInputColumn100 = FindVirtualInputByName(dataFlowtransformComponent.GetVirtualInput().VirtualInputColumnCollection, outColName.Value.ToString())
                                                If virtualInput IsNot Nothing Then
                                                    downstreamInput = virtualInput
                                                    downstreamInputRefid = Regex.Replace(virtualInput.IdentificationString, "\(\-?[0-9]+\)", "(" & virtualInput.LineageID & ")") 'our RefId's required lineageID
                                                End If
                                            Else

                                                ' When the parent renamed the output column, the new
                                                ' name is recorded against the reference of the
                                                ' upstream output column that feeds the end
                                                ' component.
                                                If outColName.Value.ToString <> ourOutput.Name Then
                                                    'we need to perserve our new name for EndOutput
                                                    Dim refid As String = RemovedRelationshipGetInputRefID(dataflowContainer, CType(downstreamInput, IDTSInputColumn100))
                                                    outputRenamingDictionary.Add(refid, ourOutput.Name)
                                                End If

                                                downstreamInputRefid = downstreamInput.IdentificationString
                                            End If

                                            'Another Virtual Workaround for Upstream (If it exists)
                                            Dim upstreamOutput As IDTSObject100 = DynamicFlowHelper.FindColumnByName(dataflownuggetTransform.InputColumnCollection, ourOutput.Name)
                                            ' The column named like the nugget output is looked up
                                            ' on the downstream parent transform's inputs, with
                                            ' the same virtual-input fallback.
                                            Dim upstreamOutputRefId As String = String.Empty

                                            If upstreamOutput Is Nothing Then
                                                Dim virtualInput As IDTSVirtualInputColumn100 = FindVirtualInputByName(dataflownuggetTransform.GetVirtualInput().VirtualInputColumnCollection, ourOutput.Name)
                                                If virtualInput IsNot Nothing Then
                                                    upstreamOutput = virtualInput
                                                    upstreamOutputRefId = Regex.Replace(virtualInput.IdentificationString, "\(\-?[0-9]+\)", "(" & virtualInput.LineageID & ")") 'our RefId's required lineageID
                                                End If
                                            Else
                                                upstreamOutputRefId = upstreamOutput.IdentificationString
                                            End If

                                            ' The downstream transform must have the column as a
                                            ' real or virtual input; otherwise the walk stops with
                                            ' an exception asking for it to be marked available.
                                            If upstreamOutput Is Nothing Then
                                                Throw New Exception(String.Format("Could not find output column '{0}' from the Data Flow Nugget Transform on the input of the '{1}'. Ensure that '{0}' has been marked as Available in '{1}'", ourOutput.Name, dataflownuggetTransform.Component.Name))
                                            Else
                                                selectColumnMappingDictionary.Add(downstreamInputRefid, upstreamOutputRefId)
                                            End If

                                        End If

                                    End If

                                Next

                                'track our current removed list
                                removedObjectID.Add(component.ID)

                                Dim dataflowManager As New DataflowManager
                                ' Every mapping built above, plus the nugget's connection and
                                ' variable dictionaries, goes to InsertDynamicFlow, which returns
                                ' the rewritten package.
                                Dim newPackageAfterDynamicInsert As Package = dataflowManager.InsertDynamicFlow(nuggetPackagePath, mainADOPackage, t, dataflownuggetPackage, dataflowTask, upstreamComponent, dataflownuggetTransform, inputColumnMappingDictionary, selectColumnMappingDictionary, connectionManagerMappingDictionary, variableMappingList, dataflowContainer, dataflownuggetTransform.Component, component, outputRenamingDictionary)

                                ' Parameters the nugget package has and the root package lacks are
                                ' added to the root before the next nugget is processed.
                                UpdateParameters(mainADOPackage, dataflownuggetPackage)

                                If Not String.IsNullOrEmpty(NuggetPackageSaveLocation) Then

                                    Try
                                        ' The trailing backslash is added to the property itself,
                                        ' so it persists on the task after the first nugget.
                                        If Not NuggetPackageSaveLocation.EndsWith("\") Then
                                            NuggetPackageSaveLocation = NuggetPackageSaveLocation & "\"
                                        End If
                                        Dim rewrittenChildPackage As String = String.Empty

                                        newPackageAfterDynamicInsert.SaveToXML(rewrittenChildPackage, Nothing)
                                        ' Serialized once here; failures are reported only as
                                        ' information. Saves are keyed by folder plus component
                                        ' name, for example "C:\Out\" + "NuggetA" + ".dtsx", so a
                                        ' second nugget with the same name makes Add throw.
                                        readPackagesToWrite.Add(NuggetPackageSaveLocation & component.Name & ".dtsx", newPackageAfterDynamicInsert)
                                    Catch ex As Exception
                                        componentEvents.FireInformation(0, "Replace Nugget", "Could not save Nugget Package because of error: " & ex.Message, "", 0, False)
                                    End Try
                                End If

                            Next


                            ' The nugget components are removed by recorded ID only after every
                            ' nugget in this data flow has been processed.
                            For Each id As Integer In removedObjectID
                                mainPipeLine.ComponentMetaDataCollection.RemoveObjectByID(id)
                            Next

                            Try
                                ' Files are written after removal. The first write failure stops
                                ' the remaining writes, is reported as information and does not
                                ' fail the task.
                                For Each packageEntry As KeyValuePair(Of String, Package) In readPackagesToWrite
                                    Dim rewrittenChildPackage As String = String.Empty
                                    packageEntry.Value.SaveToXML(rewrittenChildPackage, Nothing)
                                    File.WriteAllText(packageEntry.Key, rewrittenChildPackage)
                                Next
                            Catch ex As Exception
                                componentEvents.FireInformation(0, "Replace Nugget", "Could not save Write Nugget Package because of error: " & ex.Message, "", 0, False)
                            End Try

                        End If

                    End If
                End If
            Loop
        End Sub

        ''' <summary>
        ''' Finds the upstream output column feeding an input column: it looks up the component
        ''' named by UpstreamComponentName and returns the reference of the output column with the
        ''' same LineageID, or an empty string if none matches.
        ''' </summary>
        Private Function RemovedRelationshipGetInputRefID(pipe As MainPipe, input As IDTSInputColumn100) As String
            Dim outputs As IDTSOutputCollection100 = CType(pipe.ComponentMetaDataCollection(input.UpstreamComponentName), IDTSComponentMetaData100).OutputCollection
            For Each output As IDTSOutput100 In outputs
                For Each outputColumn As IDTSOutputColumn100 In output.OutputColumnCollection
                    If outputColumn.LineageID = input.LineageID Then
                        Return outputColumn.IdentificationString
                    End If
                Next
            Next
            Return String.Empty
        End Function

        Private Function FindColumnByName(inputColumns As IDTSInputColumnCollection100, columnName As String) As IDTSInputColumn100
            Return inputColumns.OfType(Of IDTSInputColumn100).FirstOrDefault(Function(c) c.IdentificationString = columnName)
        End Function

        Private Function FindVirtualInputByName(inputColumns As IDTSVirtualInputColumnCollection100, columnName As String) As IDTSVirtualInputColumn100
            ' Regex.Match returns a Match even when nothing matches, whose Value is empty, so the
            ' unquoted name is then empty. For "\"Order Date\"" it is Order Date. A virtual column
            ' matches, ignoring case, on identification string, on name, or on the unquoted name;
            ' the first such column is returned.
            Dim quotedMatch As Match = Regex.Match(columnName, "(?:\"")(\w+\s*)+(?:\"")", RegexOptions.IgnoreCase)
            Dim columnNameWithoutQuotes As String = If(quotedMatch IsNot Nothing, quotedMatch.Value.Trim(""""c), String.Empty)
            Return inputColumns.OfType(Of IDTSVirtualInputColumn100).FirstOrDefault(Function(c) (String.Compare(c.IdentificationString, columnName, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse String.Compare(c.Name, columnName, StringComparison.InvariantCultureIgnoreCase) = 0 OrElse String.Compare(c.Name, columnNameWithoutQuotes, StringComparison.InvariantCultureIgnoreCase) = 0))
        End Function

        ''' <summary>
        ''' Adds to the parent each child parameter whose name the parent lacks, with the same data
        ''' type. Values are not copied: a child parameter "BatchSize" of Int32 becomes an empty
        ''' Int32 parameter "BatchSize" on the parent.
        ''' </summary>
        Private Sub UpdateParameters(parentPackage As Package, childPackage As Package)
            For Each parameter As Parameter In childPackage.Parameters.OfType(Of Parameter).Where(Function(p) Not parentPackage.Parameters.Contains(p.Name))
                Dim childVariable = parentPackage.Parameters.Add(parameter.Name, parameter.DataType)
            Next
        End Sub
#End Region

    End Class

End Namespace
