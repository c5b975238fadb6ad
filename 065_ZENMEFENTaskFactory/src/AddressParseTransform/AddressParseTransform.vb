' Parses postal addresses inside an SSIS data flow with a NetAddress object. It writes the parsed
' parts into buffer columns and directs each row to the parsed output, the non-parsed output or
' the error output. The design-time members build and guard the component's metadata: one input,
' three outputs in fixed positions, the address data columns and the custom properties. They also
' upgrade metadata saved by older component versions, and Validate checks that the column-source
' properties are filled in. PreExecute must run before ProcessInput, because it creates the
' parser, reads every property into fields and resolves buffer indexes into the two dictionaries
' that ProcessInput reads row by row.
Imports System.IO
Imports System.Text
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace AddressParseTransform
''' <summary>
''' PerformUpgrade has steps for stored versions up to 5, so a package already at version 6 needs
''' none of them; raising CurrentVersion calls for a matching step there.
''' </summary>
<Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponent(DisplayName:="TF Address Parse Transform",
                                                       Description:="The address parse transform outputs standardized address data from that comes from your source.",
                                                       IconResource:="ZENMEFEN.TaskFactory.AddressParseTransform.ico",
                                                       ComponentType:=ComponentType.Transform,
                                                       CurrentVersion:=6,
                                                       UITypeName:="ZENMEFEN.TaskFactory.AddressParseTransform.UI.AddressParseTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")>
