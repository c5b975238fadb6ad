' Runs a child SSIS package as a control-flow task. The child is loaded from a file or from SQL
' Server, receives parent variable values and connection strings, runs, and then hands chosen
' variable values back to the parent. Before the run the child is validated and its executables
' are walked recursively. In each data flow, any nugget component is replaced by the data flow of
' another package, joined to the nugget's upstream output and downstream input through column
' mappings. The Mappings list is the shared state: LoadFromXML fills it, SavetoXML writes it, and
' the three mapping methods read it, each filtering on MappingType. Execute fixes the order: load,
' map variables, map connections, replace nuggets, execute, report errors, read variables back.
Imports System.IO
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Text.RegularExpressions
Imports ZENMEFEN.TaskFactory.DynamicData
Imports ZENMEFEN.Library.Core
Imports System.ComponentModel


Namespace AdvancedExecutePackageTask

    ''' <summary>
    ''' EditorBrowsable(Never) hides the class from IntelliSense, and DtsTask registers it with the
    ''' SSIS designer together with its UI type. Because the class implements IDTSComponentPersist,
    ''' its state is saved and loaded by LoadFromXmlImpl and SaveToXmlImpl rather than by default
    ''' serialization.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    <Guid("37986CE7-1D86-41a2-B74F-45D5AC6FDD79"), _
    DtsTask(DisplayName:="TF Advanced Execute Package Task", _
    Description:="Use the Advanced Execute Package to execute a child package using variable mappings to send or retrieve values", _
    TaskContact:="Advanced Execute Package Task; GarbeNix, Inc; Task Factory (c) 2009-2016 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example", IconResource:="ZENMEFEN.TaskFactory.AdvancedExecutePackage.ico", TaskType:="DTS100", UITypeName:="ZENMEFEN.TaskFactory.AdvancedExecutePackageTask.UI.AdvancedExecutePackageUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")> _
    Public Class AdvancedExecutePackageTask
        Inherits Task
        Implements IDTSComponentPersist
        ''' <summary>
        ''' Each record links a parent-side SourceObject to a child-side TargetObject. MappingType
        ''' is "Variable" or "Connection", and MappingDirection applies only to variables. The
        ''' comparisons are ordinal, so any other spelling or casing makes the record do nothing at
        ''' run time.
        ''' </summary>
        Private _mappings As List(Of MappingCollection.mappingRecord)
        ''' <summary>
        ''' For File_System this is a file path. For SQL_Server the text before the first backslash
        ''' is dropped and the rest is the package path: "SRV\Folder\Pkg" loads "Folder\Pkg". A
        ''' SQL_Server path with no backslash makes Substring throw, and Execute then reports
        ''' Failure.
        ''' </summary>
        Private pkgPath As String = ""
        ''' <summary>
        ''' Folder for copies of packages rewritten with nugget flows. Empty means no copies are
        ''' written.
        ''' </summary>
        Private _nuggetPackageSaveLocation As String = ""
        Private pkgLocation As Enums.SSISStorageLocation
        ''' <summary>
        ''' Applied to the Application object only when non-empty, and always before the load call,
        ''' so that encrypted child packages can be opened.
        ''' </summary>
        Private mPackagePassword As String = String.Empty
        ''' <summary>
        ''' Name of a connection manager in the parent's Connections. Only SQL_Server loading uses
        ''' it, to reach the server that holds the child.
        ''' </summary>
        Private mConnectionManager As String = String.Empty
        Private mCatalogEnvironment As String = String.Empty
        Private mCatalogExecutionMode As Enums.SsisCatalogExecutionMode
        Private _RunIn32BitMode As Boolean

        Public Overrides Sub InitializeTask(connections As Connections, variableDispenser As VariableDispenser, events As IDTSInfoEvents, log As IDTSLogging, eventInfos As EventInfos, logEntryInfos As LogEntryInfos, refTracker As ObjectReferenceTracker)
            MyBase.InitializeTask(connections, variableDispenser, events, log, eventInfos, logEntryInfos, refTracker)
        End Sub

        ''' <summary>
        ''' Creating the list here keeps Mappings non-null, so Execute's mapping loops and
        ''' LoadFromXML's Clear work even before anything has been loaded.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            _mappings = New List(Of MappingCollection.mappingRecord)
        End Sub

        ''' <summary>
        ''' The getter returns the live list, so changes made through it are seen directly by
        ''' Execute and SavetoXML.
        ''' </summary>
        Public Property Mappings() As List(Of MappingCollection.mappingRecord)
            Get
                Return _mappings
            End Get
            Set(value As List(Of MappingCollection.mappingRecord))
                _mappings = value
            End Set
        End Property

        <TaskPropertyAttribute()>
        Public Property PackagePath() As String
            Get
                Return pkgPath
            End Get
            Set(value As String)
                pkgPath = value
            End Set
        End Property

        <TaskPropertyAttribute()>
        Public Property NuggetPackageSaveLocation() As String
            Get
                Return _nuggetPackageSaveLocation
            End Get
            Set(value As String)
                _nuggetPackageSaveLocation = value
            End Set
        End Property

        <TaskPropertyAttribute()>
        Public Property PackageLocation() As Enums.SSISStorageLocation
            Get
                Return pkgLocation
            End Get
            Set(value As Enums.SSISStorageLocation)
                pkgLocation = value
            End Set
        End Property

        <TaskPropertyAttribute(), _
        PasswordPropertyText(True)> _
        Public Property PackagePassword() As String
            Get
                Return mPackagePassword
            End Get
            Set(value As String)
                mPackagePassword = value
            End Set
        End Property

        <TaskPropertyAttribute()> _
        Public Property ConnectionManager() As String
            Get
                Return mConnectionManager
            End Get
            Set(value As String)
                mConnectionManager = value
            End Set
        End Property

        <TaskPropertyAttribute()> _
        Public Property CatalogEnvironment() As String
            Get
                Return mCatalogEnvironment
            End Get
            Set(value As String)
                mCatalogEnvironment = value
            End Set
        End Property

        <TaskPropertyAttribute()>
        Public Property CatalogExecutionMode() As Enums.SsisCatalogExecutionMode
            Get
                Return mCatalogExecutionMode
            End Get
            Set(value As Enums.SsisCatalogExecutionMode)
                mCatalogExecutionMode = value
            End Set
        End Property

        <TaskPropertyAttribute()>
        Public Property RunIn32BitMode As Boolean
            Get
                Return _RunIn32BitMode
            End Get
            Set(value As Boolean)
                _RunIn32BitMode = value
            End Set
        End Property

        ''' <summary>
        ''' The result starts as Success and is then replaced by the child package's own Execute
        ''' result. Any exception thrown along the way is reported as an error and turns the result
        ''' into Failure. Child errors are re-fired on the parent but do not change the returned
        ''' result on their own.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
            Dim retval As DTSExecResult = DTSExecResult.Success
            ' The same PackageEvents wrapper around the parent's events is passed to every load
            ' call and to the child's Execute.
            Dim events As PackageEvents = New PackageEvents(componentEvents)
            Try
                Dim pkgApp As Application = New Microsoft.SqlServer.Dts.Runtime.Application()
                Dim pkg As Package = Nothing
                componentEvents.FireInformation(0, "Executing Package: ", PackagePath, "", 0, False)

                If (Not String.IsNullOrEmpty(PackagePassword)) Then
                    pkgApp.PackagePassword = PackagePassword
                End If

                ' A location other than File_System or SQL_Server loads nothing, and the later
                ' steps then fail into the outer Catch.
                If PackageLocation = Enums.SSISStorageLocation.File_System Then
                    Try
                        pkg = pkgApp.LoadPackage(PackagePath, events)
                    Catch ex As System.Exception
                        ' Rethrowing with the path added lets the outer Catch report which package
                        ' failed to load.
                        Throw New Exception("Could not load package '" & PackagePath & "'. Error was '" & ex.Message)
                    End Try

                ElseIf PackageLocation = Enums.SSISStorageLocation.SQL_Server Then
                    Dim m_connectionManager As ConnectionManager
                    ' The connection is looked up by name. An unknown name throws and ends as
                    ' Failure.
                    m_connectionManager = connections(mConnectionManager)

                    ' Only the length of the server segment is used, to cut it and the backslash
                    ' off the path.
                    Dim ServerConnection = PackagePath.Substring(0, PackagePath.IndexOf("\", StringComparison.Ordinal))
                    Dim PackageConnection = PackagePath.Substring(ServerConnection.Length + 1)

                    Dim sqlConnection As Object = Nothing
                    Try
                        'use an sql server package
                        sqlConnection = m_connectionManager.AcquireConnection(Nothing)
                        ' LoadFromSqlServer2 takes the acquired connection object in place of a
                        ' server name and credentials.
                        pkg = pkgApp.LoadFromSqlServer2(PackageConnection, sqlConnection, events)
                    Catch ex As System.Exception
                        Throw New Exception("Could not load package '" & PackageConnection & "'. Error was '" & ex.Message)
                    Finally
                        ' The connection is released in Finally so it is freed whether or not the
                        ' load succeeds. It is skipped when AcquireConnection itself failed.
                        If sqlConnection IsNot Nothing Then
                            m_connectionManager.ReleaseConnection(sqlConnection)
                        End If
                    End Try
                End If

                ' Variables and connection strings are written into the child before
                ' ReplaceDynamicFlow validates it and before Execute runs it, so both steps see
                ' the parent's values.
                MapPackageVariablesBeforeExecution(pkg, variableDispenser)
                MapConnectionsBeforeExecution(connections, pkg)

                'do dynamic data flow
                ReplaceDynamicFlow(pkg, componentEvents, connections, events)

                pkg.DisableEventHandlers = False
                ' Connections and variables are passed as Nothing, so the child runs on its own
                ' collections, which now hold the mapped values.
                retval = pkg.Execute(Nothing, Nothing, events, Nothing, Nothing)
                'fire the errors
                For Each pkgError As DtsError In pkg.Errors
                    componentEvents.FireError(0, "Execute", "Execute Package Failed Error: " & pkgError.Description, String.Empty, 0)
                Next
                ' Values are read back after every run, even a failed one. An exception here turns
                ' a successful child run into Failure.
                SetVariablesAfterExecution(pkg, variableDispenser)

            Catch ex As Exception
                ' ToString includes the inner details and stack trace, not only the message.
                componentEvents.FireError(0, "Execute", ex.ToString(), String.Empty, 0)
                retval = DTSExecResult.Failure
            End Try
            Return retval
        End Function

        ''' <summary>
        ''' Only the ConnectionString is copied, from the parent manager named SourceObject to the
        ''' child manager named TargetObject. Either name being unknown throws from the collection
        ''' indexer.
        ''' </summary>
        Private Sub MapConnectionsBeforeExecution(connections As Connections, ByRef pkg As Package)
            Dim mapping As MappingCollection.mappingRecord
            For Each mapping In Mappings
                If (String.Compare(mapping.MappingType, "Connection", StringComparison.Ordinal) = 0) Then
                    pkg.Connections(mapping.TargetObject).ConnectionString = connections(mapping.SourceObject).ConnectionString
                End If
            Next
        End Sub

        ''' <summary>
        ''' For Read and Read_And_Write mappings, the parent variable named SourceObject receives
        ''' the child variable TargetObject's value after execution. Write-only mappings are skipped
        ''' here.
        ''' </summary>
        Private Sub SetVariablesAfterExecution(pkg As Package, variableDispenser As VariableDispenser)
            Dim mapping As MappingCollection.mappingRecord
            Dim targetVariable As String
            Dim sourceVariable As String

            For Each mapping In Mappings
                If (String.Compare(mapping.MappingType, "Variable", StringComparison.Ordinal) = 0) Then
                    Try
                        targetVariable = mapping.TargetObject
                        sourceVariable = mapping.SourceObject

                        If mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_Variable_Value_From_Child_Package Then
                            'Set the value of the mapped variable according to the value on the child package
                            SharedMethods.SetVariable(variableDispenser, sourceVariable, pkg.Variables(targetVariable).Value)
                        End If
                    Catch ex As Exception
                        ' The first failing mapping stops the loop, and the exception ends the
                        ' task as Failure.
                        Throw New Exception(String.Format("Failed to map variable {0} to {1} for package {2} [Mapping Type={3}]. Error: {4}", mapping.SourceObject, mapping.TargetObject, pkgPath, mapping.MappingDirectionText, ex.Message))
                    End Try
                End If
            Next
        End Sub

        ''' <summary>
        ''' For Write and Read_And_Write mappings, the child variable named TargetObject is set from
        ''' the parent variable SourceObject before validation and execution.
        ''' </summary>
        Private Sub MapPackageVariablesBeforeExecution(ByRef pkg As Package, variableDispenser As VariableDispenser)
            Dim mapping As MappingCollection.mappingRecord
            For Each mapping In Mappings
                If (String.Compare(mapping.MappingType, "Variable", StringComparison.Ordinal) = 0) Then
                    Dim targetVariable As String = String.Empty
                    Dim sourceVariable As String = String.Empty
                    Try
                        targetVariable = mapping.TargetObject
                        sourceVariable = mapping.SourceObject
                        If mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Read_And_Write_Variable_From_Child_Package OrElse mapping.MappingDirection = Enums.AdvancedPackageMappingDirection.Write_Variable_To_Child_Package Then
                            'Set the value of the mapped variable according to the value on the parent package
                            If Not mapping.TargetObject.Contains("$Package") AndAlso Not mapping.TargetObject.Contains("$Project") Then
                                pkg.Variables(targetVariable).Value = SharedMethods.GetVariable(variableDispenser, sourceVariable)
                            End If
                        End If
                    Catch ex As Exception
                        Throw New Exception(String.Format("Failed to map variable {0} to {1} for package {2} [Mapping Type={3}]. Error: {4}", mapping.SourceObject, mapping.TargetObject, pkgPath, mapping.MappingDirectionText, ex.Message))
                    End Try
                End If
            Next

        End Sub

        ''' <summary>
        ''' The license check with its feature key runs first. The result returned is the base
        ''' class's validation.
        ''' </summary>
        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
            Licensing.CheckLicense("IsAdvancedExecutePackageTaskEnabled")
            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
        End Function

        ''' <summary>
        ''' The element must be named exactly AdvancedExecutePackageTask. Properties load first,
        ''' then the mappings are rebuilt from scratch.
        ''' </summary>
        Private Sub LoadFromXmlImpl(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            If node.Name <> "AdvancedExecutePackageTask" Then
                Throw New Exception(String.Format("Unexpected task element when loading task - {0}.", "AdvancedExecutePackageTask"))
            End If

            PropertyPersister.LoadFromXML(Me, node, infoEvents)

            ' GetElementsByTagName searches all descendants, so a Mappings element at any depth
            ' contributes records.
            Dim mappingNodes = node.GetElementsByTagName("Mappings")
            ' Clearing first stops a second load from appending duplicate records.
            Me.Mappings.Clear()

            For Each mappingNode As XmlNode In mappingNodes
                ' Child nodes are cast to XmlElement, so a Mappings element is expected to hold
                ' only elements.
                For Each childNode As XmlElement In mappingNode.ChildNodes
                    If String.Compare(childNode.Name, "Mapping", StringComparison.Ordinal) = 0 Then
                        Dim mapping As New MappingCollection.mappingRecord()
                        ' GetNamedItem returns Nothing for a missing attribute, so TargetObject,
                        ' SourceObject and MappingType must all be present.
                        mapping.TargetObject = childNode.Attributes.GetNamedItem("TargetObject").Value.ToString()
                        mapping.SourceObject = childNode.Attributes.GetNamedItem("SourceObject").Value.ToString()
                        mapping.MappingType = childNode.Attributes.GetNamedItem("MappingType").Value.ToString()

                        ' Connection records skip this block and keep the default direction, even
                        ' though SaveToXmlImpl writes one for them.
                        If mapping.MappingType = "Variable" Then
                            ' MappingDirection is available only for variables
                            If childNode.Attributes.GetNamedItem("MappingDirection").Value.Length > 0 Then
                                Try
                                    ' The numeric form such as "2" is tried first. If CInt fails,
                                    ' Enum.Parse accepts a member name such as
                                    ' Read_Variable_Value_From_Child_Package, so both written
                                    ' forms load.
                                    mapping.MappingDirection = CInt(childNode.Attributes.GetNamedItem("MappingDirection").Value)
                                Catch ex As Exception
                                    'There were issues where people were missing the MappingDirection on package level properties (even through they were mapped)

                                    'Check if it's a label instead of a number
                                    mapping.MappingDirection = CType([Enum].Parse(GetType(Enums.AdvancedPackageMappingDirection), childNode.Attributes.GetNamedItem("MappingDirection").Value), Integer)
                                End Try
                            End If
                        End If

                        Me.Mappings.Add(mapping)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Properties are written by PropertyPersister, and then one Mapping element per record is
        ''' nested under a Mappings element inside the task element. This is the shape
        ''' LoadFromXmlImpl reads back.
        ''' </summary>
        Private Sub SaveToXmlImpl(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SavetoXML

            Dim taskElement As XmlElement = PropertyPersister.SaveToXML(Me, doc)

            'Mapplings
            Dim MappingsElem As XmlElement = doc.CreateElement("Mappings")
            taskElement.AppendChild(MappingsElem)

            Dim mapping As MappingCollection.mappingRecord
            For Each mapping In Mappings
                Dim node As XmlElement = doc.CreateElement("Mapping")

                Dim attr As XmlAttribute = doc.CreateAttribute("TargetObject")
                attr.Value = mapping.TargetObject
                node.Attributes.Append(attr)

                attr = doc.CreateAttribute("SourceObject")
                attr.Value = mapping.SourceObject
                node.Attributes.Append(attr)

                MappingsElem.AppendChild(node)

                attr = doc.CreateAttribute("MappingDirection")
                ' The direction is written for every record, connections included. The loader
                ' ignores it on those.
                attr.Value = mapping.MappingDirection.ToString
                node.Attributes.Append(attr)

                MappingsElem.AppendChild(node)

                attr = doc.CreateAttribute("MappingType")
                attr.Value = mapping.MappingType
                node.Attributes.Append(attr)

                MappingsElem.AppendChild(node)
            Next

            ' The task element is attached to the document only after all mappings have been added
            ' to it.
            doc.AppendChild(taskElement)
        End Sub

        ''' <summary>
        ''' Turns a custom property holding a serialized SimpleMapping list into a dictionary. It
        ''' returns Nothing when the property is empty. Entries with an empty TargetObject are
        ''' skipped. With sourceIsKey False, {Source "ParentConn", Target "NuggetConn"} yields
        ''' "NuggetConn" → "ParentConn", and a target of "&lt;ignore&gt;" is dropped. Duplicate keys
        ''' make Add throw.
        ''' </summary>
        Private Function GetMappingsFromSimpleMappingsProperty(component As IDTSComponentMetaData100, propertyName As String, Optional sourceIsKey As Boolean = True) As Dictionary(Of String, String)
            Dim simpleMappingsPropertyValue = component.CustomPropertyCollection(propertyName).Value.ToString()

            Dim mapping As Dictionary(Of String, String) = Nothing
            If Not String.IsNullOrEmpty(simpleMappingsPropertyValue) Then
                mapping = New Dictionary(Of String, String)
                Dim simpleMappings As List(Of SimpleMapping) = Nothing
                simpleMappings = SharedMethods.DeserializeListObject(Of SimpleMapping)(simpleMappingsPropertyValue)
                For Each sm In simpleMappings
                    If Not String.IsNullOrEmpty(sm.TargetObject) Then
                        If sourceIsKey Then
                            If sm.SourceObject <> "<ignore>" Then mapping.Add(sm.SourceObject, sm.TargetObject)
                        Else
                            If sm.TargetObject <> "<ignore>" Then mapping.Add(sm.TargetObject, sm.SourceObject)
                        End If
                    End If
                Next
            End If
            Return mapping
        End Function

        ''' <summary>
        ''' The child must validate before any rewriting. On failure, each validation error is fired
        ''' and an exception is thrown. The walk then starts from the package itself, which acts as
        ''' the top-level sequence.
        ''' </summary>
        Private Sub ReplaceDynamicFlow(pkg As Package, componentEvents As IDTSComponentEvents, connections As Connections, Optional events As PackageEvents = Nothing)

            ' The parent's connections and the child's own variables are used, so the values
            ' mapped earlier are in place during validation.
            If pkg.Validate(connections, pkg.Variables, Nothing, Nothing) <> DTSExecResult.Success Then
                For Each pkgError As DtsError In pkg.Errors
                    componentEvents.FireError(0, PackagePath, pkgError.Description, "", 0)
                Next
                Throw New Exception("Could not validate package '" & PackagePath & ".")
            End If

            'run through executables to find datenugget, and do magic if there are any
            ReplaceDataNuggetsInSequence(pkg, pkg, componentEvents, events)
        End Sub

        ''' <summary>
        ''' Replace Dynamic DataFlow in a sequence
        ''' </summary>
        Private Sub ReplaceDataNuggetsInSequence(pkg As Package, sequence As IDTSSequence, componentEvents As IDTSComponentEvents, Optional events As PackageEvents = Nothing)
            ' A single Application loads every nugget package found in this sequence.
            Dim pkgApp As Application = New Microsoft.SqlServer.Dts.Runtime.Application()
            For Each exe As Executable In sequence.Executables
                Dim pkgTaskHost As TaskHost = Nothing
                Try
                    ' The conversion fails for containers and the failure is swallowed, leaving
                    ' Nothing. Such executables are then treated as sequences.
                    pkgTaskHost = exe
                Catch
                End Try

                If pkgTaskHost Is Nothing Then
                    Dim subSequence As IDTSSequence = exe

                    ' Empty containers are not descended into. Non-empty ones are searched
                    ' recursively with the same package.
                    If subSequence.Executables.Count > 0 Then
                        ReplaceDataNuggetsInSequence(pkg, subSequence, componentEvents, events)
                    End If
                Else
                    ' Only Data Flow tasks, whose inner object is a MainPipe, are examined. Every
                    ' other task is left unchanged.
                    If TypeOf pkgTaskHost.InnerObject Is MainPipe Then
                        Dim dataFlow As MainPipe = pkgTaskHost.InnerObject

                        ' Copying the matches into a List fixes the set being iterated while
                        ' InsertDynamicFlow and the later removals change the data flow.
                        Dim dataflowComponents As List(Of IDTSComponentMetaData100) = New List(Of IDTSComponentMetaData100)(DynamicFlowHelper.FindMatchingComponents(dataFlow, "{2E42D45B-F83C-400F-8D77-61DDE6A7DF29}", "ZENMEFEN.TaskFactory.DynamicData.DataFlowNugget", True))
                        ' Despite the name, these are component IDs. They are removed only after
                        ' every nugget in this data flow has been processed.
                        Dim indexesToDelete As List(Of Integer) = New List(Of Integer)()
                        ' Maps a target file path to the rewritten package. Files are written only
                        ' after the nugget components have been removed.
                        Dim updatedPackageOutput As Dictionary(Of String, Package) = New Dictionary(Of String, Package)()
                        If dataflowComponents.Any() Then

                            For Each comp As IDTSComponentMetaData100 In dataflowComponents
                                ' Both calls pass False, so the dictionaries are keyed by the
                                ' nugget-side name with the parent-side name as the value.
                                Dim kvpConnectionManager As Dictionary(Of String, String) = GetMappingsFromSimpleMappingsProperty(comp, "ConnectionManagerMappings", False)

                                Dim kvpVariables As Dictionary(Of String, String) = GetMappingsFromSimpleMappingsProperty(comp, "VariableMappings", False)

                                'find what upstream output is attached to the nugget
                                Dim upstreamPath = DynamicFlowHelper.FindDynamicFlowUpstreamOutput(dataFlow, comp)

                                'find what input is attached to the downstream
                                Dim downstreamPath = DynamicFlowHelper.FindDynamicFlowDownflowInput(dataFlow, comp)

                                Dim nuggetPackagePassword As String = comp.CustomPropertyCollection("DataFlowNuggetPackagePassword").Value.ToString()
                                If Not String.IsNullOrEmpty(nuggetPackagePassword) Then
                                    pkgApp.PackagePassword = nuggetPackagePassword
                                End If

                                Dim nuggetPackagePath As String = comp.CustomPropertyCollection("DataFlowNuggetPackage").Value.ToString()
                                ' The location is stored as an integer custom property and
                                ' converted to the same enum the task uses.
                                Dim nuggetPackageLocation As Enums.SSISStorageLocation = CType(CInt(comp.CustomPropertyCollection("PackageLocation").Value), Enums.SSISStorageLocation)
                                'load the package
                                Dim pkg2 As Package = Nothing
                                If nuggetPackageLocation = Enums.SSISStorageLocation.File_System Then
                                    pkg2 = pkgApp.LoadPackage(nuggetPackagePath, events)
                                ElseIf nuggetPackageLocation = Enums.SSISStorageLocation.SQL_Server Then
                                    ' SQL_Server nuggets load through the component's first
                                    ' runtime connection. Its manager is looked up by ID in the
                                    ' package that contains the nugget, and the full nugget path
                                    ' is used with no server prefix removed.
                                    Dim runtimeConnection = comp.RuntimeConnectionCollection(0)
                                    Dim m_connectionManager As ConnectionManager
                                    m_connectionManager = pkg.Connections(runtimeConnection.ConnectionManagerID)

                                    Dim PackageConnection = nuggetPackagePath

                                    'use an sql server package
                                    Dim nuggetConnection As Object = m_connectionManager.AcquireConnection(Nothing)
                                    Try
                                        pkg2 = pkgApp.LoadFromSqlServer2(PackageConnection, nuggetConnection, events)
                                    Finally
                                        ' The connection is released in Finally, even when the
                                        ' load throws.
                                        m_connectionManager.ReleaseConnection(nuggetConnection)
                                    End Try
                                End If

                                'get task
                                Dim nuggetTaskHost As TaskHost = pkg2.Executables(comp.CustomPropertyCollection("DataFlowTaskID").Value)
                                ' The task is found by the component's DataFlowTaskID property.
                                ' Its MainPipe supplies the start and end points used as the
                                ' splice boundaries.
                                Dim dataflow2 As MainPipe = nuggetTaskHost.InnerObject
                                Dim startOutput = DynamicFlowHelper.FindStartOutput(dataflow2)
                                Dim startInput = DynamicFlowHelper.FindStartInput(dataflow2)

                                Dim Endinput = DynamicFlowHelper.FindEnd(dataflow2)
                                Dim endOutput = DynamicFlowHelper.FindEndOutput(dataflow2)

                                'map the downstream columns to upstream columns
                                'dictionary with key being the lineage to the id
                                Dim kvpInputMapping As New Dictionary(Of String, String)()
                                'dictionary to map external columns to output columns
                                Dim kvpOutputMapping As New Dictionary(Of String, String)()
                                ' Key is the identification string of the nugget-internal output
                                ' column that feeds a renamed end column. Value is the outer
                                ' output column name.
                                Dim kvpPipelineColumnOutputMapping As New Dictionary(Of String, String)()
                                ' Each nugget input column whose MappedColumnID points to a column
                                ' of the start output is paired with the parent column of the same
                                ' name. The upstream output is searched first, then the virtual
                                ' inputs of the upstream component.
                                For Each input As IDTSInputColumn100 In comp.InputCollection(0).InputColumnCollection
                                    Dim customPropertyCollection = input.CustomPropertyCollection
                                    Dim customProp = SharedMethods.GetCustomPropertyInCollection(customPropertyCollection, "MappedColumnID")

                                    If customProp IsNot Nothing AndAlso customProp.Value.ToString().Length > 0 Then
                                        ' IDs of zero or below count as unmapped and are skipped.
                                        If Convert.ToInt32(customProp.Value) > 0 Then
                                            Dim outputColumn As IDTSOutputColumn100 = startOutput.OutputColumnCollection.FindObjectByID(Convert.ToInt32(customProp.Value))

                                            Dim upColumnOutput As IDTSOutputColumn100 = Nothing
                                            Dim upColumnOutputName As String = String.Empty
                                            Try
                                                ' The indexer throws when the name is absent. The
                                                ' exception is swallowed so the virtual-input search
                                                ' below can try instead.
                                                upColumnOutput = upstreamPath.OutputColumnCollection(input.Name)
                                                upColumnOutputName = upColumnOutput.IdentificationString
                                            Catch
                                            End Try

                                            If upColumnOutput Is Nothing Then
                                                For Each upstreamInput As IDTSInput100 In upstreamPath.Component.InputCollection
                                                    Dim foundInputColumn = FindColumn(upstreamInput.GetVirtualInput().VirtualInputColumnCollection, input.Name)
                                                    If foundInputColumn IsNot Nothing Then
                                                        ' Every parenthesised integer in the identification
                                                        ' string, negative ones included, is replaced by the
                                                        ' lineage ID. With LineageID 87, "...(-5)" becomes
                                                        ' "...(87)".
                                                        upColumnOutputName = Regex.Replace(foundInputColumn.IdentificationString, "\(\-?[0-9]+\)", "(" & foundInputColumn.LineageID & ")")
                                                        Exit For
                                                    End If
                                                Next
                                            End If

                                            If String.IsNullOrEmpty(upColumnOutputName) Then
                                                Throw New System.Exception(String.Format("Could not find output column '{0}' in the output. Most likely because it was not setup as an input column in '{1}'.", input.Name, nuggetPackagePath))
                                            End If

                                            ' Keyed by the start output column's identification
                                            ' string. Two inputs mapped to the same start column
                                            ' make Add throw.
                                            kvpInputMapping.Add(outputColumn.IdentificationString, upColumnOutputName)

                                            ' A synchronous nugget output carries its input
                                            ' columns through, so the start column is also mapped
                                            ' to the nugget input column for the downstream side.
                                            If comp.OutputCollection(0).SynchronousInputID > 0 Then
                                                kvpOutputMapping.Add(outputColumn.IdentificationString, input.IdentificationString)
                                            End If
                                        End If
                                    End If
                                Next

                                ' Each nugget output column's OutputColumnName names a column at
                                ' the nugget flow's end input. The selected columns are searched
                                ' first, then the virtual ones.
                                For Each output As IDTSOutputColumn100 In comp.OutputCollection(0).OutputColumnCollection
                                    Dim customPropertyCollection = output.CustomPropertyCollection
                                    Dim customProp = SharedMethods.GetCustomPropertyInCollection(customPropertyCollection, "OutputColumnName")
                                    If customProp IsNot Nothing AndAlso customProp.Value.ToString().Length > 0 Then
                                        'map the dataflown output column name to the datapump input
                                        Dim downColumn = DynamicFlowHelper.FindColumnByName(Endinput.InputColumnCollection, customProp.Value.ToString())
                                        Dim downColumnName As String = String.Empty
                                        If downColumn Is Nothing Then
                                            Dim inputColumn = FindColumn(Endinput.GetVirtualInput.VirtualInputColumnCollection, customProp.Value.ToString())
                                            If inputColumn IsNot Nothing Then
                                                downColumn = inputColumn
                                                downColumnName = Regex.Replace(inputColumn.IdentificationString, "\(\-?[0-9]+\)", "(" & inputColumn.LineageID & ")")
                                            End If
                                        Else
                                            ' When the end column's name differs from the nugget
                                            ' output's name, the rename is recorded through the
                                            ' nugget-internal upstream column that feeds it.
                                            If customProp.Value.ToString() <> output.Name Then
                                                Dim iDtsionColumnString = FindUpstreamOutputColumnIdentificationString(dataflow2, downColumn)
                                                kvpPipelineColumnOutputMapping.Add(iDtsionColumnString, output.Name)
                                            End If

                                            downColumnName = downColumn.IdentificationString
                                        End If

                                        'find the individual input column
                                        Dim outputColumn = DynamicFlowHelper.FindColumnByName(downstreamPath.InputColumnCollection, output.Name)
                                        Dim downstreamInputColumnName As String = String.Empty

                                        If outputColumn Is Nothing Then
                                            Dim inputColumn1 = FindColumn(downstreamPath.GetVirtualInput.VirtualInputColumnCollection, output.Name)
                                            If inputColumn1 IsNot Nothing Then
                                                outputColumn = inputColumn1
                                                downstreamInputColumnName = Regex.Replace(inputColumn1.IdentificationString, "\(\-?[0-9]+\)", "(" & inputColumn1.LineageID & ")")
                                            End If
                                        Else
                                            downstreamInputColumnName = outputColumn.IdentificationString
                                        End If
                                        ' Finding no downstream column means the nugget output was
                                        ' not marked as available downstream, and the whole task
                                        ' fails.
                                        If outputColumn Is Nothing Then
                                            Throw New System.Exception(String.Format("Could not find output column '{0}' from the Data Flow Nugget Transform on the input of the '{1}'. Ensure that '{0}' has been marked as Available in '{1}'", output.Name, downstreamPath.Component.Name))
                                        End If
                                        ' Keyed by the end-side column, with the downstream input
                                        ' column as the value. Duplicate keys throw.
                                        kvpOutputMapping.Add(downColumnName, downstreamInputColumnName)
                                    End If
                                Next

                                indexesToDelete.Add(comp.ID)
                                Dim dm As DataflowManager = New DataflowManager()
                                ' InsertDynamicFlow receives both packages, the boundary paths and
                                ' all the mapping dictionaries. Its returned package is the one
                                ' saved as a copy.
                                Dim newPkg = dm.InsertDynamicFlow(nuggetPackagePath, pkg, pkgTaskHost, pkg2, nuggetTaskHost, upstreamPath, downstreamPath, kvpInputMapping, kvpOutputMapping, kvpConnectionManager, kvpVariables, dataFlow, downstreamPath.Component, comp, kvpPipelineColumnOutputMapping)
                                'replace the actual package before executing the parent package
                                If Not String.IsNullOrEmpty(NuggetPackageSaveLocation) Then
                                    Try
                                        'if the save location does not end in a backslash, add one
                                        If Not NuggetPackageSaveLocation.EndsWith("\") Then
                                            ' The backslash is appended to the property itself, so
                                            ' later nuggets and later runs find it already
                                            ' present.
                                            NuggetPackageSaveLocation = NuggetPackageSaveLocation & "\"
                                        End If

                                        'create the final location
                                        Dim pkgXML As String = String.Empty
                                        'save a copy of the updated package to XML - kind of a hack, but allows clear version tracking instead of doing all or nothing
                                        newPkg.SaveToXML(pkgXML, Nothing)
                                        ' The file name comes from the component name: "C:\Out\"
                                        ' plus "Nugget1" gives "C:\Out\Nugget1.dtsx".
                                        updatedPackageOutput.Add(NuggetPackageSaveLocation & comp.Name & ".dtsx", newPkg)
                                    Catch ex As Exception
                                        componentEvents.FireInformation(0, "Replace Nugget", "Could not save Nugget Package because of error: " & ex.Message, "", 0, False)
                                    End Try
                                End If

                            Next

                            'Delete the data flow pump component(s)
                            For Each idx As Integer In indexesToDelete
                                ' The nugget components are removed after splicing. Their upstream
                                ' and downstream were already connected to the inserted flow.
                                dataFlow.ComponentMetaDataCollection.RemoveObjectByID(idx)
                            Next

                            ' A failed write stops the remaining writes for this data flow. It is
                            ' reported as information, not as an error, and the run goes on.
                            Try
                                'save off the copy of the updated packge into the passed directory
                                For Each itm In updatedPackageOutput
                                    Dim packageString As String = String.Empty
                                    itm.Value.SaveToXML(packageString, Nothing)
                                    ' WriteAllText overwrites any existing file at that path.
                                    File.WriteAllText(itm.Key, packageString)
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
        ''' Searches only the component that feeds the input column, across all its outputs, for the
        ''' column with the same lineage ID. It returns an empty string when none matches.
        ''' </summary>
        Private Function FindUpstreamOutputColumnIdentificationString(pipe As MainPipe, inputColumn As IDTSInputColumn100) As String
            For Each upstreamOutput As IDTSOutput100 In pipe.ComponentMetaDataCollection(inputColumn.UpstreamComponentName).OutputCollection
                For Each outputColumn As IDTSOutputColumn100 In upstreamOutput.OutputColumnCollection
                    If outputColumn.LineageID = inputColumn.LineageID Then
                        Return outputColumn.IdentificationString
                    End If
                Next
            Next
            Return String.Empty
        End Function

        ''' <summary>
        ''' Exact, case-sensitive name match. It returns the first hit, or Nothing.
        ''' </summary>
        Private Function FindColumn(ByVal columnCollection As IDTSInputColumnCollection100, ByVal columnId As String) As IDTSInputColumn100
            Return columnCollection.OfType(Of IDTSInputColumn100)().FirstOrDefault(Function(x) x.Name = columnId)
        End Function

        ''' <summary>
        ''' Regex.Match never returns Nothing, so the If always takes the match's value, which is
        ''' empty when no quoted name is found. For ...Columns["Customer Id"], the quoted text is
        ''' trimmed to Customer Id.
        ''' </summary>
        Private Function FindColumn(ByVal columnCollection As IDTSVirtualInputColumnCollection100, ByVal columnId As String) As IDTSVirtualInputColumn100
            Dim idMatch As Match = Regex.Match(columnId, "(?:\"")(\w+\s*)+(?:\"")", RegexOptions.IgnoreCase)
            Dim searchedColumnName = If(idMatch IsNot Nothing, idMatch.Value.Trim(""""c), String.Empty)

            ' The first virtual column whose identification string, name, or extracted quoted name
            ' matches is returned. All comparisons ignore case, using the invariant culture.
            Dim virtualColumn = columnCollection.OfType(Of IDTSVirtualInputColumn100)() _
                .FirstOrDefault(Function(x) String.Compare(x.IdentificationString, columnId, StringComparison.InvariantCultureIgnoreCase) = 0 _
                OrElse String.Compare(x.Name, columnId, StringComparison.InvariantCultureIgnoreCase) = 0 _
                OrElse String.Compare(x.Name, searchedColumnName, StringComparison.InvariantCultureIgnoreCase) = 0)

            Return virtualColumn
        End Function

    End Class

End Namespace
