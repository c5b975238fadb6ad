' Runs a child SSIS package loaded from the file system, from SQL Server through a connection
' manager, or from the SSIS catalog. A list of mapping records copies parent variables,
' environment variables and connection strings into the child, and copies mapped child variables
' back after it finishes. Catalog packages either execute on the server, where the task polls the
' execution and relays its messages, or are downloaded and rebuilt inside a new in-memory project
' to run in process. Each in-process run validates the child and swaps marked data flow components
' for the data flows of other packages before executing. Task properties and mappings round-trip
' through the IDTSComponentPersist XML methods.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Management.IntegrationServices


Namespace AdvancedExecutePackageTask

    ''' <summary>
    ''' The DtsTask attribute gives the designer the task's display name, description, icon resource
    ''' and the type that supplies its editor; the Guid attribute gives the class a fixed COM
    ''' identity.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DtsTask(DisplayName:="TF Advanced Execute Package Task",
            Description:="Use the Advanced Execute Package to execute a child package using variable mappings to send or retrieve values",
            TaskContact:="Advanced Execute Package Task; Examplesoft, Inc; Task Factory (c) 2009-2016 Examplesoft, Inc; http://www.examplesoft.example;support@examplesoft.example",
            IconResource:="ZENMEFEN.TaskFactory.AdvancedExecutePackage.ico",
            TaskType:="DTS100",
            UITypeName:="ZENMEFEN.TaskFactory.AdvancedExecutePackageTask.UI.AdvancedExecutePackageUI,ZENMEFEN.TaskFactory130.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"),
    Guid("37986CE7-1D86-41a2-B74F-45D5AC6FDD79")> _
    Public Class AdvancedExecutePackageTask
        Inherits Task
        Implements IDTSComponentPersist, Microsoft.SqlServer.Dts.Runtime.Wrapper.ITaskSupportProject100


        Private mProject As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSProject100
        ''' <summary>
        ''' Mapping records drive the data exchange: MappingType is "Variable" or "Connection",
        ''' SourceObject names the parent-side item, TargetObject the child-side item, and
        ''' MappingDirection says whether a variable is written to the child, read back from it, or
        ''' both.
        ''' </summary>
        Private _mappings As List(Of MappingCollection.mappingRecord)
        ''' <summary>
        ''' The format depends on PackageLocation: a file path for the file system, "server\package"
        ''' for SQL Server, where only the part after the first backslash names the package, and
        ''' "catalog\folder\project\package" for the catalog.
        ''' </summary>
        Private pkgPath As String = ""
        ''' <summary>
        ''' Folder into which each rewritten nugget package is written as "&lt;component
        ''' name&gt;.dtsx"; empty means nothing is written. A trailing backslash is added to it at
        ''' run time.
        ''' </summary>
        Private _nuggetPackageSaveLocation As String = ""

        ''' <summary>
        ''' Selects the loading branch both in Execute and, for this task's own child, before nugget
        ''' replacement.
        ''' </summary>
        Private pkgLocation As Enums.SSISStorageLocation
        Private mPackagePassword As String = String.Empty

        ''' <summary>
        ''' Name of the parent connection manager used to load from SQL Server or to reach the
        ''' catalog server.
        ''' </summary>
        Private mConnectionManager As String = String.Empty

        ''' <summary>
        ''' Either "environment" or "folder\environment"; a bare name is looked up in the folder
        ''' named by the package path.
        ''' </summary>
        Private mCatalogEnvironment As String = String.Empty
        ''' <summary>
        ''' InProcess downloads the package and runs it inside this process; any other value runs it
        ''' on the catalog server.
        ''' </summary>
        Private mCatalogExecutionMode As Enums.SsisCatalogExecutionMode

        ''' <summary>
        ''' Passed to PackageInfo.Execute only for server-side catalog runs; the in-process path
        ''' doesn't read it.
        ''' </summary>
        Private _RunIn32BitMode As Boolean

        ''' <summary>
        ''' Receives the project from the host through ITaskSupportProject100 and keeps it in
        ''' mProject.
        ''' </summary>
        Public Sub SetProject(project As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSProject100) Implements Microsoft.SqlServer.Dts.Runtime.Wrapper.ITaskSupportProject100.SetProject
            mProject = project
        End Sub

        Public Overloads Overrides Sub InitializeTask(connections As Connections, variableDispenser As VariableDispenser, events As IDTSInfoEvents, log As IDTSLogging, eventInfos As EventInfos, logEntryInfos As LogEntryInfos, refTracker As ObjectReferenceTracker)
            MyBase.InitializeTask(connections, variableDispenser, events, log, eventInfos, logEntryInfos, refTracker)
        End Sub


        ''' <summary>
        ''' The list starts empty so LoadFromXML and the mapping loops can iterate it straight away.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _mappings = New List(Of MappingCollection.mappingRecord)
        End Sub

        ''' <summary>
        ''' Unlike the properties below it carries no TaskProperty attribute; SaveToXML and
        ''' LoadFromXML persist it through their own Mappings element.
        ''' </summary>
        Public Property Mappings() As List(Of MappingCollection.mappingRecord)
            Get
                Return Me._mappings
            End Get
            Set(ByVal value As List(Of MappingCollection.mappingRecord))
                Me._mappings = value
            End Set
        End Property
        <TaskProperty()> _
        Public Property PackagePath() As String
            Get
                Return Me.pkgPath
            End Get
            Set(ByVal value As String)
                Me.pkgPath = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property NuggetPackageSaveLocation() As String
            Get
                Return Me._nuggetPackageSaveLocation
            End Get
            Set(ByVal value As String)
                Me._nuggetPackageSaveLocation = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property PackageLocation() As Enums.SSISStorageLocation
            Get
                Return Me.pkgLocation
            End Get
            Set(ByVal value As Enums.SSISStorageLocation)
                Me.pkgLocation = value
            End Set
        End Property

        ''' <summary>
        ''' PasswordPropertyText masks the value in property grids; Execute hands it to the
        ''' Application only when it is non-empty.
        ''' </summary>
        <TaskProperty()> _
        <PasswordPropertyText(True)> _
        Public Property PackagePassword() As String
            Get
                Return Me.mPackagePassword
            End Get
            Set(ByVal value As String)
                Me.mPackagePassword = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property ConnectionManager() As String
            Get
                Return mConnectionManager
            End Get
            Set(value As String)
                mConnectionManager = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property CatalogEnvironment() As String
            Get
                Return mCatalogEnvironment
            End Get
            Set(value As String)
                mCatalogEnvironment = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property CatalogExecutionMode() As Enums.SsisCatalogExecutionMode
            Get
                Return mCatalogExecutionMode
            End Get
            Set(value As Enums.SsisCatalogExecutionMode)
                mCatalogExecutionMode = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property RunIn32BitMode() As Boolean
            Get
                Return _RunIn32BitMode
            End Get
            Set(value As Boolean)
                _RunIn32BitMode = value
            End Set
        End Property
        ''' <summary>
        ''' Resolves PackagePath to catalog metadata for server-side execution. After trimming and
        ''' dropping one leading backslash the path must split into exactly four parts:
        ''' "\SSISDB\Finance\Loads\Daily.dtsx" gives folder Finance, project Loads and package
        ''' Daily.dtsx. The first part is not read, since the catalog is fetched under the fixed
        ''' name SSISDB.
        ''' </summary>
        Private Function GetPackageFromCatalog(connections As Connections) As PackageInfo

            Dim path = PackagePath.Trim()
            If path.StartsWith("\") Then
                path = path.Substring(1)
            End If

            Dim paths() As String = path.Split("\".ToCharArray())

            If paths.Length <> 4 Then
                Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
            End If

            Dim folderName As String = paths(1)
            Dim projectName As String = paths(2)
            Dim packageName As String = paths(3)

            Return GetIsServer(connections).Catalogs("SSISDB").Folders(folderName).Projects(projectName).Packages(packageName)

        End Function

        ''' <summary>
        ''' Server access goes through the shared helper with this task's connection manager name,
        ''' so every server-mode catalog call uses that one connection.
        ''' </summary>
        Private Function GetIsServer(connections As Connections) As IntegrationServices
            Return AdvancedExecuteShared.GetIsServer(connections, mConnectionManager)
        End Function

        ''' <summary>
        ''' Downloads the whole project's bytes from the catalog and opens them in memory to obtain
        ''' a runnable Package object, whereas GetPackageFromCatalog returns only catalog metadata.
        ''' The connection name and path are parameters so nugget replacement can point it at
        ''' another connection and package; the path rules match GetPackageFromCatalog.
        ''' </summary>
        Private Function GetBinaryPackageFromCatalog(connections As Connections, connectionManagerName As String, catalogPackagePath As String) As Package

            Dim path = catalogPackagePath.Trim()
            If path.StartsWith("\") Then
                path = path.Substring(1)
            End If

            Dim paths() As String = path.Split("\".ToCharArray())

            If paths.Length <> 4 Then
                Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
            End If

            Dim folderName As String = paths(1)
            Dim projectName As String = paths(2)
            Dim packageName As String = paths(3)

            Dim proj = Project.OpenProject(New MemoryStream(AdvancedExecuteShared.GetIsServer(connections, connectionManagerName).Catalogs("SSISDB").Folders(folderName).Projects(projectName).GetProjectBytes()))
            Dim binPackage As Package = Nothing

            ' Picks the package item whose stream name equals the last path part; when none
            ' matches the result stays Nothing, and if several matched the last would be returned.
            For Each pkg As Package In proj.PackageItems.Where(Function(i) i.StreamName = packageName).Select(Function(j) j.Package)
                binPackage = pkg
            Next

            Return binPackage

        End Function

        ''' <summary>
        ''' Server-side catalog run: builds parameter sets from the write mappings, resolves the
        ''' environment reference, starts the execution, then polls until it completes while
        ''' relaying new catalog messages as task events. The result is Success only when the final
        ''' status is Succeeded; any exception is reported with its full text and returns Failure.
        ''' Read mappings are not copied back on this path.
        ''' </summary>
        Private Function ExecuteCatalogPackage(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, environment As EnvironmentInfo) As DTSExecResult

            Try
                Dim pkg As PackageInfo = GetPackageFromCatalog(connections)

                Dim parameterSets As Collection(Of PackageInfo.ExecutionValueParameterSet) = GetCatalogPackageMappings(variableDispenser, environment)

                ' Nothing, from an empty CatalogEnvironment or a failed lookup, starts the
                ' execution without an environment.
                Dim env = GetEnvironmentReference(pkg, CatalogEnvironment)

                ' Execute returns the execution id, which the loops below use to find the matching
                ' ExecutionOperation.
                Dim executionId = pkg.Execute(RunIn32BitMode, env, parameterSets)

                Dim ssisCatalog As Catalog = GetIsServer(connections).Catalogs("SSISDB")
                Dim messageIds As List(Of Long) = New List(Of Long)

                ' The new execution may not appear in the Executions collection at once, so the
                ' collection is refreshed every 50 ms until an entry with that id shows up.
                Dim execution As ExecutionOperation = Nothing
                Do While execution Is Nothing
                    Thread.Sleep(50)
                    ssisCatalog.Executions.Refresh()
                    execution = (From i In ssisCatalog.Executions Where i.Id = executionId Select i).FirstOrDefault

                Loop

                ' Each 50 ms pass refreshes the execution and relays messages logged since the
                ' previous pass; messageIds persists across passes so no message is raised twice.
                Do While Not execution.Completed
                    Thread.Sleep(50)
                    execution.Refresh()
                    WriteOperations(pkg, execution, ssisCatalog, messageIds, componentEvents)
                Loop

                'Make sure we get the final messages!
                Dim executionStatus As Operation.ServerOperationStatus = execution.Status
                ' The status was captured before this pass, so warnings or errors relayed here
                ' don't alter the returned result.
                WriteOperations(pkg, execution, ssisCatalog, messageIds, componentEvents)

                If executionStatus = Operation.ServerOperationStatus.Succeeded Then
                    Return DTSExecResult.Success
                Else
                    Return DTSExecResult.Failure
                End If

            Catch ex As Exception
                componentEvents.FireError(0, "ExecuteCatalogPackage", ex.ToString(), String.Empty, 0)
                Return DTSExecResult.Failure
            End Try

        End Function

        ''' <summary>
        ''' Turns CatalogEnvironment into an EnvironmentReference of the package's project. "Prod"
        ''' is looked up in the folder named by the package path, "Shared\Prod" in folder Shared,
        ''' and a folder equal to the project's own folder is replaced as below. Returns Nothing for
        ''' a missing package, an empty name, or when the reference lookup throws.
        ''' </summary>
        Private Function GetEnvironmentReference(pkgInfo As PackageInfo, ByVal environment As String) As EnvironmentReference

            If (pkgInfo Is Nothing) OrElse String.IsNullOrEmpty(environment) Then
                Return Nothing
            Else

                Dim environmentFolder As String
                Dim environmentTemp As String = environment

                If environment.Contains("\") Then
                    ' Only the first two parts are used, so "A\B\C" looks up environment B in
                    ' folder A.
                    Dim envResults() As String = environment.Split("\"c)
                    environmentFolder = envResults(0)
                    environmentTemp = envResults(1)
                Else
                    environmentFolder = AdvancedExecuteShared.GetPackagePathArray(Me.PackagePath)(1)
                End If

                ' pkgInfo.Parent is the project and its parent is the folder, so this compares
                ' against the folder that holds the project.
                If pkgInfo.Parent IsNot Nothing AndAlso pkgInfo.Parent.Parent IsNot Nothing AndAlso environmentFolder = pkgInfo.Parent.Parent.Name Then
                    environmentFolder = "." 'Signals that the local environment in the same folder as project.
                End If

                Dim envRef As EnvironmentReference = Nothing
                ' A missing reference makes the indexer throw; the empty Catch turns that into a
                ' Nothing result rather than a failure.
                Try
                    envRef = pkgInfo.Parent.References(environmentTemp, environmentFolder)
                Catch ex As Exception

                End Try

                Return envRef
            End If

        End Function

        ''' <summary>
        ''' Builds the parameter sets passed to PackageInfo.Execute, one per Variable mapping whose
        ''' direction writes to the child; Connection mappings and read-only mappings are skipped.
        ''' </summary>
        Private Function GetCatalogPackageMappings(ByVal variableDispenser As VariableDispenser, ByVal environment As EnvironmentInfo) As Collection(Of PackageInfo.ExecutionValueParameterSet)

            Dim pSet As Collection(Of PackageInfo.ExecutionValueParameterSet) = New Collection(Of PackageInfo.ExecutionValueParameterSet)

            For Each mapping In Mappings

                If String.Compare(mapping.MappingType, "Variable", StringComparison.Ordinal) = 0 Then

                    ' Update Mapping
                    Dim targetMapping = mapping.TargetObject
                    Dim sourceMapping = mapping.SourceObject

                    If (mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package) Then

                        Dim pVar = New PackageInfo.ExecutionValueParameterSet()

                        ' A "$Package::Rows" target becomes parameter "Rows" with object type 30
                        ' and "$Project::Rows" becomes "Rows" with 20; a target with neither
                        ' prefix keeps its name and the object type the set was created with.
                        If mapping.TargetObject.ToString().Contains("$Package") Then
                            pVar.ObjectType = 30
                            targetMapping = targetMapping.Replace("$Package::", "")
                        ElseIf mapping.TargetObject.ToString().Contains("$Project") Then
                            pVar.ObjectType = 20
                            targetMapping = targetMapping.Replace("$Project::", "")
                        End If

                        pVar.ParameterName = targetMapping 'Mapping and package Mapping have the same signature.
                        ' Sources prefixed "$Environment::" come from the loaded environment, all
                        ' others from the parent's variables.
                        pVar.ParameterValue = GetSourceMappingVariableValue(sourceMapping, variableDispenser, environment)

                        pSet.Add(pVar)

                    End If

                End If
            Next

            Return pSet


        End Function

        ''' <summary>
        ''' Relays catalog messages for the execution to the parent as events, oldest first.
        ''' messageIds is owned by the caller and records each message already raised, so repeated
        ''' calls during polling raise only new ones. Type 110 becomes a warning, 120 and 130 become
        ''' errors, and anything else is information, each under the package name.
        ''' </summary>
        Private Sub WriteOperations(pkg As PackageInfo, execution As ExecutionOperation, ssisCatalog As Catalog, messageIds As List(Of Long), componentEvents As IDTSComponentEvents)

            ' Selects operations whose id equals the execution's; Refresh and Messages.Refresh
            ' reload their state from the server before the messages are read.
            Dim operations = From op In ssisCatalog.Operations Where op.Id = execution.Id Select op
            For Each op In operations
                op.Refresh()
                op.Messages.Refresh(True)

                For Each msg In op.Messages.OrderBy(Function(x) x.MessageTime)
                    If Not messageIds.Contains(msg.Id) Then
                        messageIds.Add(msg.Id)

                        If msg.MessageType = 110 Then
                            componentEvents.FireWarning(0, pkg.Name, msg.Message, String.Empty, 0)
                        ElseIf msg.MessageType = 120 OrElse msg.MessageType = 130 Then
                            componentEvents.FireError(0, pkg.Name, msg.Message, String.Empty, 0)
                        Else
                            componentEvents.FireInformation(0, pkg.Name, msg.Message, String.Empty, 0, False)
                        End If
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Loads the child according to PackageLocation, applies variable, parameter and connection
        ''' mappings, validates it and replaces nugget components, runs it, raises each child error,
        ''' and copies read mappings back to the parent. Any exception along the way is raised as an
        ''' error and the result becomes 1, which is DTSExecResult.Failure. Server-side catalog runs
        ''' return early and skip everything after loading.
        ''' </summary>
        Public Overloads Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult

            ' 0 is DTSExecResult.Success; it is overwritten by the child's own result when the
            ' child runs.
            Dim returnValue As DTSExecResult = 0
            ' The child's events are routed through this wrapper around the parent's component
            ' events, both while loading and while executing.
            Dim events = New PackageEvents(componentEvents)
            Dim environment As EnvironmentInfo = Nothing

            Try
                Dim app As Application = New Application()
                Dim pkg As Package = Nothing

                componentEvents.FireInformation(0, "Executing Package: ", Me.PackagePath, "", 0, False)

                ' The password is set on this Application instance, so it applies to the file
                ' system and SQL Server loads below.
                If Not String.IsNullOrEmpty(Me.PackagePassword) Then
                    app.PackagePassword = Me.PackagePassword
                End If

                If (Me.PackageLocation = Enums.SSISStorageLocation.File_System) Then
                    Try
                        pkg = app.LoadPackage(Me.PackagePath, events)
                    Catch ex As Exception
                        Throw New Exception("Could not load package '" & Me.PackagePath & "'. Error was '" & ex.Message)
                    End Try
                ElseIf Me.PackageLocation = Enums.SSISStorageLocation.SQL_Server Then

                    Dim connmgr As ConnectionManager = connections(Me.mConnectionManager)
                    ' "Srv\Finance\Daily" gives server part "Srv" and package name
                    ' "Finance\Daily"; the server part only marks where the name starts, because
                    ' the connection comes from the connection manager. A path with no backslash
                    ' makes Substring throw, which the outer Catch reports as a failure.
                    Dim serverName As String = Me.PackagePath.Substring(0, Me.PackagePath.IndexOf("\", StringComparison.Ordinal))
                    Dim pkgName As String = Me.PackagePath.Substring(serverName.Length + 1)

                    Dim sqlConnection As Object = Nothing
                    Try
                        sqlConnection = connmgr.AcquireConnection(Nothing)
                        pkg = app.LoadFromSqlServer2(pkgName, sqlConnection, events)
                    Catch ex As Exception
                        Throw New Exception("Could not load package '" & pkgName & "'. Error was '" & ex.Message)
                    Finally
                        ' The connection is released even when loading fails; the null check
                        ' covers AcquireConnection itself throwing.
                        If sqlConnection IsNot Nothing Then
                            connmgr.ReleaseConnection(sqlConnection)
                        End If
                    End Try

                ElseIf PackageLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
                    Try

                        ' The environment is loaded before either catalog mode so both the server
                        ' parameter sets and the in-process mapping can resolve "$Environment::"
                        ' sources.
                        If Not String.IsNullOrEmpty(CatalogEnvironment) Then
                            environment = AdvancedExecuteShared.GetEnvironment(Me.CatalogEnvironment, Me.PackagePath, connections, Me.ConnectionManager)
                        End If

                        ' The downloaded package still belongs to the downloaded project, so it is
                        ' rebuilt into a local project carrying copies of that project's
                        ' connection managers and parameters before continuing down the shared
                        ' path.
                        If CatalogExecutionMode = Enums.SsisCatalogExecutionMode.InProcess Then
                            pkg = GetBinaryPackageFromCatalog(connections, mConnectionManager, PackagePath)
                            pkg = CreatePackageWithLocalProject(connections, pkg)
                        Else
                            ' Server mode returns from here, so mapping, nugget replacement and
                            ' SetVariablesAfterExecution don't run for it.
                            Return ExecuteCatalogPackage(connections, variableDispenser, componentEvents, environment)
                        End If


                    Catch ex As Exception

                        ' Errors are rethrown with the path added; the code 0x800C0006 is matched
                        ' inside the message text so that case gets a longer explanation.
                        If ex.Message.Contains("0x800C0006") Then
                            Throw New Exception("Could not load package '" & Me.PackagePath & "' due to error 0x800C0006 'The system cannot locate the object specified.' This occurs when loading a package and the file cannote be opened or loaded correctly into the XML document. This can be the result of specifying an incorrect file name when calling LoadPackage or the specified XML file has an incorrect format.")
                        Else
                            Throw New Exception(String.Format("Could not load package '" & Me.PackagePath & "' due to error: {0}.", ex.Message))
                        End If
                    End Try

                End If

                'Set properties from mappable variables
                MapPackageVariablesBeforeExecution(pkg, variableDispenser, environment)

                ' Runs before ReplaceDynamicFlow, so validation sees the parent's connection
                ' strings rather than the child's saved ones.
                MapConnectionsBeforeExecution(connections, pkg)

                ' Validation and nugget replacement follow mapping so they see the mapped values;
                ' a failed validation throws and the child never runs.
                ReplaceDynamicFlow(pkg, componentEvents, connections, events)

                ' Makes the child's own event handlers fire during this run, whatever the loaded
                ' package had saved.
                pkg.DisableEventHandlers = False

                ' The child runs with its own connections and variables, passed as Nothing here,
                ' and reports through the event wrapper.
                returnValue = pkg.Execute(Nothing, Nothing, events, Nothing, Nothing)

                ' Child errors are raised after the run and don't change the result taken from
                ' Execute.
                For Each pkgError As DtsError In pkg.Errors
                    componentEvents.FireError(0, "Execute", "Execute Package Failed Error: " & pkgError.Description, String.Empty, 0)
                Next

                'Return the variables back to the parent package
                SetVariablesAfterExecution(pkg, variableDispenser)

            Catch ex As Exception
                componentEvents.FireError(0, "Execute", ex.ToString(), String.Empty, 0)
                returnValue = 1
            End Try

            Return returnValue

        End Function

        ''' <summary>
        ''' For each Connection mapping the child connection named by TargetObject receives the
        ''' connection string of the parent connection named by SourceObject. Only the string is
        ''' copied; a name missing on either side throws, which Execute reports as a failure.
        ''' </summary>
        Private Sub MapConnectionsBeforeExecution(connections As Connections, ByRef pkg As Package)

            For Each mapping In Mappings

                If String.Compare(mapping.MappingType, "Connection", StringComparison.Ordinal) = 0 Then

                    pkg.Connections(mapping.TargetObject).ConnectionString = connections(mapping.SourceObject).ConnectionString

                End If

            Next

        End Sub
        ''' <summary>
        ''' For Variable mappings whose direction reads from the child, the child variable named by
        ''' TargetObject is written into the parent variable named by SourceObject. This runs after
        ''' the child finishes, whatever its result; a failure is rethrown naming both items, the
        ''' package path and the direction text.
        ''' </summary>
        Private Sub SetVariablesAfterExecution(ByVal pkg As Package, ByVal variableDispenser As VariableDispenser)

            For Each mapping In Mappings

                If String.Compare(mapping.MappingType, "Variable", StringComparison.Ordinal) = 0 Then
                    Try
                        ' Update Child Package variables
                        Dim targetMapping = mapping.TargetObject
                        Dim sourceMapping = mapping.SourceObject

                        If (mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package) Then
                            SharedMethods.SetVariable(variableDispenser, sourceMapping, pkg.Variables(targetMapping).Value)
                        End If
                    Catch ex As Exception
                        Throw New Exception(String.Format("Failed to map variable {0} to {1} for package {2} [Mapping Type={3}]. Error: {4}", mapping.SourceObject, mapping.TargetObject, Me.pkgPath, mapping.MappingDirectionText, ex.Message))
                    End Try

                End If

            Next

        End Sub

        ''' <summary>
        ''' Variant that reads values only from the parent's variables, without environment support.
        ''' Write mappings to plain child variables set the variable; other targets set an entry of
        ''' pkg.Parameters after removing a "$Package::" prefix where present.
        ''' </summary>
        Private Sub MapPackageVariablesBeforeExecution(ByRef pkg As Package, ByVal variableDispenser As VariableDispenser)

            For Each mapping In Mappings

                If String.Compare(mapping.MappingType, "Variable", StringComparison.Ordinal) = 0 Then
                    Dim targetMapping As String = String.Empty
                    Dim sourceMapping As String = String.Empty
                    Try
                        ' Update Child Package variables
                        targetMapping = mapping.TargetObject
                        sourceMapping = mapping.SourceObject

                        If (mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package) Then
                            If Not mapping.TargetObject.Contains("$Package") AndAlso Not mapping.TargetObject.Contains("$Project") Then
                                pkg.Variables(targetMapping).Value = SharedMethods.GetVariable(variableDispenser, sourceMapping)
                            Else
                                If targetMapping.Contains("$Package") Then
                                    targetMapping = targetMapping.Replace("$Package::", "")
                                End If
                                pkg.Parameters.Item(targetMapping).Value = SharedMethods.GetVariable(variableDispenser, sourceMapping)
                            End If
                        End If
                    Catch ex As Exception
                        Throw New Exception(String.Format("Failed to map variable {0} to {1} for package {2} [Mapping Type={3}]. Error: {4}", mapping.SourceObject, mapping.TargetObject, Me.pkgPath, mapping.MappingDirectionText, ex.Message))
                    End Try

                End If

            Next

        End Sub

        ''' <summary>
        ''' Resolves a mapping source. "$Environment::Region" returns the Region variable of the
        ''' loaded environment; any other name goes to the parent variable dispenser. An environment
        ''' source with no loaded environment, or one not found in it, throws with a message naming
        ''' the problem.
        ''' </summary>
        Private Function GetSourceMappingVariableValue(ByVal variableName As String, ByVal variableDispenser As VariableDispenser, ByVal environment As EnvironmentInfo) As Object
            If variableName.Contains("$Environment::") Then
                If environment IsNot Nothing Then
                    Dim environmentVariable As EnvironmentVariable = environment.Variables(variableName.Replace("$Environment::", ""))
                    If environmentVariable IsNot Nothing Then
                        Return environmentVariable.Value
                    Else
                        Throw New Exception(String.Format("An environment variable '{0}' was mapped, but was not found in environment '{1}'.", variableName, environment.Name))
                    End If
                Else
                    Throw New Exception("An environment variable was mapped but the environment could not be loaded. Verify the environment has been configured for use.")
                End If
            Else
                Return SharedMethods.GetVariable(variableDispenser, variableName)
            End If
        End Function

        ''' <summary>
        ''' Overload used by Execute. Targets without a "$Package" or "$Project" marker are child
        ''' variables; "$Package::X" sets package parameter X, and "$Project::X" sets parameter X of
        ''' the child's project, which for in-process catalog runs is the local project built by
        ''' CreatePackageWithLocalProject. Any failure is rethrown naming source, target, path and
        ''' direction.
        ''' </summary>
        Private Sub MapPackageVariablesBeforeExecution(ByRef pkg As Package, ByVal variableDispenser As VariableDispenser, ByVal environment As EnvironmentInfo)

            For Each mapping In Mappings

                If String.Compare(mapping.MappingType, "Variable", StringComparison.Ordinal) = 0 Then
                    Dim targetMapping As String = String.Empty
                    Dim sourceMapping As String = String.Empty
                    Try
                        ' Update Child Package variables
                        targetMapping = mapping.TargetObject
                        sourceMapping = mapping.SourceObject

                        If (mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package) Then
                            If Not mapping.TargetObject.Contains("$Package") AndAlso Not mapping.TargetObject.Contains("$Project") Then
                                pkg.Variables(targetMapping).Value = GetSourceMappingVariableValue(sourceMapping, variableDispenser, environment)
                            Else
                                If targetMapping.Contains("$Package") Then
                                    targetMapping = targetMapping.Replace("$Package::", "")
                                    pkg.Parameters.Item(targetMapping).Value = GetSourceMappingVariableValue(sourceMapping, variableDispenser, environment)
                                Else
                                    targetMapping = targetMapping.Replace("$Project::", "")
                                    pkg.Project.Parameters.Item(targetMapping).Value = GetSourceMappingVariableValue(sourceMapping, variableDispenser, environment)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Throw New Exception(String.Format("Failed to map variable {0} to {1} for package {2} [Mapping Type={3}]. Error: {4}", mapping.SourceObject, mapping.TargetObject, Me.pkgPath, mapping.MappingDirectionText, ex.Message))
                    End Try

                End If

            Next

        End Sub

        ''' <summary>
        ''' Rebuilds a downloaded catalog package inside a new in-memory project. The source project
        ''' is downloaded again to copy its connection managers and parameters. The package is
        ''' detached from its original project, added to the new one, saved to XML, and reloaded
        ''' after its connection manager IDs have been rewritten to the copies' IDs. Returns the new
        ''' project's only package item.
        ''' </summary>
        Private Function CreatePackageWithLocalProject(connections As Connections, pkg As Package) As Package
            Dim result = AdvancedExecuteShared.GetPackagePathArray(Me.PackagePath)
            Dim folderName As String = result(1)
            Dim projectName As String = result(2)
            Dim packageName As String = result(3)

            Dim sourceProject = Project.OpenProject(New MemoryStream(AdvancedExecuteShared.GetIsServer(connections, ConnectionManager).Catalogs("SSISDB").Folders(folderName).Projects(projectName).GetProjectBytes()))


            Using projectStream As New System.IO.MemoryStream()
                Dim pkgProject As Project = Project.CreateProject(projectStream)
                pkgProject.Name = "Task Factory InProcess Execution"

                Dim projectXml As String = String.Empty
                ' The detach method is non-public, so it is found by reflection on the interop
                ' type named with the full assembly identity shown; if that assembly can't be
                ' resolved GetType returns Nothing and the next line throws.
                Dim interopType = System.Type.GetType("Microsoft.SqlServer.Dts.Runtime.Interop.ProjectInterop, Microsoft.SqlServer.ManagedDTS, Version=13.0.0.0, Culture=neutral, PublicKeyToken=89845dcd8080cc91")
                Dim deref As Reflection.MethodInfo = interopType.GetMethod("DereferencePackage", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                ' Invoked on the package's current project with the package as argument, detaching
                ' it before it is added to pkgProject.
                deref.Invoke(pkg.Project, New Object() {pkg})
                pkg.ProtectionLevel = DTSProtectionLevel.EncryptSensitiveWithUserKey

                ' Added under the last path part as its stream name; being the first item of a new
                ' project, it is PackageItems(0) below.
                pkgProject.PackageItems.Add(pkg, packageName)
                ' The XML is taken after adding so it can be edited and reloaded into this same
                ' item.
                pkg.SaveToXML(projectXml, Nothing)

                For Each projConnectionItem In sourceProject.ConnectionManagerItems
                    Dim connMgrItem = pkgProject.ConnectionManagerItems.Add(projConnectionItem.ConnectionManager.CreationName, projConnectionItem.StreamName)
                    connMgrItem.ConnectionManager.Name = projConnectionItem.ConnectionManager.Name
                    connMgrItem.ConnectionManager.ConnectionString = projConnectionItem.ConnectionManager.ConnectionString
                    ' Package XML refers to connection managers by ID, so each source ID is
                    ' replaced by the ID of its copy and the reloaded package binds to the new
                    ' project's managers.
                    projectXml = projectXml.Replace(projConnectionItem.ConnectionManager.ID, connMgrItem.ConnectionManager.ID)
                Next
                pkgProject.PackageItems(0).Package.LoadFromXML(projectXml, Nothing)

                ' Copies each project parameter's name, data type and value; "$Project::" mappings
                ' later overwrite these copies.
                For Each paramItem As Parameter In sourceProject.Parameters
                    pkgProject.Parameters.Add(paramItem.Name, paramItem.DataType).Value = paramItem.Value
                Next

                pkgProject.Save()

                ' The reloaded package item is returned, not the package passed in.
                pkg = pkgProject.PackageItems(0).Package


            End Using

            Return pkg

        End Function

        ''' <summary>
        ''' The license check for this task runs before the base validation.
        ''' </summary>
        Public Overloads Overrides Function Validate(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging) As DTSExecResult

            Licensing.CheckLicense("IsAdvancedExecutePackageTaskEnabled")

            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)

        End Function

        ''' <summary>
        ''' Load properties from the XML node.
        ''' </summary>
        Private Sub LoadFromXML(ByVal node As XmlElement, ByVal infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            If node.Name <> "AdvancedExecutePackageTask" Then
                Throw New Exception(String.Format("Unexpected task element when loading task - {0}.", "AdvancedExecutePackageTask"))
            End If


            ' PropertyPersister loads the scalar task properties; the mappings are read separately
            ' below.
            PropertyPersister.LoadFromXML(Me, node, infoEvents)

            ' Load the mappings
            Dim mappingsSet As XmlNodeList = node.GetElementsByTagName("Mappings")
            ' GetElementsByTagName finds Mappings elements at any depth, and each Mapping child of
            ' each one adds a record.
            Dim mappingNode As XmlNode

            ' Cleared first so a reload replaces the mappings instead of appending to them.
            Me.Mappings.Clear()

            For Each mappingNode In mappingsSet
                For Each element As XmlElement In mappingNode.ChildNodes
                    If String.Compare(element.Name, "Mapping", StringComparison.Ordinal) = 0 Then
                        Dim map As New MappingCollection.mappingRecord

                        ' TargetObject, SourceObject and MappingType are required; a missing
                        ' attribute makes GetNamedItem return Nothing and the load throws.
                        map.TargetObject = element.Attributes.GetNamedItem("TargetObject").Value.ToString()
                        map.SourceObject = element.Attributes.GetNamedItem("SourceObject").Value.ToString()
                        map.MappingType = element.Attributes.GetNamedItem("MappingType").Value.ToString()

                        ' MappingDirection is read only for Variable mappings and only when
                        ' non-empty; Connection mappings keep the default.
                        If map.MappingType = "Variable" AndAlso element.Attributes.GetNamedItem("MappingDirection").Value.Length > 0 Then
                            Try
                                ' A number such as "2" is tried first; when CInt fails on a name
                                ' such as "Write_Variable_To_Child_Package" the name is parsed as
                                ' the enum and converted.
                                map.MappingDirection = CInt(element.Attributes.GetNamedItem("MappingDirection").Value)
                            Catch xe As Exception
                                map.MappingDirection = CInt([Enum].Parse(GetType(Enums.AdvancedPackageMappingDirection), element.Attributes.GetNamedItem("MappingDirection").Value))
                            End Try
                        End If

                        Me.Mappings.Add(map)
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Save properties into XML.
        ''' </summary>
        Private Sub SaveToXML(ByVal doc As XmlDocument, ByVal infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML

            Dim moduleElement As XmlElement
            ' PropertyPersister builds the task element holding the scalar properties; the
            ' Mappings element is then appended under it.
            moduleElement = PropertyPersister.SaveToXML(Me, doc)

            ' XML
            Dim mappingsElement As XmlElement
            mappingsElement = doc.CreateElement("Mappings")
            moduleElement.AppendChild(mappingsElement)

            Dim mapping As MappingCollection.mappingRecord

            ' Each record becomes one Mapping element carrying the TargetObject, SourceObject,
            ' MappingDirection and MappingType attributes that LoadFromXML reads back.
            For Each mapping In Me.Mappings
                Dim mapNode As XmlElement
                Dim mapAttribute As XmlAttribute

                mapNode = doc.CreateElement("Mapping")
                mapAttribute = doc.CreateAttribute("TargetObject")
                mapAttribute.Value = mapping.TargetObject
                mapNode.Attributes.Append(mapAttribute)

                mapAttribute = doc.CreateAttribute("SourceObject")
                mapAttribute.Value = mapping.SourceObject
                mapNode.Attributes.Append(mapAttribute)

                mappingsElement.AppendChild(mapNode)

                mapAttribute = doc.CreateAttribute("MappingDirection")
                ' Written with ToString, so the value may be a number or an enum name; LoadFromXML
                ' accepts both forms.
                mapAttribute.Value = mapping.MappingDirection.ToString()
                mapNode.Attributes.Append(mapAttribute)

                mappingsElement.AppendChild(mapNode)

                mapAttribute = doc.CreateAttribute("MappingType")
                mapAttribute.Value = mapping.MappingType
                mapNode.Attributes.Append(mapAttribute)

                mappingsElement.AppendChild(mapNode)
            Next

            ' The finished task element is appended to the document supplied by the host.
            doc.AppendChild(moduleElement)

        End Sub

        ''' <summary>
        ''' Reads a serialized list of simple mappings from a component custom property and returns
        ''' it as a dictionary. With sourceIsKey False, as both callers pass, keys are target names
        ''' and values source names. Entries with an empty target, or whose key side is
        ''' "&lt;ignore&gt;", are skipped; a repeated key makes Dictionary.Add throw. An empty
        ''' property yields Nothing rather than an empty dictionary.
        ''' </summary>
        Private Function GetMappingsFromSimpleMappingsProperty(ByVal component As IDTSComponentMetaData100, ByVal propertyName As String, Optional sourceIsKey As Boolean = True) As Dictionary(Of String, String)
            Dim valueAsString As String = component.CustomPropertyCollection(propertyName).Value.ToString()
            Dim mappings As Dictionary(Of String, String) = Nothing

            If Not String.IsNullOrEmpty(valueAsString) Then

                mappings = New Dictionary(Of String, String)

                Dim simpleMappings As List(Of ZENMEFEN.TaskFactory.DynamicData.SimpleMapping) = Nothing
                simpleMappings = SharedMethods.DeserializeListObject(Of ZENMEFEN.TaskFactory.DynamicData.SimpleMapping)(valueAsString)

                For Each simpleMapping In simpleMappings

                    If Not String.IsNullOrEmpty(simpleMapping.TargetObject) Then
                        If sourceIsKey = True Then
                            If simpleMapping.SourceObject <> "<ignore>" Then
                                mappings.Add(simpleMapping.SourceObject, simpleMapping.TargetObject)
                            End If
                        Else
                            If simpleMapping.TargetObject <> "<ignore>" Then
                                mappings.Add(simpleMapping.TargetObject, simpleMapping.SourceObject)
                            End If
                        End If
                    End If
                Next simpleMapping
            End If

            Return mappings
        End Function


        ''' <summary>
        ''' Validates the child against its own variables before touching its data flows; on failure
        ''' each validation error is raised under the package path and an exception stops execution.
        ''' Nugget replacement then starts at the package itself, treated as a sequence of
        ''' executables.
        ''' </summary>
        Private Sub ReplaceDynamicFlow(pkg As Package, componentEvents As IDTSComponentEvents, connections As Connections, Optional ByVal events As PackageEvents = Nothing)

            If pkg.Validate(connections, pkg.Variables, Nothing, Nothing) <> DTSExecResult.Success Then
                For Each pkgError As DtsError In pkg.Errors
                    componentEvents.FireError(0, Me.PackagePath, pkgError.Description, "", 0)
                Next
                Throw New Exception("Could not validate package '" & Me.PackagePath & ".")
            End If

            ReplaceDataNuggetsInSequence(pkg, pkg, componentEvents, events)

        End Sub

        ''' <summary>
        ''' Walks a sequence's executables recursively, descending into containers. In each data
        ''' flow task every nugget component is replaced by the data flow of the package it names,
        ''' wired between the nugget's upstream output and downstream input with column, connection
        ''' and variable mappings. The nuggets are then removed, and the resulting packages are
        ''' written to NuggetPackageSaveLocation when it is set.
        ''' </summary>
        Private Sub ReplaceDataNuggetsInSequence(pkg As Package, sequence As IDTSSequence, componentEvents As IDTSComponentEvents, Optional ByVal events As PackageEvents = Nothing)
            ' One Application serves every nugget in this sequence, so a password set for one
            ' nugget stays set for later nuggets that leave theirs empty.
            Dim app As Application = New Application()

            For Each executable As Executable In sequence.Executables

                Dim executableHost As TaskHost = Nothing

                ' CType throws for anything that isn't a TaskHost; the empty Catch leaves
                ' executableHost as Nothing, which marks a container.
                Try
                    executableHost = CType(executable, TaskHost)
                Catch
                End Try

                If executableHost Is Nothing Then
                    'Either a container or some other kind of task.
                    Dim seq As IDTSSequence = CType(executable, IDTSSequence)
                    ' Containers with no executables are skipped.
                    If seq.Executables.Count > 0 Then
                        ReplaceDataNuggetsInSequence(pkg, seq, componentEvents, events)
                    End If
                Else
                    If TypeOf (executableHost.InnerObject) Is MainPipe Then
                        'This is a data flow task
                        Dim dataFlow = CType(executableHost.InnerObject, MainPipe)

                        ' Nugget components are found by the identifier and type name passed here
                        ' and copied into a list before the data flow is changed.
                        Dim nuggets As List(Of IDTSComponentMetaData100) = New List(Of IDTSComponentMetaData100)(DynamicFlowHelper.FindMatchingComponents(dataFlow, "{4F885D04-B578-47B7-94A0-DE9C7DA25EE2}", "ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget", True))

                        ' Component IDs to remove and packages to save are collected during the
                        ' loop and acted on after it.
                        Dim matchingComponentIDs As New List(Of Integer)
                        Dim packages As New Dictionary(Of String, Package)

                        If nuggets.Any Then

                            For Each dynamicFlowComponent As IDTSComponentMetaData100 In nuggets

                                ' Keys are target names because sourceIsKey is False; either
                                ' dictionary is Nothing when its property is empty.
                                Dim connManagerMappings As Dictionary(Of String, String) = GetMappingsFromSimpleMappingsProperty(dynamicFlowComponent, "ConnectionManagerMappings", False)
                                Dim variableMappings As Dictionary(Of String, String) = GetMappingsFromSimpleMappingsProperty(dynamicFlowComponent, "VariableMappings", False)

                                ' The parent-side output that feeds the nugget and the input the
                                ' nugget feeds; the nugget package's flow is inserted between
                                ' them.
                                Dim upstreamOutput As IDTSOutput100 = DynamicFlowHelper.FindDynamicFlowUpstreamOutput(dataFlow, dynamicFlowComponent)
                                Dim downstreamInput As IDTSInput100 = DynamicFlowHelper.FindDynamicFlowDownflowInput(dataFlow, dynamicFlowComponent)

                                Dim nuggetPackagePassword As String = dynamicFlowComponent.CustomPropertyCollection("DataFlowNuggetPackagePassword").Value.ToString()
                                If Not String.IsNullOrEmpty(nuggetPackagePassword) Then
                                    app.PackagePassword = nuggetPackagePassword
                                End If

                                Dim nuggetPackagePath As String = dynamicFlowComponent.CustomPropertyCollection("DataFlowNuggetPackage").Value.ToString()
                                ' Each nugget carries its own storage location, package path and
                                ' password, independent of this task's properties.
                                Dim pkgLocation As Enums.SSISStorageLocation = CType(dynamicFlowComponent.CustomPropertyCollection("PackageLocation").Value, Enums.SSISStorageLocation)
                                Dim dynamicFlowPackage As Package = Nothing

                                If pkgLocation = Enums.SSISStorageLocation.File_System Then
                                    dynamicFlowPackage = app.LoadPackage(nuggetPackagePath, events)
                                ElseIf pkgLocation = Enums.SSISStorageLocation.SQL_Server Then

                                    ' The SQL Server and catalog cases use the nugget's first
                                    ' runtime connection, resolved against the parent package's
                                    ' connections by its ID.
                                    Dim connmgr As ConnectionManager = pkg.Connections(dynamicFlowComponent.RuntimeConnectionCollection(0).ConnectionManagerID)
                                    Dim pkgName As String = nuggetPackagePath
                                    Dim sqlConnection As Object = connmgr.AcquireConnection(Nothing)
                                    Try
                                        dynamicFlowPackage = app.LoadFromSqlServer2(pkgName, sqlConnection, events)
                                    Finally
                                        connmgr.ReleaseConnection(sqlConnection)
                                    End Try
                                ElseIf pkgLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
                                    ' The connection manager ID is passed as the connection
                                    ' argument of GetBinaryPackageFromCatalog.
                                    dynamicFlowPackage = GetBinaryPackageFromCatalog(pkg.Connections, dynamicFlowComponent.RuntimeConnectionCollection(0).ConnectionManagerID, nuggetPackagePath)
                                End If

                                ' The nugget package's data flow task is located by the executable
                                ' ID stored on the nugget in DataFlowTaskID.
                                Dim dataFlowTask As TaskHost = dynamicFlowPackage.Executables(dynamicFlowComponent.CustomPropertyCollection("DataFlowTaskID").Value)
                                Dim dataFlowTaskPipe As MainPipe = CType(dataFlowTask.InnerObject, MainPipe)

                                ' The start output supplies the upstream column keys and the end
                                ' input the downstream column keys used in the maps below.
                                Dim flowDirectionStartOutput = DynamicFlowHelper.FindStartOutput(dataFlowTaskPipe)
                                'Annoying to leave unused but it's okay.
                                'Not worth refactoring everything just to get rid of a small piece of unused code like this.
                                Dim flowDirectionStartInput = DynamicFlowHelper.FindStartInput(dataFlowTaskPipe)

                                Dim flowDirectionEndInput = DynamicFlowHelper.FindEnd(dataFlowTaskPipe)
                                'Annoying but unused for now
                                Dim flowDirectionEndOutput = DynamicFlowHelper.FindEndOutput(dataFlowTaskPipe)

                                ' upstreamColumnMap pairs start-output columns with parent
                                ' upstream columns, downstreamColumnMap pairs nugget flow columns
                                ' with parent downstream input columns, and renameCulumnMap pairs
                                ' upstream columns with new names, all keyed and valued by
                                ' identification strings except the names.
                                Dim upstreamColumnMap As Dictionary(Of String, String) = New Dictionary(Of String, String)
                                Dim downstreamColumnMap As Dictionary(Of String, String) = New Dictionary(Of String, String)

                                Dim renameCulumnMap As Dictionary(Of String, String) = New Dictionary(Of String, String)

                                ' Only input columns with a non-empty MappedColumnID property are
                                ' mapped; its value is turned into the name of a start-output
                                ' column.
                                For Each flowInputColumn As IDTSInputColumn100 In dynamicFlowComponent.InputCollection(0).InputColumnCollection
                                    Dim flowInputColumnCustomProperty = SharedMethods.GetCustomPropertyInCollection(flowInputColumn.CustomPropertyCollection, "MappedColumnID")
                                    If flowInputColumnCustomProperty IsNot Nothing AndAlso flowInputColumnCustomProperty.Value.ToString.Length > 0 Then
                                        Dim upstreamColumn = flowDirectionStartOutput.OutputColumnCollection(DynamicFlowHelper.GetColumnNameFromRefID(flowInputColumnCustomProperty.Value.ToString()))

                                        Dim outputColumn As IDTSOutputColumn100 = Nothing

                                        Dim strColumnIDString As String = String.Empty
                                        ' The parent column is first looked up in the upstream
                                        ' output by the input column's name; the indexer throws
                                        ' when it is absent, and the empty Catch leads to the
                                        ' fallback below.
                                        Try
                                            outputColumn = upstreamOutput.OutputColumnCollection(flowInputColumn.Name)
                                            strColumnIDString = outputColumn.IdentificationString
                                        Catch
                                        End Try

                                        ' Fallback: search the virtual inputs of the upstream
                                        ' component for that name, taking the first match.
                                        If outputColumn Is Nothing Then
                                            For Each upstreamInput As IDTSInput100 In upstreamOutput.Component.InputCollection
                                                Dim tempVirtualColumn = FindColumn(upstreamInput.GetVirtualInput.VirtualInputColumnCollection, flowInputColumn.Name)
                                                If tempVirtualColumn IsNot Nothing Then
                                                    ' The number in parentheses is replaced by the
                                                    ' lineage id, so an identification string ending
                                                    ' "(-12)" for a column with lineage id 57 ends
                                                    ' "(57)".
                                                    strColumnIDString = Regex.Replace(tempVirtualColumn.IdentificationString, "\(\-?[0-9]+\)", String.Format("({0})", tempVirtualColumn.LineageID))
                                                    Exit For
                                                End If
                                            Next
                                        End If

                                        ' Neither lookup found the column, so the nugget can't be
                                        ' wired.
                                        If String.IsNullOrEmpty(strColumnIDString) Then
                                            Throw New Exception(String.Format("Could not find output column '{0}' in the output. Most likely because it was not setup as an input column in '{1}'.", flowInputColumn.Name, nuggetPackagePath))
                                        End If

                                        ' Add throws if two input columns point at the same
                                        ' start-output column.
                                        upstreamColumnMap.Add(upstreamColumn.IdentificationString, strColumnIDString)

                                        ' A positive SynchronousInputID means the nugget's output
                                        ' is synchronous with its input, so pass-through input
                                        ' columns also need a downstream mapping.
                                        If dynamicFlowComponent.OutputCollection(0).SynchronousInputID > 0 Then
                                            downstreamColumnMap.Add(upstreamColumn.IdentificationString, flowInputColumn.IdentificationString)
                                        End If

                                    End If
                                Next

                                ' Only output columns with a non-empty OutputColumnName property
                                ' are mapped; that value names the column at the nugget flow's
                                ' end, while the output column's own name is what the parent's
                                ' downstream input sees.
                                For Each flowOutputColumn As IDTSOutputColumn100 In dynamicFlowComponent.OutputCollection(0).OutputColumnCollection
                                    Dim flowOutputColumnCustomProperty = SharedMethods.GetCustomPropertyInCollection(flowOutputColumn.CustomPropertyCollection, "OutputColumnName")
                                    If flowOutputColumnCustomProperty IsNot Nothing AndAlso flowOutputColumnCustomProperty.Value.ToString.Length > 0 Then
                                        ' Looked up among the end input's selected columns first,
                                        ' then among its virtual columns, whose identification
                                        ' string gets the same lineage id substitution.
                                        Dim downstreamColumn As IDTSObject100 = DynamicFlowHelper.FindColumnByName(flowDirectionEndInput.InputColumnCollection, flowOutputColumnCustomProperty.Value.ToString())
                                        Dim downstreamColumnIdentificationString = String.Empty
                                        If downstreamColumn Is Nothing Then
                                            Dim tempVirtualColumn = FindColumn(flowDirectionEndInput.GetVirtualInput.VirtualInputColumnCollection, flowOutputColumnCustomProperty.Value.ToString())
                                            If tempVirtualColumn IsNot Nothing Then
                                                downstreamColumn = tempVirtualColumn
                                                downstreamColumnIdentificationString = Regex.Replace(tempVirtualColumn.IdentificationString, "\(\-?[0-9]+\)", String.Format("({0})", tempVirtualColumn.LineageID))
                                            End If
                                        Else
                                            'Recording the rename column. rename does not change the upstream column.
                                            If flowOutputColumnCustomProperty.Value.ToString <> flowOutputColumn.Name Then
                                                ' The rename is keyed by the upstream output column
                                                ' that this end-input column reads, found by lineage
                                                ' id.
                                                Dim upstreamIDString As String = FindUpstreamOutputColumnIdentificationString(dataFlowTaskPipe, CType(downstreamColumn, IDTSInputColumn100))
                                                renameCulumnMap.Add(upstreamIDString, flowOutputColumn.Name)
                                            End If
                                            downstreamColumnIdentificationString = downstreamColumn.IdentificationString
                                        End If

                                        ' The same two-step lookup on the parent's downstream
                                        ' input, by the nugget output column's name.
                                        Dim downstreamInputOutputColumn As IDTSObject100 = DynamicFlowHelper.FindColumnByName(downstreamInput.InputColumnCollection, flowOutputColumn.Name)
                                        Dim downstreamInputOutputColumnIdentificationString As String = String.Empty

                                        If downstreamInputOutputColumn Is Nothing Then
                                            Dim tempVirtualInputColumn = FindColumn(downstreamInput.GetVirtualInput().VirtualInputColumnCollection, flowOutputColumn.Name)

                                            If tempVirtualInputColumn IsNot Nothing Then
                                                downstreamInputOutputColumn = tempVirtualInputColumn
                                                downstreamInputOutputColumnIdentificationString = Regex.Replace(tempVirtualInputColumn.IdentificationString, "\(\-?[0-9]+\)", String.Format("({0})", tempVirtualInputColumn.LineageID))
                                            End If
                                        Else
                                            downstreamInputOutputColumnIdentificationString = downstreamInputOutputColumn.IdentificationString
                                        End If

                                        ' A column found in neither place can't be received
                                        ' downstream, so replacement stops with advice to mark it
                                        ' available.
                                        If downstreamInputOutputColumn Is Nothing Then
                                            Throw New Exception(String.Format("Could not find output column '{0}' from the Data Flow Nugget Transform on the input of the '{1}'. Ensure that '{0}' has been marked as Available in '{1}'", flowOutputColumn.Name, downstreamInput.Component.Name))
                                        End If

                                        downstreamColumnMap.Add(downstreamColumnIdentificationString, downstreamInputOutputColumnIdentificationString)


                                    End If
                                Next

                                ' Recorded for removal once every nugget in this data flow has
                                ' been replaced.
                                matchingComponentIDs.Add(dynamicFlowComponent.ID)

                                ' InsertDynamicFlow receives both packages, both task hosts, the
                                ' wiring points and all the maps, and returns the package that is
                                ' saved below.
                                Dim myDataFlowManager As DataflowManager = New DataflowManager()
                                Dim resultPkg = myDataFlowManager.InsertDynamicFlow(
                                nuggetPackagePath, pkg, executableHost, dynamicFlowPackage, dataFlowTask, upstreamOutput, downstreamInput, upstreamColumnMap, downstreamColumnMap, connManagerMappings, variableMappings, dataFlowTaskPipe, downstreamInput.Component, dynamicFlowComponent, renameCulumnMap)

                                CopyPackageLevelParameters(pkg, dynamicFlowPackage)

                                If Not String.IsNullOrEmpty(Me.NuggetPackageSaveLocation) Then
                                    Try
                                        ' This changes the property itself, so the backslash is
                                        ' added once and later nuggets see the amended value.
                                        If Not Me.NuggetPackageSaveLocation.EndsWith("\") Then
                                            Me.NuggetPackageSaveLocation &= "\"
                                        End If

                                        ' Serializing here means a package that can't be saved is
                                        ' reported and left out; a repeated component name in the
                                        ' same data flow reaches the same Catch through
                                        ' packages.Add.
                                        Dim projectXml As String = String.Empty
                                        resultPkg.SaveToXML(projectXml, Nothing)
                                        packages.Add(Me.NuggetPackageSaveLocation & dynamicFlowComponent.Name & ".dtsx", resultPkg)
                                    Catch ex As Exception
                                        componentEvents.FireInformation(0, "Replace Nugget", "Could not save Nugget Package because of error: " & ex.Message, "", 0, False)
                                    End Try

                                End If
                            Next

                            ' Removal waits until every nugget in this data flow has been
                            ' processed.
                            For Each id As Integer In matchingComponentIDs
                                dataFlow.ComponentMetaDataCollection.RemoveObjectByID(id)
                            Next

                            Try

                                ' Existing files are overwritten; one failed write stops the
                                ' remaining writes and is reported only as information, not as an
                                ' error.
                                For Each kvp As KeyValuePair(Of String, Package) In packages
                                    Dim projectXml = String.Empty
                                    kvp.Value.SaveToXML(projectXml, Nothing)
                                    File.WriteAllText(kvp.Key, projectXml)
                                Next
                            Catch ex As Exception
                                componentEvents.FireInformation(0, "Replace Nugget", "Could not save Write Nugget Package because of error: " & ex.Message, "", 0, False)
                            End Try

                        End If
                    End If
                End If

            Next

        End Sub

        ''' <summary>
        ''' Finds, on the component the input column reads from, the output column with the same
        ''' lineage id and returns its identification string, or an empty string when none matches.
        ''' </summary>
        Private Function FindUpstreamOutputColumnIdentificationString(pipe As MainPipe, inputColumn As IDTSInputColumn100) As String
            'There should only be one upstream component/output
            Dim upstreamOutputs = CType(pipe, IDTSPipeline100).ComponentMetaDataCollection(inputColumn.UpstreamComponentName).OutputCollection

            For Each upstreamOutput As IDTSOutput100 In upstreamOutputs
                For Each ultimateColumn As IDTSOutputColumn100 In upstreamOutput.OutputColumnCollection
                    If ultimateColumn.LineageID = inputColumn.LineageID Then
                        Return ultimateColumn.IdentificationString
                    End If
                Next
            Next

            Return String.Empty

        End Function

        ''' <summary>
        ''' Exact, case-sensitive match on the identification string; returns Nothing when absent.
        ''' </summary>
        Private Function FindColumn(ByVal columnCollection As IDTSInputColumnCollection100, columnId As String) As IDTSInputColumn100
            Return (From x In columnCollection.OfType(Of IDTSInputColumn100)() Where x.IdentificationString = columnId).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Case-insensitive match on the virtual column's identification string, its name, or the
        ''' double-quoted part of columnId: for a columnId containing "Order Id" in quotes the third
        ''' test compares names with Order Id. The first match wins; Nothing when none matches.
        ''' </summary>
        Private Function FindColumn(ByVal columnCollection As IDTSVirtualInputColumnCollection100, columnId As String) As IDTSVirtualInputColumn100
            Dim matchString As String
            Dim match = Regex.Match(columnId, "(?:\"")(\w+\s*)+(?:\"")", RegexOptions.IgnoreCase)
            matchString = If(match Is Nothing, String.Empty, match.Value.Trim(CType("""", Char)))

            Dim returnValue As IDTSVirtualInputColumn100 = (From x In columnCollection.OfType(Of IDTSVirtualInputColumn100)()
                                                            Where String.Compare(x.IdentificationString, columnId, StringComparison.InvariantCultureIgnoreCase) = 0 _
                                                            OrElse String.Compare(x.Name, columnId, StringComparison.InvariantCultureIgnoreCase) = 0 _
                                                            OrElse String.Compare(x.Name, matchString, StringComparison.InvariantCultureIgnoreCase) = 0).FirstOrDefault()
            Return returnValue
        End Function

        ''' <summary>
        ''' Adds to the parent each nugget package parameter whose name the parent lacks, with name
        ''' and data type only; values aren't copied and parameters the parent already has are left
        ''' unchanged.
        ''' </summary>
        Private Sub CopyPackageLevelParameters(pkg As Package, dynamicFlowPackage As Package)

            For Each item As Parameter In (From param As Parameter In dynamicFlowPackage.Parameters.OfType(Of Parameter)() Where Not pkg.Parameters.Contains(param.Name))
                pkg.Parameters.Add(item.Name, item.DataType)
            Next

        End Sub


    End Class

End Namespace