<System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
Public Class AddressParseTransform
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Set in PreExecute when the component name ends with "--DEBUG". It makes the component fire
    ''' information events for buffer indexes, input text and parsed values, and put full exception
    ''' text, not only the message, into raised errors.
    ''' </summary>
    Dim _debug As Boolean = False

    ' NETADDRESS
    Dim _Parse As NetAddress.NetAddress

    ' SOURCE DATA
    Dim sourceColumnIndexes As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Keys are address data field names from OutputColumnNames, and values are the buffer index
    ''' that field's parsed text goes to, or -1 when nothing is mapped, in which case SetColumValue
    ''' writes nothing for it.
    ''' </summary>
    Dim existingIndexes As Dictionary(Of String, Integer)

    ' IS SINGLE COLUMN PARSE
    Dim _isSingleColumn As Boolean = False

    ' CONTAINS ONE ADDRESS COLUMN
    Dim _containsOneAddress As Boolean = False

    'FILTERING
    Dim _excludeLowQualityRows As Boolean = False
    Dim _nonParsableBehavior As Enums.NonParsableBehaviorEnum = Enums.NonParsableBehaviorEnum.Ignore_failure

    ' OUTPUT BUFFER INDEX
    Dim _mainOutputIndex As Integer = 0
    ''' <summary>
    ''' These three hold output IDs, not positions, because DirectRow and DirectErrorRow take the ID
    ''' of the target output; PreExecute reads them from OutputCollection positions 0, 1 and 2.
    ''' </summary>
    Dim _simpleOutputIndex As Integer = 0
    Dim _errorOutputIndex As Integer = 0

    ' CAPITALIZATION
    Dim _capitalization As String = "Mixed"
    ''' <summary>
    ''' _capitalization above holds the capitalization mode text handed to the parser ("None",
    ''' "Mixed" or "Upper"), and this flag, read from ReplaceNullText, makes RepairString remove
    ''' whole-word null text before parsing.
    ''' </summary>
    Dim _replaceNullText As Boolean = False

    ''' <summary>
    ''' Is used to store the column buffer index of the error description in the 
    ''' buffer.
    ''' </summary>
    ''' <remarks></remarks>
    Dim _errorDescriptionOutputColumnIndex As Integer = -1

    ''' <summary>
    ''' Buffer index of the first input column, passed to DirectErrorRow as the error column
    ''' whenever a row is sent to the error output.
    ''' </summary>
    Dim _addressColumn As Integer

    ''' <summary>
    ''' Adds one address data column to the given output unless a column already carries an
    ''' AddressDataColumn property equal to outputColumnName, so calling it again for an existing
    ''' field adds nothing; PerformUpgrade relies on this when it adds columns to older packages.
    ''' </summary>
    Private Shared Sub AddOutputColumn(ByVal inputComponentMetatdata As IDTSOutput100, _
                                    ByVal outputColumnName As String, _
                                    ByVal length As Integer, _
                                    Optional ByVal dt As DataType = DataType.DT_STR, _
                                    Optional ByVal codePage As Integer = 1252)

        ' The match is on the AddressDataColumn property value, not on Name, so a column the user
        ' has renamed still counts as present.
        For Each column As IDTSOutputColumn100 In inputComponentMetatdata.OutputColumnCollection
            Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(column.CustomPropertyCollection, "AddressDataColumn")

            If Not customProperty Is Nothing Then
                Select Case customProperty.Value.ToString()
                    Case outputColumnName
                        'A column named the same as the address data provided already exists
                        ' therefore, no need to add it
                        Return
                End Select
            End If
        Next

        ' If no column exists for this address data column, add it
        Dim newAddressDataColumn As IDTSOutputColumn100 = inputComponentMetatdata.OutputColumnCollection.New()
        newAddressDataColumn.Name = outputColumnName
        ' New columns default to DT_STR with code page 1252; OnInputPathAttached may switch them
        ' to DT_WSTR afterwards, keeping the length given here.
        newAddressDataColumn.SetDataTypeProperties(dt, length, 0, 0, codePage)

        ' AddressDataColumn ties the column to its address field; GetAddressDataColumns reads it
        ' back, and SetOutputColumnIndex matches on it, so the column's Name can change freely.
        Dim addressDataCustomProperty As IDTSCustomProperty100 = newAddressDataColumn.CustomPropertyCollection.New()
        addressDataCustomProperty.Name = "AddressDataColumn"
        addressDataCustomProperty.Value = outputColumnName

        ' Action marks this as a newly added column, as opposed to input columns tagged for
        ' Replace_Column, whose parsed value overwrites the input column in place.
        Dim actionCustomProperty As IDTSCustomProperty100 = newAddressDataColumn.CustomPropertyCollection.New()
        actionCustomProperty.Name = "Action"
        actionCustomProperty.Value = Enums.AddressOutputColumnAction.Add_New_Column
    End Sub

    ''' <summary>
    ''' Adds all 21 address data fields to the parsed output with their maximum lengths, for example
    ''' 3 characters for State, 2 for Country and 10 for PostalCode, which leaves room for a
    ''' five-digit code, a hyphen and four more digits.
    ''' </summary>
    Private Sub AddOutputColumns(ByVal comp As Wrapper.IDTSOutput100)
        AddOutputColumn(comp, OutputColumnNames.AddressLine1, 255)
        AddOutputColumn(comp, OutputColumnNames.AddressLine2, 255)
        AddOutputColumn(comp, OutputColumnNames.City, 255)
        AddOutputColumn(comp, OutputColumnNames.State, 3)
        AddOutputColumn(comp, OutputColumnNames.PostalCode, 10)
        AddOutputColumn(comp, OutputColumnNames.Country, 2)
        AddOutputColumn(comp, OutputColumnNames.Quality, 10)
        AddOutputColumn(comp, OutputColumnNames.CSZQuality, 10)
        AddOutputColumn(comp, OutputColumnNames.StreetNumber, 15)
        AddOutputColumn(comp, OutputColumnNames.StreetPreDirection, 20)
        AddOutputColumn(comp, OutputColumnNames.StreetName, 100)
        AddOutputColumn(comp, OutputColumnNames.StreetPostDirection, 20)
        AddOutputColumn(comp, OutputColumnNames.StreetSuffix, 10)
        AddOutputColumn(comp, OutputColumnNames.SuiteType, 10)
        AddOutputColumn(comp, OutputColumnNames.SuiteNumber, 15)
        AddOutputColumn(comp, OutputColumnNames.BoxType, 10)
        AddOutputColumn(comp, OutputColumnNames.BoxTypeNumber, 10)
        AddOutputColumn(comp, OutputColumnNames.Box, 10)
        AddOutputColumn(comp, OutputColumnNames.BoxNumber, 10)
        AddOutputColumn(comp, OutputColumnNames.LeadingAddressData, 255)
        AddOutputColumn(comp, OutputColumnNames.TrailingAddressData, 255)
    End Sub

    ''' <summary>
    ''' Returns VS_NEEDSNEWMETADATA when input columns are stale or not all selected, VS_ISBROKEN
    ''' when the input count is wrong and VS_ISCORRUPT when a required property is empty; the base
    ''' validation runs only if every check passes.
    ''' </summary>
    Public Overrides Function Validate() As Wrapper.DTSValidationStatus
        Licensing.CheckLicense("IsAddressParseTransformEnabled")

        If ComponentMetaData.AreInputColumnsValid = False Then
            'There are invalid input columns therefore processing can not continue
            Return Wrapper.DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        ' Every upstream column must be selected as an input column; when the virtual input has
        ' more columns than the input, the metadata is reported as needing a refresh.
        If (ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.Count <> ComponentMetaData.InputCollection(0).InputColumnCollection.Count) Then
            'There are invalid input columns therefore processing can not continue
            Return Wrapper.DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        If ComponentMetaData.InputCollection.Count <> 1 Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input source needs to be added.", "", 0, False)
            Return Wrapper.DTSValidationStatus.VS_ISBROKEN
        End If

        ' Validate the Input Source Column Property is set
        Dim inputSourceProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ColumnsSource")
        ' ColumnsSource decides which source properties are required in the Select below, so it is
        ' checked first.
        If DoesPropertyHaveValue(inputSourceProperty) = False Then
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "The source of the input columns (single column or multiple columns) is missing.", "", 0, False)
            Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
        Else

            ' "SingleColumn" needs only Address1Source, which names the column holding the whole
            ' address; any other value requires all five source properties.
            Select Case inputSourceProperty.Value.ToString()
                Case "SingleColumn"
                    Dim addressSourceProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("Address1Source")
                    If DoesPropertyHaveValue(addressSourceProperty) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains all address info is not defined. ", "", 0, False)
                        Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
                    End If
                Case Else
                    Dim address1Source As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("Address1Source")
                    If DoesPropertyHaveValue(address1Source) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the address1 info is not defined. ", "", 0, False)
                        Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
                    End If

                    Dim address2Source As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("Address2Source")
                    If DoesPropertyHaveValue(address2Source) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the address2 info is not defined. ", "", 0, False)
                        Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
                    End If

                    Dim city1Source As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("City1Source")
                    If DoesPropertyHaveValue(city1Source) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the city info is not defined. ", "", 0, False)
                        Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
                    End If

                    Dim state1Source As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("State1Source")
                    If DoesPropertyHaveValue(state1Source) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the state info is not defined. ", "", 0, False)
                        Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
                    End If

                    Dim postalCodeSource As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("PostalCodeSource")
                    If DoesPropertyHaveValue(postalCodeSource) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the postal code info is not defined. ", "", 0, False)
                        Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
                    End If
            End Select

            ' AddCustomProperties creates OutputColumns with no value, so a newly added component
            ' fails here until the UI has saved the output tab.
            If ComponentMetaData.CustomPropertyCollection("OutputColumns").Value Is Nothing Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The output columns in the UI have not been defined. Please open the UI and click on the output tab.", "", 0, False)
                Return Wrapper.DTSValidationStatus.VS_ISCORRUPT
            End If

        End If

        Return MyBase.Validate()

    End Function

    ''' <summary>
    ''' Inputs and outputs are fixed; this fires an error and leaves the collection unchanged
    ''' because the base implementation is not called.
    ''' </summary>
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove input.", "", 0, False)
    End Sub

    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove output.", "", 0, False)
    End Sub

    ''' <summary>
    ''' Adding inputs or outputs is refused in the same way, and Nothing is returned because no
    ''' input is created.
    ''' </summary>
    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As Wrapper.IDTSInput100
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input cannot be added.", "", 0, False)
        Return Nothing
    End Function

    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As Wrapper.IDTSOutput100
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "An output cannot be added.", "", 0, False)
        Return Nothing
    End Function

    ''' <summary>
    ''' After rebuilding the metadata, chooses the string type of the parsed output columns by
    ''' majority of the input's string columns, since no UI step sets it.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        MyBase.ReinitializeMetaData()

        'Will need to configure the output columns as the UI is not used to configure the columns 
        Dim unicodeCount As Integer = 0
        Dim ansiCount As Integer = 0

        ' Only DT_WSTR and DT_STR input columns are counted; numeric, date and other columns count
        ' toward neither side.
        For Each col As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            Select Case col.DataType
                Case Wrapper.DataType.DT_WSTR
                    unicodeCount = unicodeCount + 1
                Case Wrapper.DataType.DT_STR
                    ansiCount = ansiCount + 1
            End Select
        Next

        ' Unicode wins only on a strict majority: three DT_WSTR against two DT_STR columns gives
        ' DT_WSTR, while a two-to-two tie keeps the DT_STR default.
        If (unicodeCount > ansiCount) Then
            For Each col As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                ' DT_WSTR takes code page 0, and length, precision and scale are carried over from
                ' the existing column.
                col.SetDataTypeProperties(Wrapper.DataType.DT_WSTR, col.Length, col.Precision, col.Scale, 0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the component from scratch, with one input and outputs in the order parsed,
    ''' non-parsed, error; PreExecute, PerformUpgrade and the ErrorDescription lookup all address
    ''' these outputs by position 0, 1 and 2, so that order must not change.
    ''' </summary>
    Public Overrides Sub ProvideComponentProperties()

        ' Clearing first means that calling this again on an existing component leaves no
        ' duplicate inputs, outputs or properties.
        MyBase.RemoveAllInputsOutputsAndCustomProperties()

        ' Set the component to be able to use Error Dispositions
        ComponentMetaData.UsesDispositions = True

        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

        'add the input
        Dim input As Wrapper.IDTSInput100 = ComponentMetaData.InputCollection.New()
        input.Name = "Address Data Input"


        ' The parsed output is synchronous with the input and shares exclusion group 1 with the
        ' non-parsed output, so each row is directed to at most one of them by DirectRow in
        ' ProcessInput.
        Dim mainOutput As Wrapper.IDTSOutput100 = ComponentMetaData.OutputCollection.New()
        mainOutput.Name = "Parsed Address Output"
        mainOutput.SynchronousInputID = input.ID
        mainOutput.ExclusionGroup = 1
        mainOutput.ErrorOrTruncationOperation = "Address1"
        mainOutput.ErrorRowDisposition = Wrapper.DTSRowDisposition.RD_FailComponent

        'Add non-parsed output
        Dim simpleOutput As Wrapper.IDTSOutput100 = ComponentMetaData.OutputCollection.New()
        simpleOutput.Name = "Non-parsed Address Output"
        simpleOutput.SynchronousInputID = input.ID
        simpleOutput.ExclusionGroup = 1

        'add the error output
        AddErrorOutput("Error Output", input.ID, 1)

        ' Add the error description column
        Dim errorDescriptionColumn = ComponentMetaData.OutputCollection(2).OutputColumnCollection.New()
        ' The error output created just above sits at position 2; this 1024-character Unicode
        ' column receives the exception message for rows redirected after an error.
        errorDescriptionColumn.Name = "ErrorDescription"
        errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

        ' We need to add all the address data column names to the output
        AddOutputColumns(mainOutput)
        ' The properties created here are read back by exact name in Validate and PreExecute, so a
        ' renamed property has to be renamed in those places too.
        AddCustomProperties()

        ComponentMetaData.Name = "TF Address Parse Transform"
        ComponentMetaData.Description = "The address parse transform outputs standardized address data from that comes from your source."
        ComponentMetaData.ContactInfo = "Address Parse Transform;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

        SetComponentVersion()

    End Sub

    ''' <summary>
    ''' Creates the design-time settings with their defaults: empty column-source names, no
    ''' high-quality filter, no OutputColumns value, null-text removal on, low-quality rows
    ''' redirected to the non-parsed output, and proper case.
    ''' </summary>
    Private Sub AddCustomProperties()
        'add custom properties
        Dim inputSource As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ColumnsSource", String.Empty, "", "", True)
        Dim address1Source As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Address1Source", String.Empty, "", "", True)
        Dim address2Source As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "Address2Source", String.Empty, "", "", True)
        Dim city1Source As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "City1Source", String.Empty, "", "", True)
        Dim state1Source As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "State1Source", String.Empty, "", "", True)
        Dim postalCodeSource As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "PostalCodeSource", String.Empty, "", "", True)

        ' Defaults to False, so every parsed row goes to the parsed output until filtering is
        ' switched on.
        Dim includeOnlyHQAddresses As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "IncludeOnlyHighQualityAddresses", String.Empty, False, "", True)
        Dim outputColumns As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "OutputColumns", String.Empty, Nothing, "", True)

        Dim replaceNullText As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ReplaceNullText", String.Empty, True, "", True)
        replaceNullText = SharedMethods.CreateCustomProperty(ComponentMetaData, "ReplaceNullText", String.Empty, True, "", True)

        ' The TypeConverter set below lets the property grid show and accept the enum's member
        ' names for this value; OutputCase is set up the same way.
        Dim nonParsableAction As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "NonParseableAction", String.Empty, Enums.NonParsableBehaviorEnum.Redirect_errors_to_non_parsable_output, "", True)
        nonParsableAction.TypeConverter = GetType(Enums.NonParsableBehaviorEnum).AssemblyQualifiedName

        Dim outputCase As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "OutputCase", String.Empty, Enums.AddressParseCaseOutput.ProperCase, "", True)
        outputCase.TypeConverter = GetType(Enums.AddressParseCaseOutput).AssemblyQualifiedName
    End Sub

    ''' <summary>
    ''' Brings metadata saved by an older component version up to the current layout and then stamps
    ''' the current version. Each step tests "&lt;=", so a version 1 package runs every step in
    ''' order, and each step builds on the columns and properties left by the one before it.
    ''' </summary>
    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)

        Dim version As Integer = GetComponentVersion()

        ' When the stored version is already current, no step runs and only the version is written
        ' again.
        If ComponentMetaData.Version < version Then
            If ComponentMetaData.Version <= 1 Then
                ' In version 1.x the custom property named ReplaceNullText did not exist.
                Dim replaceNullText As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ReplaceNullText", String.Empty, True, "", True)
            End If

            ' ErrorDescription is looked up by name on the error output at position 2 and added
            ' with the same type and length ProvideComponentProperties gives it, so a column that
            ' is already there is not added twice.
            If ComponentMetaData.Version <= 2 Then
                ' In version 1.x the output column named ErrorDescription did not exist.
                Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(2)

                Dim errorDescriptionExists = False
                For Each errorColumn As IDTSOutputColumn100 In errorOutput.OutputColumnCollection

                    Select Case errorColumn.Name
                        Case "ErrorDescription"
                            errorDescriptionExists = True
                            Exit For
                    End Select
                Next

                If Not errorDescriptionExists Then
                    Dim errorDescriptionColumn = errorOutput.OutputColumnCollection.New()
                    errorDescriptionColumn.Name = "ErrorDescription"
                    errorDescriptionColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
                End If

            End If

            ' Adds the street, suite and box columns, then merges every parsed-output column
            ' missing from the serialized OutputColumns list into that list, so the list matches
            ' the columns again.
            If ComponentMetaData.Version <= 3 Then
                ' In version 3 we added a bunch more columns
                Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                AddOutputColumn(output, OutputColumnNames.StreetNumber, 15)
                AddOutputColumn(output, OutputColumnNames.StreetPreDirection, 20)
                AddOutputColumn(output, OutputColumnNames.StreetName, 100)
                AddOutputColumn(output, OutputColumnNames.StreetPostDirection, 20)
                AddOutputColumn(output, OutputColumnNames.StreetSuffix, 10)
                AddOutputColumn(output, OutputColumnNames.SuiteType, 10)
                AddOutputColumn(output, OutputColumnNames.SuiteNumber, 15)
                AddOutputColumn(output, OutputColumnNames.BoxType, 10)
                AddOutputColumn(output, OutputColumnNames.BoxTypeNumber, 10)
                AddOutputColumn(output, OutputColumnNames.Box, 10)
                AddOutputColumn(output, OutputColumnNames.BoxNumber, 10)

                Dim outputColumnsProperty As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("OutputColumns")


                Dim outputColumns As List(Of OutputColumn)
                ' An absent or empty OutputColumns value starts an empty list, in which case every
                ' parsed-output column is added to it below.
                If Not outputColumnsProperty Is Nothing AndAlso Not outputColumnsProperty.Value Is Nothing Then
                    outputColumns = SharedMethods.DeserializeListObject(Of OutputColumn)(outputColumnsProperty.Value.ToString())
                Else
                    outputColumns = New List(Of OutputColumn)
                End If

                ' A column is appended only when no list entry has the same output column name;
                ' its address field and action come from the custom properties AddOutputColumn
                ' attaches.
                For Each col As Wrapper.IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                    Dim add As Boolean = True
                    For Each item As OutputColumn In outputColumns
                        If col.Name = item.OutputColumnName Then
                            add = False
                        End If
                    Next
                    If (add = True) Then
                        Dim outputCol As OutputColumn = New OutputColumn(
                            col.CustomPropertyCollection("AddressDataColumn").Value.ToString(),
                            CType(col.CustomPropertyCollection("Action").Value.ToString(), Enums.AddressOutputColumnAction),
                            col.Name,
                            col.Length,
                            col.CodePage,
                            col.DataType,
                            col.ID
                        )
                        outputColumns.Add(outputCol)
                    End If
                Next


                ' The merged list is written back in serialized form, replacing the old value.
                ComponentMetaData.CustomPropertyCollection("OutputColumns").Value = SharedMethods.SerializeListObject(Of OutputColumn)(outputColumns)
            End If

            ' Moves Replace_Column mappings from the serialized list onto the input columns
            ' themselves as AddressDataColumn properties, which is where GetAddressDataColumns
            ' looks for them.
            If ComponentMetaData.Version <= 4 Then
                ' In version 4 we did some major rewrite. We can get the output now syncronous and we
                'No longer will use LookupID to avoid issues where customers may have edited their props in the XML variables.
                'instead we will create a new custom Prop on the input column.

                If ComponentMetaData.CustomPropertyCollection("OutputColumns") IsNot Nothing AndAlso
                    ComponentMetaData.CustomPropertyCollection("OutputColumns").Value IsNot Nothing Then

                    Dim outputColumns As List(Of OutputColumn)
                    outputColumns = SharedMethods.DeserializeListObject(Of OutputColumn)(ComponentMetaData.CustomPropertyCollection("OutputColumns").Value.ToString())

                    For Each col As OutputColumn In outputColumns
                        If col.Action = Enums.AddressOutputColumnAction.Replace_Column Then
                            ' The input column is found by the entry's OutputColumnName, and the
                            ' new property's value is the address field it is replaced with.
                            SharedMethods.CreateCustomPropertyInCollection(
                                ComponentMetaData.InputCollection(0).InputColumnCollection(col.OutputColumnName).CustomPropertyCollection,
                                    "AddressDataColumn", "The address column being replaced", col.AddressColumnName, "", True, False)

                        End If
                    Next
                End If
            End If

            ' Adds the leading and trailing address data columns, which receive text the parser
            ' finds before or after the recognised address.
            If ComponentMetaData.Version <= 5 Then

                ' We added new output fields to be able to parse
                ' City States out of the address line when more of the 
                'data is missing from the input

                Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                AddOutputColumn(output, OutputColumnNames.LeadingAddressData, 255)
                AddOutputColumn(output, OutputColumnNames.TrailingAddressData, 255)

            End If


        End If

        ' Runs on every upgrade call, including when no step was needed.
        ComponentMetaData.Version = version

    End Sub

    ''' <summary>
    ''' Collects every address data mapping: input columns tagged with AddressDataColumn become
    ''' Replace_Column entries, and every parsed-output column becomes an Add_New_Column entry.
    ''' </summary>
    Private Function GetAddressDataColumns() As List(Of OutputColumn)
        Dim outputColumns As List(Of OutputColumn) = New List(Of OutputColumn)

        'input column action
        For Each inputColumn As Wrapper.IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

            Dim custProp As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection

            ' Input columns are added first, so when a field is mapped both ways, List.Find in
            ' SetOutputColumnIndex returns the replace mapping and the parsed value goes into the
            ' input column.
            If SharedMethods.GetCustomPropertyInCollection(custProp, "AddressDataColumn") IsNot Nothing Then

                Dim outputColumn As New OutputColumn(
                    inputColumn.CustomPropertyCollection("AddressDataColumn").Value.ToString(),
                    Enums.AddressOutputColumnAction.Replace_Column,
                    inputColumn.Name,
                    inputColumn.Length,
                    inputColumn.CodePage,
                    inputColumn.DataType,
                    inputColumn.ID)

                outputColumns.Add(outputColumn)
            End If

        Next

        'outputs for multiple mapping
        For Each outputColumn As Wrapper.IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

            ' Each parsed-output column is expected to carry the AddressDataColumn property that
            ' AddOutputColumn sets, since its value is read here without a check.
            Dim oColumn As New OutputColumn(
                outputColumn.CustomPropertyCollection("AddressDataColumn").Value.ToString(),
                Enums.AddressOutputColumnAction.Add_New_Column,
                outputColumn.Name,
                outputColumn.Length,
                outputColumn.CodePage,
                outputColumn.DataType,
                outputColumn.ID)

            outputColumns.Add(oColumn)
        Next

        Return outputColumns

    End Function

    ''' <summary>
    ''' Reads every setting once per execution and resolves buffer indexes for the source columns,
    ''' the address data fields and the error description, so ProcessInput only does dictionary
    ''' lookups per row.
    ''' </summary>
    Public Overrides Sub PreExecute()

        'BufferManager is Nothing during validation


        If (ComponentMetaData.Name.EndsWith("--DEBUG")) Then
            ' Debug mode is chosen by naming the component with the "--DEBUG" suffix, with no
            ' separate property.
            _debug = True
        End If

        Try
            ' The output columns of synchronous outputs live in the input's buffer, so the error
            ' description is found there by lineage ID; if the lookup fails, the index stays -1
            ' and ProcessInput skips writing the message.
            _errorDescriptionOutputColumnIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.OutputCollection(2).OutputColumnCollection().Item("ErrorDescription").LineageID)
        Catch
        End Try

        _Parse = New NetAddress.NetAddress()
        _Parse.Static_Key_Name = "<NETADDRESS_LICENSE_NAME>"
        _Parse.Static_Key = "<NETADDRESS_STATIC_KEY>"
        ' The reference file path comes from the registry, and the third argument of GetValue is
        ' the value used when the key exists but the named value does not.
        _Parse.Address_CSZ_Combined = True

        _Parse.Reference_File_Path = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "AddressRefFile4", "NetAddress4.ref").ToString()

        If (_debug) Then
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Net Address Location", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "AddressRefFile4", "NetAddress4.ref").ToString(), "", 0, False)
        End If


        Dim caseSetting As Enums.AddressParseCaseOutput
        ' OutputCase maps to the parser's capitalization text: None to "None", ProperCase to
        ' "Mixed", UpperCase to "Upper"; any other value keeps the "Mixed" initial value.
        caseSetting = CType(ComponentMetaData.CustomPropertyCollection("OutputCase").Value, Enums.AddressParseCaseOutput)
        Select Case caseSetting
            Case Enums.AddressParseCaseOutput.None
                _capitalization = "None"
            Case Enums.AddressParseCaseOutput.ProperCase
                _capitalization = "Mixed"
            Case Enums.AddressParseCaseOutput.UpperCase
                _capitalization = "Upper"
        End Select

        'Determine if the single column name was mapped
        Dim inputSource As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ColumnsSource")
        ' Any ColumnsSource value other than "SingleColumn" selects multiple-column mode.
        _isSingleColumn = (inputSource.Value.ToString() = "SingleColumn")

        Dim outputColumns As List(Of OutputColumn) = GetAddressDataColumns()

        sourceColumnIndexes = New Dictionary(Of String, Integer)

        ' These conversions read the filter, null-text and non-parsable settings as stored by
        ' AddCustomProperties or the UI.
        _excludeLowQualityRows = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("IncludeOnlyHighQualityAddresses").Value)
        _replaceNullText = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("ReplaceNullText").Value)
        _nonParsableBehavior = CType(ComponentMetaData.CustomPropertyCollection("NonParseableAction").Value, Enums.NonParsableBehaviorEnum)

        If _isSingleColumn Then

            If _debug Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", "Using single column mapping", "", 0, False)
            End If

            ' Only Address1 is resolved in single-column mode, so ProcessInput must not read the
            ' other four keys on that path.
            GetInputColumnIndex("Address1", "Address1Source")

        Else

            If _debug Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", "Using multiple column mapping", "", 0, False)
            End If


            ' Each call adds one key, so this fixed order of five calls fills the dictionary the
            ' multiple-column path in ProcessInput reads.
            GetInputColumnIndex("Address1", "Address1Source")
            GetInputColumnIndex("Address2", "Address2Source")
            GetInputColumnIndex("City", "City1Source")
            GetInputColumnIndex("State", "State1Source")
            GetInputColumnIndex("PostalCode", "PostalCodeSource")

            If sourceColumnIndexes.Count > 0 Then
                ' Every key is compared with the Address1 index: if all five properties name a
                ' column at buffer index 4, the loop ends with _containsOneAddress True; if City
                ' resolves to index 5, it stops at that key with False.
                Dim first As Integer = sourceColumnIndexes("Address1")
                For Each item As String In sourceColumnIndexes.Keys
                    If first <> sourceColumnIndexes(item) Then
                        _containsOneAddress = False
                        Exit For
                    Else
                        _containsOneAddress = True
                    End If
                Next


            End If

        End If


        ' Map the output columns

        existingIndexes = New Dictionary(Of String, Integer)
        ' One call per address data field fills existingIndexes; a field with no mapping gets -1
        ' so SetColumValue can skip it without a missing-key error.
        SetOutputColumnIndex(OutputColumnNames.AddressLine1, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.AddressLine2, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.City, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.Country, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.PostalCode, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.Quality, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.State, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.CSZQuality, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.StreetNumber, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.StreetPreDirection, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.StreetName, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.StreetSuffix, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.StreetPostDirection, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.SuiteType, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.SuiteNumber, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.BoxType, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.BoxTypeNumber, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.Box, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.BoxNumber, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.LeadingAddressData, outputColumns)
        SetOutputColumnIndex(OutputColumnNames.TrailingAddressData, outputColumns)

        ' The IDs, not the positions, are stored because the DirectRow calls in ProcessInput
        ' expect output IDs.
        _mainOutputIndex = ComponentMetaData.OutputCollection(0).ID
        _simpleOutputIndex = ComponentMetaData.OutputCollection(1).ID
        _errorOutputIndex = ComponentMetaData.OutputCollection(2).ID
        ' The error column reported for redirected rows is whatever column is first in the input
        ' column collection.
        _addressColumn = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.InputCollection(0).InputColumnCollection(0).LineageID)

    End Sub
    ''' <summary>
    ''' Finds the mapping for one address data field and stores the buffer index its parsed value is
    ''' written to: a new parsed-output column for Add_New_Column, or the input column itself for
    ''' Replace_Column.
    ''' </summary>
    Private Sub SetOutputColumnIndex(ByVal columnName As String, ByVal addressDataColumns As List(Of OutputColumn))
        ' Find has the fixed predicate signature List.Find needs, so the field name is passed to
        ' it through _output, which must be set right before each search.
        _output = columnName
        Dim addressDataColumn = addressDataColumns.Find(AddressOf Find)

        ' An unmapped field is recorded as -1 under its own name rather than left out, because
        ' SetColumValue looks up every field.
        If (addressDataColumn Is Nothing) Then
            existingIndexes.Add(columnName, -1)
            Return
        End If

        ' The found entry's AddressColumnName equals columnName, because that is what Find matched
        ' on, so the dictionary key is the field name either way.
        If addressDataColumn.Action = Enums.AddressOutputColumnAction.Add_New_Column Then
            Dim outputColumn = ComponentMetaData.OutputCollection(0).OutputColumnCollection()(addressDataColumn.OutputColumnName)
            existingIndexes.Add(addressDataColumn.AddressColumnName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, outputColumn.LineageID))
        Else
            ' A replace mapping whose input column no longer exists is turned into an error that
            ' names both the missing column and the field it was mapped to.
            Try
                Dim inputColumn = ComponentMetaData.InputCollection(0).InputColumnCollection()(addressDataColumn.OutputColumnName)
                existingIndexes.Add(addressDataColumn.AddressColumnName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, inputColumn.LineageID))
            Catch ex As Exception
                Throw New Exception(String.Format("Could not find the column '{0}' that is mapped to the '{1}' address data column. " &
                                    "Please open the Address Parse UI, click the Parsed output tab and verify the '{1}' address data column is mapped correctly", addressDataColumn.OutputColumnName, columnName))

            End Try

        End If
        ' Logs the resolved buffer index of each mapped field when debug mode is on.
        If (_debug) Then
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", String.Format("Output buffer index for {0} is {1}", addressDataColumn.AddressColumnName, existingIndexes(addressDataColumn.AddressColumnName)), "", 0, False)
        End If
    End Sub
    Private _output As String = String.Empty
    ''' <summary>
    ''' Predicate for List.Find: true when the entry's address field equals the name last stored in
    ''' _output by SetOutputColumnIndex.
    ''' </summary>
    Private Function Find(ByVal adc As OutputColumn) As Boolean
        If (adc.AddressColumnName = _output) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Resolves the input column named by a source property into a buffer index and stores it under
    ''' columnName, or -1 when the property is empty.
    ''' </summary>
    Private Sub GetInputColumnIndex(columnName As String, propertyName As String)
        Try

            Dim Address1Property As Wrapper.IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection(propertyName)
            If DoesPropertyHaveValue(Address1Property) = True Then
                ' The property value is the input column's name, which is used directly as the
                ' collection key.
                Dim col = ComponentMetaData.InputCollection(0).InputColumnCollection(Address1Property.Value)
                sourceColumnIndexes.Add(columnName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, col.LineageID))
            Else
                sourceColumnIndexes.Add(columnName, -1)
            End If
            If (_debug) Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", String.Format("Input buffer index for {0} is {1}", columnName, sourceColumnIndexes(columnName)), "", 0, False)
            End If

        Catch ex As Exception
            ' Any failure here, including a name that matches no input column or a key added
            ' twice, ends as this one error naming the property.
            Throw New Exception("Could not find column " & propertyName & " from the source columns.")
        End Try
    End Sub
    ''' <summary>
    ''' Routing choice for one parsed row: the parsed output, the non-parsed output or the error
    ''' output.
    ''' </summary>
    Private Enum ParsedFilterResult As Integer
        Standard_Parse = 1
        Non_standard_parse = 2
        Error_parse = 3
    End Enum


    ''' <summary>
    ''' For each row, builds the text to parse from the source columns, runs the parser and picks a
    ''' route from the quality of the result. It then writes the parsed values and directs the row.
    ''' A failure inside a row is handled according to the input's error row disposition, and
    ''' anything escaping that handling ends the whole call with a "ProcessInput failed" error.
    ''' </summary>
    Public Overrides Sub ProcessInput(inputID As Integer, buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)


        Try

            ' A row left undirected because of Continue While, the Ignore_failure setting or an
            ' ignored error goes to none of the outputs; Continue While also skips the Clear call
            ' at the bottom of the loop.
            While buffer.NextRow

                Try

                    ' Capitalization is set again on every row, right before that row's input is
                    ' set.
                    _Parse.Capitalization = _capitalization

                    Dim stringToParse As String = Nothing
                    If (_isSingleColumn = True) Then
                        ' If we are only using a single column we will only need to parse the address1 

                        Dim addressValue As Object = buffer(sourceColumnIndexes("Address1"))
                        ' A Nothing value ends handling of the row right away: nothing is parsed
                        ' and the row is not directed.
                        If addressValue Is Nothing Then
                            ' If the address is empty there is no need to parse or output a row so just continue with the next
                            ' |this may change in the future based on user feedback but for now just continue with the next row
                            Continue While
                        End If
                        If (_debug) Then
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - AddressData", addressValue.ToString(), "", 0, False)
                        End If

                        ' Load the address line into the stringToParse 

                        stringToParse = addressValue.ToString()

                        ' RepairString is applied to every string before it reaches the parser, in
                        ' all three input modes.
                        _Parse.Address_In = RepairString(stringToParse)
                        _Parse.Address_CSZ_Combined = True
                        ' Combined mode with the "CityState" delimiter setting makes the parser
                        ' look for city, state and postal code inside the single address line.
                        _Parse.Address_CSZ_Delimiter = "CityState"
                        _Parse.Parse()
                        ' A non-empty Return_Code means the parser itself failed, not that the
                        ' address was of low quality; ReturnCodeToReason turns the code into
                        ' readable text for the message.
                        If Not String.IsNullOrEmpty(_Parse.Return_Code) Then
                            'throw error, something went wrong very badly code returned can be viewed in NetAddress.txt
                            Throw New Exception(String.Format("An error occurred while trying to parse the address. The return value was {0} which means {1}. Please report this error to GarbeNix.", _Parse.Return_Code, ReturnCodeToReason(_Parse.Return_Code)))
                        End If
                    Else

                        ' All five source properties point at one column, so this path parses that
                        ' column alone in combined mode.
                        If (_containsOneAddress = True) Then

                            Dim val = GetColumnValue(buffer, sourceColumnIndexes("Address1")).ToString
                            Dim val2 As String = If(val Is Nothing, String.Empty, val.ToString)

                            If (_debug) Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - AddressData", val2, "", 0, False)

                            End If

                            _Parse.Address_In = RepairString(val2)
                            _Parse.Address_CSZ_Combined = True
                            _Parse.Parse()
                            If Not String.IsNullOrEmpty(_Parse.Return_Code) Then
                                'throw error, something went wrong very badly code returned can be viewed in NetAddress.txt
                                Throw New Exception(String.Format("An error occurred while trying to parse the address. The return value was {0} which means {1}. Please report this error to GarbeNix.", _Parse.Return_Code, ReturnCodeToReason(_Parse.Return_Code)))
                            End If
                        Else
                            Dim inputAddress As String = String.Empty
                            ' Two source properties naming the same column are read only once:
                            ' Address1 "12 Main St" and Address2 "Apt 4" give "12 Main St Apt 4",
                            ' while one shared column gives its value alone.
                            If sourceColumnIndexes("Address1") = sourceColumnIndexes("Address2") Then
                                inputAddress = GetColumnValue(buffer, sourceColumnIndexes("Address1")).ToString
                            Else
                                inputAddress = GetColumnValue(buffer, sourceColumnIndexes("Address1")).ToString + " " + GetColumnValue(buffer, sourceColumnIndexes("Address2")).ToString
                            End If
                            Dim inputCityStatePostal As String = String.Empty
                            ' City, state and postal code are joined from their columns while
                            ' skipping any column already used: "Austin", "TX" and "78701" give
                            ' "Austin TX 78701", and three properties on one column give that
                            ' column's value once.
                            If sourceColumnIndexes("City") = sourceColumnIndexes("State") AndAlso sourceColumnIndexes("City") = sourceColumnIndexes("PostalCode") Then
                                inputCityStatePostal = GetColumnValue(buffer, sourceColumnIndexes("City")).ToString
                            Else
                                ' If City and State share a column holding "Austin TX", the state
                                ' step is skipped and the postal code is appended, giving "Austin
                                ' TX 78701"; an unmapped column adds an empty value.
                                inputCityStatePostal = GetColumnValue(buffer, sourceColumnIndexes("City")).ToString + " "
                                If sourceColumnIndexes("City") <> sourceColumnIndexes("State") Then
                                    inputCityStatePostal = inputCityStatePostal + GetColumnValue(buffer, sourceColumnIndexes("State")).ToString + " "
                                End If
                                ' The postal code is appended only when its column differs from
                                ' both City and State; when State and PostalCode share a column,
                                ' that column was already added in the state step.
                                If sourceColumnIndexes("State") <> sourceColumnIndexes("PostalCode") AndAlso sourceColumnIndexes("City") <> sourceColumnIndexes("PostalCode") Then
                                    Dim postal = GetColumnValue(buffer, sourceColumnIndexes("PostalCode")).ToString
                                    inputCityStatePostal = inputCityStatePostal + postal
                                End If

                            End If

                            If (_debug) Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - AddressData", inputAddress, "", 0, False)
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - CityStatePostalData", inputCityStatePostal, "", 0, False)
                            End If

                            ' In this mode the street text and the city-state-postal text go to
                            ' separate parser inputs, so combined mode is turned off.
                            _Parse.Address_In = RepairString(inputAddress)
                            _Parse.CSZ_In = RepairString(inputCityStatePostal)
                            _Parse.Address_CSZ_Combined = False
                            _Parse.Parse()
                            If Not String.IsNullOrEmpty(_Parse.Return_Code) Then
                                'throw error, something went wrong very badly code returned can be viewed in NetAddress.txt
                                Throw New Exception(String.Format("An error occurred while trying to parse the address. The return value was {0} which means {1}. Please report this error to GarbeNix.", _Parse.Return_Code, ReturnCodeToReason(_Parse.Return_Code)))
                            End If
                        End If

                    End If

                    ' Determine the quality of the parse

                    Dim isHQResult As Boolean = (_Parse.Address_Quality = "High" Or _Parse.Address_Quality = "Medium") AndAlso (_Parse.CSZ_Quality = "High" Or _Parse.CSZ_Quality = "Medium")

                    ' A row counts as high quality only when both the address and the
                    ' city-state-zip quality are "High" or "Medium": High with Low gives False.
                    ' Without filtering, every successful parse takes the Standard_Parse route.
                    Dim filterResult As ParsedFilterResult = ParsedFilterResult.Standard_Parse

                    ' If we are not excluding bad parses

                    If _excludeLowQualityRows = False OrElse isHQResult = True AndAlso _excludeLowQualityRows = True Then
                        ' Taken when filtering is off, or when it is on and the result is high
                        ' quality.
                        filterResult = ParsedFilterResult.Standard_Parse
                    Else

                        ' With Ignore_failure, a low-quality row is dropped without being parsed
                        ' into columns or directed to any output.
                        If Not isHQResult = True AndAlso _excludeLowQualityRows = True AndAlso _nonParsableBehavior = Enums.NonParsableBehaviorEnum.Ignore_failure Then
                            Continue While
                        Else
                            ' Each remaining setting sends a low-quality row to the non-parsed
                            ' output or the error output, or throws; a setting matching none of
                            ' them leaves Standard_Parse in place.
                            If _excludeLowQualityRows = True AndAlso isHQResult = False AndAlso _nonParsableBehavior = Enums.NonParsableBehaviorEnum.Redirect_errors_to_non_parsable_output Then
                                filterResult = ParsedFilterResult.Non_standard_parse
                            ElseIf _excludeLowQualityRows = True AndAlso isHQResult = False AndAlso _nonParsableBehavior = Enums.NonParsableBehaviorEnum.Redirect_errors_to_error_output Then
                                filterResult = ParsedFilterResult.Error_parse

                            ElseIf _excludeLowQualityRows = True AndAlso isHQResult = False AndAlso _nonParsableBehavior = Enums.NonParsableBehaviorEnum.Fail_component Then
                                ' This exception is caught by the per-row handler below, so what
                                ' actually happens still depends on the input's error row
                                ' disposition.
                                Throw New Exception(String.Format("Could not parse address '{0}' and the setting for non-parseable addresses was set to Fail Component.", _Parse.Address_Out))
                            End If
                        End If
                    End If


                    ' Only this route writes parsed values into the buffer; the other two routes
                    ' direct the row with its buffer columns left as they are.
                    If filterResult = ParsedFilterResult.Standard_Parse Then
                        ' This row should go into the standard output

                        If (_debug) Then
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Address", _Parse.Address_Out_Street, "", 0, False)
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Suite", _Parse.Address_Out_Suite, "", 0, False)
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed City", _Parse.City, "", 0, False)
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed State", _Parse.State, "", 0, False)

                            If _Parse.Zip4 IsNot Nothing Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Zip", _Parse.Zip & IIf(_Parse.Zip4.Length > 0, ("-" & _Parse.Zip4), "").ToString(), "", 0, False)
                            Else
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Zip", _Parse.Zip, "", 0, False)
                            End If
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Country", _Parse.Country, "", 0, False)
                            ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Quality", _Parse.Address_Quality, "", 0, False)
                        End If


                        SetColumValue(buffer, OutputColumnNames.AddressLine1, _Parse.Address_Out_Street)
                        SetColumValue(buffer, OutputColumnNames.AddressLine2, _Parse.Address_Out_Suite)
                        SetColumValue(buffer, OutputColumnNames.City, _Parse.City)
                        SetColumValue(buffer, OutputColumnNames.State, _Parse.State)
                        ' The ZIP+4 part is added only when it is present and non-empty: Zip
                        ' "78701" with Zip4 "1234" gives "78701-1234", and an empty Zip4 gives
                        ' "78701".
                        If _Parse.Zip4 IsNot Nothing Then
                            SetColumValue(buffer, OutputColumnNames.PostalCode, _Parse.Zip & IIf(_Parse.Zip4.Length > 0, ("-" & _Parse.Zip4), "").ToString)
                        Else
                            SetColumValue(buffer, OutputColumnNames.PostalCode, _Parse.Zip)
                        End If
                        SetColumValue(buffer, OutputColumnNames.Country, _Parse.Country)
                        SetColumValue(buffer, OutputColumnNames.Quality, _Parse.Address_Quality)

                        SetColumValue(buffer, OutputColumnNames.CSZQuality, _Parse.CSZ_Quality)
                        SetColumValue(buffer, OutputColumnNames.StreetNumber, _Parse.Street_Number)
                        SetColumValue(buffer, OutputColumnNames.StreetName, _Parse.Street_Name)
                        SetColumValue(buffer, OutputColumnNames.StreetSuffix, _Parse.Street_Suffix)
                        SetColumValue(buffer, OutputColumnNames.StreetPreDirection, _Parse.Street_Pre_Dir)
                        SetColumValue(buffer, OutputColumnNames.StreetPostDirection, _Parse.Street_Post_Dir)
                        SetColumValue(buffer, OutputColumnNames.SuiteType, _Parse.Suite_Type)
                        SetColumValue(buffer, OutputColumnNames.SuiteNumber, _Parse.Suite_Number)
                        SetColumValue(buffer, OutputColumnNames.BoxType, _Parse.Box_Type)
                        SetColumValue(buffer, OutputColumnNames.BoxTypeNumber, _Parse.Box_Type_Number)
                        SetColumValue(buffer, OutputColumnNames.Box, _Parse.Box)
                        SetColumValue(buffer, OutputColumnNames.BoxNumber, _Parse.Box_Number)
                        SetColumValue(buffer, OutputColumnNames.LeadingAddressData, _Parse.Address_Leading_Data)
                        SetColumValue(buffer, OutputColumnNames.TrailingAddressData, _Parse.Address_Trailing_Data)

                        ' The parsed output and the non-parsed output share exclusion group 1, so
                        ' each row is sent to exactly one of them by ID.
                        buffer.DirectRow(_mainOutputIndex)
                    ElseIf filterResult = ParsedFilterResult.Non_standard_parse Then

                        buffer.DirectRow(_simpleOutputIndex)

                    ElseIf filterResult = ParsedFilterResult.Error_parse Then

                        ' Low-quality rows sent to the error output carry no error code (-1) and
                        ' report the first input column as the error column.
                        buffer.DirectErrorRow(_errorOutputIndex, -1, _addressColumn)

                    End If

                Catch ex As Exception
                    ' The disposition is read from the input's ErrorRowDisposition, and it applies
                    ' to every exception raised while handling the row, including parser return
                    ' codes and the Fail_component setting.
                    Select Case ComponentMetaData.InputCollection(0).ErrorRowDisposition

                        ' Fires two error events, the first with the exception text (the full text
                        ' in debug mode) and the second with the component's identification
                        ' string, then throws an HRESULT exception that stops the data flow.
                        Case Wrapper.DTSRowDisposition.RD_FailComponent
                            Dim cancel As Boolean = False
                            If _debug Then
                                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.ToString())
                                ErrorSupport.FireErrorWithArgs(-1071607559, cancel, ComponentMetaData.IdentificationString)
                            Else
                                ErrorSupport.FireErrorWithArgs(-1073548540, cancel, ex.Message)
                                ErrorSupport.FireErrorWithArgs(-1071607559, cancel, ComponentMetaData.IdentificationString)
                            End If
                            Throw New PipelineComponentHResultException(-1071607559)
                        ' The exception message is stored in ErrorDescription only when PreExecute
                        ' found that column, and the row then goes to the error output.
                        Case Wrapper.DTSRowDisposition.RD_RedirectRow
                            'Check if there is an error description column mapped, if not don't try and set the column value.
                            If _errorDescriptionOutputColumnIndex > -1 Then
                                buffer(_errorDescriptionOutputColumnIndex) = ex.Message
                            End If
                            buffer.DirectErrorRow(_errorOutputIndex, -1, _addressColumn)
                        ' An ignored error leaves the row undirected, so it reaches no output; in
                        ' debug mode the message is still logged.
                        Case Wrapper.DTSRowDisposition.RD_IgnoreFailure
                            If _debug Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "An error was ignored:" & ex.Message, "", 0, False)
                            End If
                    End Select
                End Try

                ' Resets the parser so the next row starts from empty results.
                _Parse.Clear()
            End While

        Catch ex As Exception
            If _debug = True Then
                Throw New Exception("ProcessInput failed: " & ex.ToString())
            Else
                Throw New Exception("ProcessInput failed: " + ex.Message)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Writes one parsed value to the buffer column resolved for that field in PreExecute, skipping
    ''' fields mapped to -1.
    ''' </summary>
    Private Sub SetColumValue(pipelineBuffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer,
                              columnName As String,
                          parsedData As String)

        Try
            ' A field name missing from existingIndexes, or any failure of the buffer assignment,
            ' lands in the Catch below.
            If existingIndexes(columnName) >= 0 Then
                pipelineBuffer(existingIndexes(columnName)) = parsedData
            End If
        Catch ex As Exception
            ' The rethrown message names the field and the value, which shows which mapping or
            ' column length needs changing.
            Throw New Exception($"Could not set buffer data for column '{columnName}' using value '{parsedData}'. The error was '{ex.Message}'")
        End Try

    End Sub


    ''' <summary>
    ''' Replaces apostrophes with valid latin characters for NetAddress to parse correctly.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function RepairString(addressString As String) As String

        ' Turns the text into ASCII by way of ISO-8859-1: characters that Latin-1 cannot encode
        ' become "?", and Latin-1 bytes above 127 also decode to "?" under ASCII, so "Café"
        ' becomes "Caf?".
        Dim iso8859 = Encoding.GetEncoding("iso-8859-1")

        ' The resulting string holds only ASCII characters, which is what the parser receives on
        ' every input path.
        Dim repairedString As String = Encoding.ASCII.GetString(iso8859.GetBytes(addressString))

        If _replaceNullText Then
            ' The comparison ignores case and replaces only whole-word occurrences.
            ' Example: "Nullarbor Rd" stays as it is and "NULL" becomes "".
            repairedString = System.Text.RegularExpressions.Regex.Replace(repairedString, "\bnull\b", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If

        Return repairedString

    End Function

    ''' <summary>
    ''' Returns the buffer value at the given index, or an empty string when the index is -1 (an
    ''' unmapped source property) or the value is Nothing, so the string building in ProcessInput
    ''' never gets Nothing from here.
    ''' </summary>
    Private Function GetColumnValue(pipelineBuffer As PipelineBuffer, bufferColumnIndex As Integer) As Object

        If bufferColumnIndex < 0 Then
            Return String.Empty
        Else
            If pipelineBuffer(bufferColumnIndex) Is Nothing Then
                Return String.Empty
            Else
                Return pipelineBuffer(bufferColumnIndex)
            End If

        End If
    End Function

    ''' <summary>
    ''' Turns a parser return code into readable text for the exception message; the result is an
    ''' Object because it is used only as a String.Format argument.
    ''' </summary>
    Private Function ReturnCodeToReason(returnCode As String) As Object

        Dim result As Object

        ' Codes are compared in upper case, so "r35" and "R35" give the same text, and any code
        ' not listed gives the generic license message.
        Select Case returnCode.ToUpper
            Case "R35" : result = "Reference file was not found. This is typically located in C:\program files (x86)\GarbeNix\Task Factory\NetAddress.ref."
            Case "T00" : result = "Suffix table limit reached (1024)"
            Case "T01" : result = "Suite type table limit reached (256)"
            Case "T02" : result = "Filter table limit reached (128)"
            Case "T03" : result = "City / State table limit reached (256)"
            Case "L00" : result = "Evaluation period expired"
            Case "L01" : result = "Static key validation failed"
            Case Else : result = "Evaluation license error"
        End Select

        Return result

    End Function


End Class
End Namespace
