' Defines a pipeline transform that stands in for a data flow held in a separate package.
' Design-time setup stores the package path, password, location, data flow task ID and column
' mappings as custom properties. It also gives the component one input, one synchronous output and
' one runtime connection. Validate loads the referenced package, finds the start output of the
' named data flow task and checks every mapping against its columns. PreExecute always throws, so
' the component only describes the flow and never processes rows itself.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.ComponentModel
Imports System.Text

Namespace DynamicData
''' <summary>
''' Property and connection names shared by CreateCustomProperties, ProvideComponentProperties and
''' Validate, which finds properties by these strings, so every side must use the same constant.
''' </summary>
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.DynamicData.UI.DynamicDataUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const DisplayName As String = "TF Data Flow Nugget Transform"
    Public Const IconFile As String = "ZENMEFEN.TaskFactory.DataFlowNugget.ico"
    Public Const Description As String = "Used to configure a data flow nugget transformation."
    Public Const ContactInfo As String = "Data Flow Nugget Transform;GarbeNix, Inc; " _
        & "Task Factory (c) 2009 - 2016 GarbeNix, Inc; " _
        & "http://www.garbenix.com;support@garbenix.com"
    Public Const VariableMappings As String = "VariableMappings"
    Public Const ConnectionManagerMappings As String = "ConnectionManagerMappings"
    Public Const DynamicDataPackage As String = "DataFlowNuggetPackage"
    Public Const DynamicPackagePassword As String = "DataFlowNuggetPackagePassword"
    Public Const MappedColumnID As String = "MappedColumnID"
    Public Const DynamicDataOutputColumnName As String = "OutputColumnName"
    Public Const DataFlowTaskID As String = "DataFlowTaskID"
    Public Const PackageLocation As String = "PackageLocation"
    Public Const ConnectionManager As String = "PackageLocationConnectionManager"
