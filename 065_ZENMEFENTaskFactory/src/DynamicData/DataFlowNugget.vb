' A pipeline transform that points at a data flow task inside another package and checks the
' mapping between its own input columns and that task's start output. ProvideComponentProperties
' builds the custom properties, one runtime connection and a synchronous input/output pair.
' Validate loads the referenced package from the file system, SQL Server or the SSIS catalog,
' finds the start output of the chosen task, and checks column mappings in both directions. The
' SQL Server and catalog routes both rely on runtime connection 0 created at design time.
' PreExecute always throws, so the component does no row processing in an ordinary data flow run.
Imports System.IO.Compression
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.IO
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Text
Imports System.Data.Common
Imports System.Data.SqlClient
Imports SsisCatalog = Microsoft.SqlServer.Management.IntegrationServices

Namespace DynamicData

<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent(UITypeName:=Constants.UI_TYPE_NAME, DisplayName:=Constants.DisplayName, Description:=Constants.Description, ComponentType:=ComponentType.Transform, IconResource:=Constants.IconFile)> _
Partial Public Class DataFlowNugget
    Inherits BasePipelineComponent
    ''' <summary>
    ''' Called from ProvideComponentProperties after everything is removed, so each call yields
    ''' exactly these six properties with empty values except PackageLocation.
    ''' </summary>
    Private Sub CreateCustomProperties()
        '============================================================================================
        'Component configuration
        '============================================================================================
        SharedMethods.CreateCustomProperty(ComponentMetaData, "DataFlowNuggetPackage", "Data Flow Nugget Package Path", "", "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "DataFlowNuggetPackagePassword", "Data Flow Nugget Package Password", "", "", True)


        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.VariableMappings, "Variable mappings", "", "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.ConnectionManagerMappings, "Connection manager mappings", "", "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.DataFlowTaskID, "The ID of the Data Flow Task", "", "", True)
        ' Defaults to File_System, the same location Validate assumes when the property is empty;
        ' the enum's assembly-qualified name is set as the TypeConverter.
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PackageLocation, "The location where the package is stored.", Enums.SSISStorageLocation.File_System, "", True).TypeConverter = GetType(Enums.SSISStorageLocation).AssemblyQualifiedName
    End Sub

    Public Overrides Sub ReinitializeMetaData()
        MyBase.ReinitializeMetaData()
    End Sub

    ''' <summary>
    ''' Order matters: inputs, outputs and properties are cleared first, and the input is created
    ''' before the output because the output's SynchronousInputID reads InputCollection(0).
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        '============================================================================================
        'Design Time Properties
        '============================================================================================
        RemoveAllInputsOutputsAndCustomProperties()

        'Initialize a custom task name
        ComponentMetaData.Name = Constants.DisplayName
        ComponentMetaData.Description = Constants.Description
        ComponentMetaData.ContactInfo = Constants.ContactInfo

        'Create custom properties in the component
        CreateCustomProperties()

        ' Clearing first keeps repeated calls from adding extra connections, so the one created
        ' below is always index 0, which GetConnectionManager(0) reads during validation.
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

        'Connection to the package (if needed)
        Dim ddPackage = ComponentMetaData.RuntimeConnectionCollection.New()
        ddPackage.Name = Constants.ConnectionManager
        ddPackage.Description = "Connection for package location (if needed)"

        SetComponentVersion()

        '============================================================================================
        'Inputs Outputs
        '============================================================================================
        'Input
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New
        input.Name = "Input"
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
        ' Marking side effects keeps the input from being treated as removable when nothing
        ' downstream reads the output.
        input.HasSideEffects = True

        'Output
        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New
        output.Name = "Default Output"
        ' Synchronous to the input, so rows flow through in the same buffer without a separate
        ' output buffer.
        output.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
        output.ExclusionGroup = 1

        'Enable configurable error outputs for synchronous inputs
        ComponentMetaData.UsesDispositions = True

        '============================================================================================
        'Validate with external metatdata
        '============================================================================================
        ComponentMetaData.ValidateExternalMetadata = True
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and return at the first hard failure: license, input columns,
    ''' package path, task ID, package load; mapping problems are gathered and reported together at
    ''' the end.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        'Check for a valid license
        Licensing.CheckLicense("IsDataFlowNuggetEnabled")

        ' Fail if Input is not valid
        If ComponentMetaData.AreInputColumnsValid = False Then
            ' This status lets the designer call ReinitializeMetaData instead of treating the
            ' component as broken.
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        ' Get the package path
        Dim ddPackagePath As String = ""
        Dim ddPackagePathProperity = ComponentMetaData.CustomPropertyCollection(Constants.DynamicDataPackage)
        If DoesPropertyHaveValue(ddPackagePathProperity) = False Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "The data flow nugget transform package is not set.", "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ddPackagePath = ddPackagePathProperity.Value.ToString

        'Verify the package id
        Dim DataFlowTaskIDProperity = ComponentMetaData.CustomPropertyCollection(Constants.DataFlowTaskID)
        If DoesPropertyHaveValue(DataFlowTaskIDProperity) = False Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "The data flow task from the data flow nugget is not set.", "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ' An empty password leaves PackagePassword unset on the Application.
        Dim password As String = String.Empty
        Dim passwordProperty = ComponentMetaData.CustomPropertyCollection(Constants.DynamicPackagePassword)
        If DoesPropertyHaveValue(passwordProperty) Then
            password = passwordProperty.Value.ToString
        End If

        Dim app As New Microsoft.SqlServer.Dts.Runtime.Application
        Dim pkg As Microsoft.SqlServer.Dts.Runtime.Package = Nothing

        If Not String.IsNullOrEmpty(password) Then
            app.PackagePassword = password
        End If

        'SSIS Storage Location
        Dim storageLocation As Enums.SSISStorageLocation = Enums.SSISStorageLocation.File_System
        Dim ssisStorageLocationProperty = ComponentMetaData.CustomPropertyCollection(Constants.PackageLocation)
        If DoesPropertyHaveValue(ssisStorageLocationProperty) Then
            ' The enum is stored as a number, so it is converted back with CInt.
            storageLocation = CInt(ssisStorageLocationProperty.Value)
        End If

        ' A value matching none of the three locations leaves pkg as Nothing, which falls through
        ' to the "could not be found" error.
        If storageLocation = Enums.SSISStorageLocation.File_System Then
            pkg = app.LoadPackage(ddPackagePath, Nothing)
        ElseIf storageLocation = Enums.SSISStorageLocation.SQL_Server Then
            Dim pkgCm As ConnectionManager = GetConnectionManager(0)
            ' The path is split at the first backslash: "SRV\Folder\Pkg" gives server "SRV" and
            ' packageName "Folder\Pkg". A path with no backslash makes IndexOf return -1 and
            ' Substring throw.
            Dim server As String = ddPackagePath.Substring(0, ddPackagePath.IndexOf("\"))
            Dim packageName As String = ddPackagePath.Substring(server.Length + 1)
            ' The Finally block releases the acquired connection even when LoadFromSqlServer2
            ' throws.
            Dim pkgConn As Object = pkgCm.AcquireConnection(Nothing)
            Try
                pkg = app.LoadFromSqlServer2(packageName, pkgConn, Nothing)
            Finally
                pkgCm.ReleaseConnection(pkgConn)
            End Try
        ElseIf storageLocation = Enums.SSISStorageLocation.SSIS_Catalog Then
            pkg = GetPackageFromSSISCatalog(ddPackagePath)
        End If

        If pkg Is Nothing Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "The data flow nugget package could not be found.", "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        'Validate that the package id matches a data flow task
        Dim startOutput As IDTSOutput100 = DynamicFlowHelper.FindStartOutput(CType(pkg.Executables(DataFlowTaskIDProperity.Value.ToString), TaskHost).InnerObject)

        'Validate that all inputs are mapped to an output
        Dim errorString As New StringBuilder(1000)
        ' For each input column with a non-empty MappedColumnID, the stored reference is turned
        ' into a column name and looked up on the start output. A failed lookup throws and is
        ' recorded as an error. A type mismatch only warns, and length is compared only when the
        ' types match because of the ElseIf.
        For Each input As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            Dim customProps = input.CustomPropertyCollection
            Dim mappedColumn = SharedMethods.GetCustomPropertyInCollection(customProps, Constants.MappedColumnID)

            ' Unmapped input columns are skipped here; whether every output column is covered is
            ' checked in the next loop.
            If mappedColumn Is Nothing Then
            ElseIf mappedColumn.Value.ToString.Length > 0 Then
                Dim oc As IDTSOutputColumn100 = Nothing
                Try
                    oc = startOutput.OutputColumnCollection(DynamicFlowHelper.GetColumnNameFromRefID(mappedColumn.Value.ToString))
                Catch
                    errorString.AppendFormat("Could not find column {0} on the output {1}. Make sure this column exists or remap the column.", mappedColumn.Value, startOutput.Name)
                    errorString.AppendLine()
                End Try

                If oc IsNot Nothing Then
                    If input.DataType <> oc.DataType Then
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Mapped columns '{2}.{0}' and '{3}.{1}' have different data types and may cause problems during runtime.", input.Name, oc.Name, Me.ComponentMetaData.Name, startOutput.Component.Name), "", 0)
                    ElseIf input.Length <> oc.Length Then
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Mapped columns '{0}' and '{1}' have different data lengths. This may cause problems during runtime.", input.Name, oc.Name), "", 0)
                    End If
                End If
            End If
        Next

        ' Each start output column must be named by at least one input column whose MappedColumnID
        ' equals its IdentificationString; one unmatched output column adds one error line.
        For Each outputCol As IDTSOutputColumn100 In startOutput.OutputColumnCollection
            Dim found As Boolean = False
            For Each icol As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim customProps = icol.CustomPropertyCollection
                Dim mappedColumn = SharedMethods.GetCustomPropertyInCollection(customProps, Constants.MappedColumnID)

                If DoesPropertyHaveValue(mappedColumn) Then
                    If outputCol.IdentificationString = mappedColumn.Value.ToString Then
                        found = True
                        Exit For
                    End If
                End If
            Next
            If found = False Then
                errorString.AppendFormat("Output column '{0}' from the Placeholder source is not mapped.", outputCol.Name)
                errorString.AppendLine()
            End If
        Next

        ' Errors from both loops are joined into a single FireError, so every problem is reported
        ' in one pass.
        If errorString.Length > 0 Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, errorString.ToString, "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ' Base validation runs only after all nugget-specific checks have passed.
        Return MyBase.Validate()
    End Function

    ''' <summary>
    ''' Expects catalog\folder\project\package, with an optional leading backslash.
    ''' "\SSISDB\Sales\Proj\Load.dtsx" gives folder "Sales", project "Proj", package "Load.dtsx".
    ''' The first segment is not read, since the catalog is always SSISDB. The whole project is
    ''' downloaded and opened, and the package is found by stream name.
    ''' </summary>
    Private Function GetPackageFromSSISCatalog(ssisPath As String) As Microsoft.SqlServer.Dts.Runtime.Package
        Dim catalogPath As String = ssisPath.Trim
        If catalogPath.StartsWith("\") Then
            catalogPath = catalogPath.Substring(1)
        End If

        Dim parts = catalogPath.Split("\")
        ' Fewer or more than four segments, for example a path ending in a trailing backslash, is
        ' rejected here before any server call.
        If parts.Length <> 4 Then
            Throw New Exception("The path is invalid. Path should be catalog\folder\project\package")
        End If

        Dim folderName As String = parts(1)
        Dim projectName As String = parts(2)
        Dim packageName As String = parts(3)

        Dim ssisServices As SsisCatalog.IntegrationServices = GetIntegrationServices()

        Dim catalogProject = ssisServices.Catalogs("SSISDB").Folders(folderName).Projects(projectName)
        Dim loadedProject = Microsoft.SqlServer.Dts.Runtime.Project.OpenProject(New System.IO.MemoryStream(catalogProject.GetProjectBytes()))
        Dim catalogPackage = catalogProject.Packages(packageName)
        Dim pkg As Microsoft.SqlServer.Dts.Runtime.Package = Nothing

        ' The loop body is empty; each match is assigned to pkg, so it ends holding the last
        ' match, or Nothing when no stream name equals packageName.
        For Each pkg In From i In loadedProject.PackageItems Where i.StreamName = packageName Select i.Package
        Next

        Return pkg
    End Function

    ''' <summary>
    ''' Uses runtime connection 0. A SqlConnection is passed straight to IntegrationServices. Any
    ''' other DbConnection falls back to an SMO Server built from its DataSource. A missing
    ''' connection throws.
    ''' </summary>
    Private Function GetIntegrationServices() As SsisCatalog.IntegrationServices
        Dim managerConnection As DbConnection
        managerConnection = SharedMethods.GetConnectionFromConnectionManager(GetConnectionManager(0))

        Dim ssisServices As SsisCatalog.IntegrationServices = Nothing

        If managerConnection IsNot Nothing Then
            Dim sqlConn As SqlConnection = TryCast(managerConnection, SqlConnection)
            If sqlConn IsNot Nothing Then
                ssisServices = New SsisCatalog.IntegrationServices(sqlConn)
            End If
        End If
        If ssisServices Is Nothing Then
            If managerConnection Is Nothing Then
                Throw New Exception("Could not get a connection from the connection manager for the SSIS catalog.")
            End If
            Dim ssisServer As New Microsoft.SqlServer.Management.Smo.Server(managerConnection.DataSource)
            ssisServices = New SsisCatalog.IntegrationServices(ssisServer)
        End If

        Return ssisServices
    End Function


    ''' <summary>
    ''' When an upstream path is attached, input columns are created from the virtual input, so the
    ''' mapping checks in Validate have columns to inspect.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        '============================================================================================
        'Create new columns and attach them to the input
        '============================================================================================
        SetupInputColumnsFromVirtualInput(ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

    ''' <summary>
    ''' Throwing here stops any ordinary data flow run before rows are processed.
    ''' </summary>
    Public Overrides Sub PreExecute()
        Throw New Exception("Data Flow Nuggets must be executed within an Advanced Execute Package Task.")
    End Sub

End Class
End Namespace