End Class
<EditorBrowsable(EditorBrowsableState.Never)> _
<DtsPipelineComponent(DisplayName:=Constants.DisplayName, Description:=Constants.Description, IconResource:=Constants.IconFile, _
UITypeName:=Constants.UI_TYPE_NAME, ComponentType:=ComponentType.Transform)> _
Public Class DataFlowNugget
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Every property starts empty except PackageLocation, which defaults to File_System and is the
    ''' only one given a type converter.
    ''' </summary>
    Private Sub CreateCustomProperties()
        'Data Flow Nugget Package
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.DynamicDataPackage, "Data Flow Nugget Package Path", "", "", True)
        'Data Flow Nugget Package Password
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.DynamicPackagePassword, "Data Flow Nugget Package Password", "", "", True)
        'Variable Mappings
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.VariableMappings, "Variable mappings", "", "", True)
        'Connection Mappings
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.ConnectionManagerMappings, "Connection manager mappings", "", "", True)
        'Data Flow Task ID
        SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.DataFlowTaskID, "The ID of the Data Flow Task", "", "", True)
        'Package Location
        Dim pckgLoc As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, Constants.PackageLocation, "The location where the package is stored.", Enums.SSISStorageLocation.File_System, "", True)
        ' Pointing the converter at the enum type lets the designer show location choices by name
        ' while the stored value stays an integer, which Validate reads back with CInt.
        pckgLoc.TypeConverter = GetType(Enums.SSISStorageLocation).AssemblyQualifiedName

    End Sub

    Public Overrides Sub ReinitializeMetaData()
        MyBase.ReinitializeMetaData()
    End Sub

    ''' <summary>
    ''' Rebuilds all metadata from scratch: properties, a single runtime connection and the version,
    ''' then the input and its synchronous output, which needs the input's ID and so must follow it.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()
        'Initially, remove all inputs, outputs, and custom properties to start with a clean slate.
        RemoveAllInputsOutputsAndCustomProperties()

        'Developer can customize
        With ComponentMetaData
            .Name = Constants.DisplayName
            .Description = Constants.Description
            .ContactInfo = Constants.ContactInfo
        End With

        'Create custom properties
        CreateCustomProperties()

        'Setup the runtime connection used for the package location.
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

        ' This is the only runtime connection, so GetConnectionManager(0) in Validate resolves to
        ' it when the package is stored on SQL Server.
        With ComponentMetaData.RuntimeConnectionCollection.New()
            .Name = Constants.ConnectionManager
            .Description = "Connection for package location (if needed)"
        End With
        SetComponentVersion()

        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New()
        input.Name = "Input"
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
        ' HasSideEffects keeps the engine from dropping the component when its output feeds
        ' nothing downstream.
        input.HasSideEffects = True

        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
        output.Name = "Default Output"
        ' Binding the output to the input's ID makes it synchronous: rows pass through in the
        ' input's buffer rather than a new one.
        output.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
        output.ExclusionGroup = 1

        ComponentMetaData.UsesDispositions = True
        ComponentMetaData.ValidateExternalMetadata = True

    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure: input columns, package path and task ID,
    ''' then loading the package and comparing mappings. The base validation runs only when all of
    ''' these pass.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        Licensing.CheckLicense("IsDataFlowNuggetEnabled")

        ' VS_NEEDSNEWMETADATA asks the designer to call ReinitializeMetaData, which here only
        ' defers to the base class.
        If Not ComponentMetaData.AreInputColumnsValid Then
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        Dim dataFlowNuggetPackage As String = String.Empty
        With ComponentMetaData.CustomPropertyCollection(Constants.DynamicDataPackage)
            If Not DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection(Constants.DynamicDataPackage)) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The data flow nugget transform package is not set.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If
            dataFlowNuggetPackage = .Value.ToString
        End With

        Dim dataFlowTaskIdProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection(Constants.DataFlowTaskID)
        If Not DoesPropertyHaveValue(dataFlowTaskIdProp) Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "The data flow task from the data flow nugget is not set.", "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        Dim dataFlowNuggetPckgPassword As String = String.Empty
        With ComponentMetaData.CustomPropertyCollection(Constants.DynamicPackagePassword)
            If DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection(Constants.DynamicPackagePassword)) Then
                dataFlowNuggetPckgPassword = .Value.ToString
            End If
        End With

        ' A fresh Application is used for each validation, and its password must be set before
        ' loading so that protected packages can open.
        Dim dtsApp As Application = New Application()
        Dim pckg As Package = Nothing

        If Not String.IsNullOrEmpty(dataFlowNuggetPckgPassword) Then
            dtsApp.PackagePassword = dataFlowNuggetPckgPassword
        End If

        ' An empty PackageLocation keeps the File_System default; otherwise the stored integer is
        ' converted back to the enum with CInt.
        Dim pckgLocation As Enums.SSISStorageLocation = Enums.SSISStorageLocation.File_System
        If DoesPropertyHaveValue(ComponentMetaData.CustomPropertyCollection(Constants.PackageLocation)) Then
            pckgLocation = CInt(ComponentMetaData.CustomPropertyCollection(Constants.PackageLocation).Value)
        End If

        If pckgLocation = Enums.SSISStorageLocation.File_System Then
            pckg = dtsApp.LoadPackage(dataFlowNuggetPackage, Nothing)
        ElseIf pckgLocation = Enums.SSISStorageLocation.SQL_Server Then
            Dim connMgr As ConnectionManager = GetConnectionManager(0)
            ' SQL Server paths are read as server, backslash, package: "SRV\Folder\Pkg" gives
            ' "SRV" and "Folder\Pkg". A path with no backslash makes IndexOf return -1, and
            ' Substring then throws.
            Dim srvrName As String = dataFlowNuggetPackage.Substring(0, dataFlowNuggetPackage.IndexOf("\"))
            Dim pckgName As String = dataFlowNuggetPackage.Substring(srvrName.Length + 1)
            ' The connection is released in Finally so it is returned even when the load throws.
            Dim sqlConn As Object = connMgr.AcquireConnection(Nothing)
            Try
                pckg = dtsApp.LoadFromSqlServer2(pckgName, sqlConn, Nothing)
            Finally
                connMgr.ReleaseConnection(sqlConn)
            End Try
        End If

        ' The DataFlowTaskID value is the key into the package's executables. That host's inner
        ' object is cast to MainPipe, and FindStartOutput supplies the output whose columns are
        ' the mapping targets.
        Dim dataFlowNuggetOutput As IDTSOutput100 = DynamicFlowHelper.FindStartOutput(CType(CType(pckg.Executables(dataFlowTaskIdProp.Value.ToString()), TaskHost).InnerObject, MainPipe))

        'Ensure each input column that's mapped to a dynamic data output column has the same data type and length
        'Make this a warning. Allow the user to still run the component if so desired.
        Dim warningMsg As New StringBuilder(1000)
        ' For each input column mapped to a positive ID, a data type mismatch raises a warning and
        ' skips the length check. Only same-typed columns are compared by length, so DT_WSTR 50
        ' against DT_WSTR 100 warns about length. These warnings don't fail validation.
        For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            Dim customPropColl As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection
            Dim mappedColIDCustomProp As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customPropColl, Constants.MappedColumnID)
            If mappedColIDCustomProp Is Nothing OrElse mappedColIDCustomProp.Value.ToString().Length = 0 Then
            Else
                Dim mappedColumn As IDTSOutputColumn100 = Nothing
                ' IDs of zero or below count as unmapped and are not looked up.
                If Convert.ToInt32(mappedColIDCustomProp.Value) > 0 Then
                    mappedColumn = dataFlowNuggetOutput.OutputColumnCollection.FindObjectByID(Convert.ToInt32(mappedColIDCustomProp.Value))
                    If mappedColumn IsNot Nothing Then
                        If inputColumn.DataType <> mappedColumn.DataType Then
                            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Mapped columns '{2}.{0}' and '{3}.{1}' have different data types and may cause problems during runtime.", inputColumn.Name, mappedColumn.Name, ComponentMetaData.Name, dataFlowNuggetOutput.Component.Name), "", 0)
                        ElseIf inputColumn.Length <> mappedColumn.Length Then
                            ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Mapped columns '{0}' and '{1}' have different data lengths. This may cause problems during runtime.", inputColumn.Name, mappedColumn.Name), "", 0)
                        End If
                    End If
                End If
            End If
        Next

        ' Reverse check: each output column of the nugget must be the target of at least one input
        ' column. The inner loop stops at the first match, and each miss adds one line to the
        ' message.
        For Each dynOutCol As IDTSOutputColumn100 In dataFlowNuggetOutput.OutputColumnCollection
            Dim isMapped As Boolean = False
            For Each inputCol As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim propColl As IDTSCustomPropertyCollection100 = inputCol.CustomPropertyCollection
                Dim prop As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(propColl, Constants.MappedColumnID)
                If DoesPropertyHaveValue(prop) AndAlso Convert.ToInt32(prop.Value) > 0 AndAlso dynOutCol.ID = Convert.ToInt32(prop.Value.ToString()) Then
                    isMapped = True
                    Exit For
                End If
            Next
            If Not isMapped Then
                warningMsg.AppendFormat("Output column '{0}' from the Placeholder source is not mapped.", dynOutCol.Name)
                warningMsg.AppendLine()
            End If
        Next

        ' Unmapped output columns are all reported together as one error and fail validation,
        ' unlike the type and length warnings above.
        If warningMsg.Length > 0 Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, warningMsg.ToString(), "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        Return MyBase.Validate()

    End Function

    ''' <summary>
    ''' Columns are set up from the virtual input of whichever input the new path attached to.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        SetupInputColumnsFromVirtualInput(ComponentMetaData.InputCollection.GetObjectByID(inputID))
    End Sub

    ''' <summary>
    ''' Always throws, so running a package that holds this component directly fails before any row
    ''' is processed.
    ''' </summary>
    Public Overrides Sub PreExecute()
        Throw New Exception("Data Flow Nuggets must be executed within an Advanced Execute Package Task.")
    End Sub

End Class

End Namespace
