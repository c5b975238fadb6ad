' Defines an SSIS data flow transform that reads address text from its single input, parses it
' with the NetAddress parser and writes the standardized parts back into the same rows. At design
' time ProvideComponentProperties builds one input plus a parsed output, a non-parsed output and
' an error output, all synchronous on that input, then adds the default address columns and custom
' properties; PerformUpgrade brings older saved metadata forward step by step. At run time
' PreExecute must run first: it reads the settings and resolves input and output buffer indexes
' into two dictionaries. ProcessInput then uses those fields for every row and routes each row to
' one output or to the input's error disposition. One parser instance is shared by all rows and
' cleared after each row.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.AddressParseTransform.Enums
Imports System.Xml.Serialization
Imports NetAddress
Imports GarbeNix.Common35

Namespace AddressParseTransform

    ''' <summary>
    ''' ComponentType Transform registers the class as a data flow transform, and the editor is
    ''' loaded by the type name in UITypeName, so renaming that editor class or its assembly breaks
    ''' the designer link.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Address Parse Transform", Description:="The address parse transform outputs standardized address data from that comes from your source.", IconResource:="ZENMEFEN.TaskFactory.AddressParseTransform.ico", CurrentVersion:=6, UITypeName:="ZENMEFEN.TaskFactory.AddressParseTransform.UI.AddressParseTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", ComponentType:=ComponentType.Transform), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Class AddressParseTransform
        Inherits BasePipelineComponent
        ''' <summary>
        ''' Turned on in PreExecute when the component name ends with "--DEBUG"; it adds
        ''' FireInformation traces and puts full exception text instead of only messages into
        ''' errors.
        ''' </summary>
        Dim mDebugMode As Boolean = False
        ''' <summary>
        ''' One parser reused for every row: ProcessInput sets its input fields, calls Parse, reads
        ''' the result fields and calls Clear before the next row.
        ''' </summary>
        Dim mAddressParser As NetAddress.NetAddress
        ''' <summary>
        ''' Maps an address part name such as AddressLine1 to its buffer column index, or to -1 when
        ''' no column receives that part, so TryToOutputDataToBufferColumn can skip it.
        ''' </summary>
        Dim mOutputBufferIndexes As Dictionary(Of String, Integer)
        ''' <summary>
        ''' Maps the keys Address1, Address2, City, State and PostalCode to the buffer index of the
        ''' source column named in the matching custom property, or -1 when the property is empty;
        ''' single column mode fills only Address1.
        ''' </summary>
        Dim mInputBufferIndexes As Dictionary(Of String, Integer)
        ''' <summary>
        ''' True when the ColumnsSource property is exactly "SingleColumn"; the whole address is
        ''' then read from the Address1 entry.
        ''' </summary>
        Dim mIsSingleColumnInput As Boolean = False
        ''' <summary>
        ''' Set in multi-column mode when every source key resolves to the same buffer index as
        ''' Address1, so the row is parsed as one combined string just like single column mode.
        ''' </summary>
        Dim mIsAllAddressDataComingFromSingleColumn As Boolean = False
        ''' <summary>
        ''' Search key for FindOutputColumnByName, which List.Find calls as a predicate;
        ''' AddColumnToOutputBufferIndexes sets it right before each Find.
        ''' </summary>
        Dim mCurrentOutputColumnName As String = String.Empty
        ''' <summary>
        ''' When True, only rows whose address quality and city/state/zip quality are both High or
        ''' Medium reach the parsed output; the other rows follow mHappenToNonParseable.
        ''' </summary>
        Dim mIncludeOnlyHighQuality As Boolean = False
        ''' <summary>
        ''' Action for low-quality rows; it is consulted only when mIncludeOnlyHighQuality is True.
        ''' </summary>
        Dim mHappenToNonParseable As NonParsableBehaviorEnum = NonParsableBehaviorEnum.Ignore_failure
        ''' <summary>
        ''' Output IDs are cached in PreExecute from positions 0, 1 and 2 of the output collection
        ''' (parsed, non-parsed, error), so no per-row lookup is needed.
        ''' </summary>
        Dim mParsedOutputID As Integer = 0
        Dim mNonParsedOutputID As Integer = 0
        Dim mErrorOutputID As Integer = 0
        ''' <summary>
        ''' Case name handed to the parser: "None", "Mixed" or "Upper", mapped from the OutputCase
        ''' property in PreExecute.
        ''' </summary>
        Dim mOutputCase As String = "Mixed"
        ''' <summary>
        ''' When True, ReplaceBadCharactersAndNullText also strips the word "null" from the text
        ''' before it is parsed.
        ''' </summary>
        Dim mReplaceNullText As Boolean = False
        ''' <summary>
        ''' Buffer index of the error output's ErrorDescription column; it stays -1 when the lookup
        ''' in PreExecute fails, and redirected rows then carry no message.
        ''' </summary>
        Dim mErrorDescriptionIndex As Integer = -1

        ''' <summary>
        ''' Where a processed row goes: the parsed output, the non-parsed output or the error
        ''' output.
        ''' </summary>
        Private Enum DirectRowsEnum
            Output = 1
            NonParseOutput = 2
            ErrorOutput = 3
        End Enum

        ''' <summary>
        ''' Adds one output column whose AddressDataColumn property records which address part it
        ''' receives, plus an Action property of Add_New_Column. Presence is checked by
        ''' AddressDataColumn value rather than by column name, so a column the user renamed still
        ''' counts as existing and is not added a second time; that is what lets PerformUpgrade call
        ''' this again for parts that may already exist. The default type is DT_STR with code page
        ''' 1252.
        ''' </summary>
        Private Shared Sub AddColumnToOutput(output As IDTSOutput100, columnName As String, columnLength As Integer, Optional columnDataType As DataType = DataType.DT_STR, Optional codePage As Integer = 1252)
            For Each curColumn As IDTSOutputColumn100 In output.OutputColumnCollection
                ' Columns without the AddressDataColumn property are passed over rather than
                ' treated as a match.
                Dim existingAddressColumn As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(curColumn.CustomPropertyCollection, "AddressDataColumn")
                If existingAddressColumn IsNot Nothing Then
                    If existingAddressColumn.Value.ToString = columnName Then
                        Return
                    End If
                End If
            Next
            Dim newColumn As IDTSOutputColumn100 = output.OutputColumnCollection.New
            newColumn.Name = columnName
            ' For DT_STR the length is in characters, so for example State becomes a DT_STR column
            ' of length 3 in code page 1252.
            newColumn.SetDataTypeProperties(columnDataType, columnLength, 0, 0, codePage)
            Dim newColumnAddressBufferName As IDTSCustomProperty100 = newColumn.CustomPropertyCollection.[New]()
            newColumnAddressBufferName.Name = "AddressDataColumn"
            newColumnAddressBufferName.Value = columnName


            ' Action is read back by the version 3 upgrade step when it rebuilds the serialized
            ' OutputColumns list.
            Dim actionCol As IDTSCustomProperty100 = newColumn.CustomPropertyCollection.New()
            actionCol.Name = "Action"
            actionCol.Value = AddressOutputColumnAction.Add_New_Column

        End Sub

        ''' <summary>
        ''' Creates the full set of 21 parsed-output columns with their default lengths, from 255
        ''' for street lines down to 2 for Country.
        ''' </summary>
        Private Sub AddDefaultColumns(output As IDTSOutput100)
            AddColumnToOutput(output, OutputColumnNames.AddressLine1, 255)
            AddColumnToOutput(output, OutputColumnNames.AddressLine2, 255)
            AddColumnToOutput(output, OutputColumnNames.City, 255)
            AddColumnToOutput(output, OutputColumnNames.State, 3)
            AddColumnToOutput(output, OutputColumnNames.PostalCode, 10)
            AddColumnToOutput(output, OutputColumnNames.Country, 2)
            AddColumnToOutput(output, OutputColumnNames.Quality, 10)
            AddColumnToOutput(output, OutputColumnNames.CSZQuality, 10)
            AddColumnToOutput(output, OutputColumnNames.StreetNumber, 15)
            AddColumnToOutput(output, OutputColumnNames.StreetPreDirection, 20)
            AddColumnToOutput(output, OutputColumnNames.StreetName, 100)
            AddColumnToOutput(output, OutputColumnNames.StreetPostDirection, 20)
            AddColumnToOutput(output, OutputColumnNames.StreetSuffix, 10)
            AddColumnToOutput(output, OutputColumnNames.SuiteType, 10)
            AddColumnToOutput(output, OutputColumnNames.SuiteNumber, 15)
            AddColumnToOutput(output, OutputColumnNames.BoxType, 10)
            AddColumnToOutput(output, OutputColumnNames.BoxTypeNumber, 10)
            AddColumnToOutput(output, OutputColumnNames.Box, 10)
            AddColumnToOutput(output, OutputColumnNames.BoxNumber, 10)
            AddColumnToOutput(output, OutputColumnNames.LeadingAddressData, 255)
            AddColumnToOutput(output, OutputColumnNames.TrailingAddressData, 255)
        End Sub

        ''' <summary>
        ''' Checks run in a fixed order and return at the first problem: licence, input column
        ''' validity, upstream versus selected column counts, input count, the source properties
        ''' required by the chosen mode, and finally the OutputColumns list; only when all pass does
        ''' the base check run.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            Licensing.CheckLicense("IsAddressParseTransformEnabled")
            If ComponentMetaData.AreInputColumnsValid = False Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If
            ' Every upstream column must be selected as an input column; if the upstream path
            ' gains or loses columns the counts differ and new metadata is requested.
            If ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.Count <> ComponentMetaData.InputCollection(0).InputColumnCollection.Count Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If
            If ComponentMetaData.InputCollection.Count <> 1 Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input source needs to be added.", "", 0, False)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If
            Dim columnsSource = ComponentMetaData.CustomPropertyCollection("ColumnsSource")
            If DoesPropertyHaveValue(columnsSource) = False Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The source of the input columns (single column or multiple columns) is missing.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            Else
                ' Single column mode needs only Address1Source; any other ColumnsSource value
                ' requires all five source properties, Address2Source included.
                If columnsSource.Value.ToString = "SingleColumn" Then
                    Dim allAddressData = ComponentMetaData.CustomPropertyCollection("Address1Source")
                    If DoesPropertyHaveValue(allAddressData) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains all address info is not defined. ", "", 0, False)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                Else
                    Dim address1 = ComponentMetaData.CustomPropertyCollection("Address1Source")
                    If DoesPropertyHaveValue(address1) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the address1 info is not defined. ", "", 0, False)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                    Dim address2 = ComponentMetaData.CustomPropertyCollection("Address2Source")
                    If DoesPropertyHaveValue(address2) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the address2 info is not defined. ", "", 0, False)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                    Dim city = ComponentMetaData.CustomPropertyCollection("City1Source")
                    If DoesPropertyHaveValue(city) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the city info is not defined. ", "", 0, False)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                    Dim state = ComponentMetaData.CustomPropertyCollection("State1Source")
                    If DoesPropertyHaveValue(state) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the state info is not defined. ", "", 0, False)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                    Dim postalCode = ComponentMetaData.CustomPropertyCollection("PostalCodeSource")
                    If DoesPropertyHaveValue(postalCode) = False Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The column which contains the postal code info is not defined. ", "", 0, False)
                        Return DTSValidationStatus.VS_ISBROKEN
                    End If
                End If
            End If
            ' OutputColumns is created with a value of Nothing, so this check fails until a
            ' serialized column list has been written into it.
            If ComponentMetaData.CustomPropertyCollection("OutputColumns").Value Is Nothing Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The output columns in the UI have not been defined. Please open the UI and click on the output tab.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If
            Return MyBase.Validate()
        End Function

        ''' <summary>
        ''' Inputs and outputs are fixed by ProvideComponentProperties; this override and the three
        ''' after it only raise an error and change nothing, and the two insert overrides return
        ''' Nothing.
        ''' </summary>
        Public Overrides Sub DeleteInput(inputID As Integer)
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove input.", "", 0, False)
        End Sub

        Public Overrides Sub DeleteOutput(outputID As Integer)
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove output.", "", 0, False)
        End Sub

        Public Overrides Function InsertInput(insertPlacement As DTSInsertPlacement, inputID As Integer) As IDTSInput100
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input cannot be added.", "", 0, False)
            Return Nothing
        End Function

        Public Overrides Function InsertOutput(insertPlacement As DTSInsertPlacement, outputID As Integer) As IDTSOutput100
            ComponentMetaData.FireError(0, ComponentMetaData.Name, "An output cannot be added.", "", 0, False)
            Return Nothing
        End Function

        ''' <summary>
        ''' Rebuilds metadata when the upstream path is attached, then counts DT_WSTR against
        ''' DT_BYTES input columns; other types, DT_STR included, count toward neither total. When
        ''' byte columns outnumber Unicode string columns, every parsed-output column becomes
        ''' DT_BYTES with its length kept. For example, two DT_BYTES inputs and one DT_WSTR input
        ''' turn the DT_STR 255 AddressLine1 column into DT_BYTES 255, while a tie leaves every
        ''' column as it was.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(inputID As Integer)
            Me.ReinitializeMetaData()
            Dim totalBinaryOutputs As Integer = 0
            Dim totalStringOutputs As Integer = 0
            For Each curColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                If curColumn.DataType = DataType.DT_WSTR Then
                    totalStringOutputs += 1
                ElseIf curColumn.DataType = DataType.DT_BYTES Then
                    totalBinaryOutputs += 1
                End If
            Next

            If totalBinaryOutputs > totalStringOutputs Then
                'Convert all non parsed columns to DT_BYTES
                For Each outColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                    outColumn.SetDataTypeProperties(DataType.DT_BYTES, outColumn.Length, outColumn.Precision, outColumn.Scale, 0)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Builds the component from nothing. Later code reaches the outputs by position (0 parsed,
        ''' 1 non-parsed, 2 error), so the order in which they are created here must stay as it is.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()

            'Need to remove everything first in case we are using the ResetComponent option off the UI.
            RemoveAllInputsOutputsAndCustomProperties()

            ' Dispositions let the input's ErrorRowDisposition choose between failing, redirecting
            ' and ignoring in ProcessInput's row error handler.
            ComponentMetaData.UsesDispositions = True
            '*** Initialize collections for component
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
            'create input
            Dim NewInput As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            NewInput.Name = "Address Data Input"

            'create output
            Dim NewParsedOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            NewParsedOutput.Name = "Parsed Address Output"
            ' A synchronous output keeps rows in the input buffer, and DirectRow chooses which
            ' output each row appears in; sharing exclusion group 1 with the non-parsed output
            ' means a row goes to only one of them.
            NewParsedOutput.SynchronousInputID = NewInput.ID
            NewParsedOutput.ExclusionGroup = 1


            NewParsedOutput.ErrorOrTruncationOperation = "Address1"
            NewParsedOutput.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim newNonParsedOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            newNonParsedOutput.Name = "Non-parsed Address Output"
            newNonParsedOutput.SynchronousInputID = NewInput.ID
            newNonParsedOutput.ExclusionGroup = 1

            ' The error output is the third output created, which is why the next line reaches it
            ' as OutputCollection(2).
            AddErrorOutput("Error Output", NewInput.ID, 1)

            ' ErrorDescription holds the exception message for rows redirected by the row error
            ' handler; PreExecute finds its buffer index by lineage ID.
            Dim errorMessageColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(2).OutputColumnCollection.New
            errorMessageColumn.Name = "ErrorDescription"
            errorMessageColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

            AddDefaultColumns(NewParsedOutput)

            CreateCustomProperties()

            ComponentMetaData.Name = "TF Address Parse Transform"
            ComponentMetaData.Description = "The address parse transform outputs standardized address data from that comes from your source."
            ComponentMetaData.ContactInfo = "Address Parse Transform;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.garbenix.example;support@garbenix.example"
            SetComponentVersion()
        End Sub

        ''' <summary>
        ''' The five source properties and ColumnsSource start empty, so Validate reports them until
        ''' they are set. OutputColumns starts as Nothing, NonParseableAction defaults to
        ''' redirecting to the non-parsed output, and OutputCase defaults to ProperCase, which
        ''' PreExecute maps to "Mixed". The TypeConverter on the two enum properties names the enum
        ''' type so the property grid can show its members.
        ''' </summary>
        Private Sub CreateCustomProperties()
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ColumnsSource", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Address1Source", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Address2Source", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "City1Source", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "State1Source", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "PostalCodeSource", String.Empty, "", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "IncludeOnlyHighQualityAddresses", String.Empty, False, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "OutputColumns", String.Empty, Nothing, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ReplaceNullText", String.Empty, True, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ReplaceNullText", String.Empty, True, "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "NonParseableAction", String.Empty, NonParsableBehaviorEnum.Redirect_errors_to_non_parsable_output, "", True).TypeConverter = GetType(NonParsableBehaviorEnum).AssemblyQualifiedName
            SharedMethods.CreateCustomProperty(ComponentMetaData, "OutputCase", String.Empty, AddressParseCaseOutput.ProperCase, "", True).TypeConverter = GetType(AddressParseCaseOutput).AssemblyQualifiedName
        End Sub

        ''' <summary>
        ''' Runs every upgrade step whose threshold is at or above the saved version, in ascending
        ''' order. Metadata saved at version 2, for example, runs the steps for 2, 3, 4 and 5, each
        ''' building on the one before. The saved version is then set to the latest value in every
        ''' case.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            Dim latestVersion As Integer = GetComponentVersion()

            ' Check the incoming version of the component to Not major tool version
            If ComponentMetaData.Version < latestVersion Then
                ' Metadata at version 1 or lower lacks ReplaceNullText, so it is created with a
                ' default of True.
                If ComponentMetaData.Version <= 1 Then
                    SharedMethods.CreateCustomProperty(ComponentMetaData, "ReplaceNullText", String.Empty, True, "", True)
                End If
                ' Adds ErrorDescription to the error output only when no column by that name
                ' exists there yet.
                If ComponentMetaData.Version <= 2 Then
                    ' Modify the new output columns to include the new ErrorDescription column
                    Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(2)

                    Dim errorColumnFound = False
                    For Each outputColumn As IDTSOutputColumn100 In errorOutput.OutputColumnCollection
                        If outputColumn.Name = "ErrorDescription" Then
                            errorColumnFound = True
                            Exit For
                        End If
                    Next

                    If errorColumnFound = False Then
                        Dim errorMessageColumn As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.New
                        errorMessageColumn.Name = "ErrorDescription"
                        errorMessageColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
                    End If
                End If
                ' Adds the street, suite and box part columns; AddColumnToOutput skips any part
                ' that is already present.
                If ComponentMetaData.Version <= 3 Then
                    Dim parsedOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.StreetNumber, 15)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.StreetPreDirection, 20)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.StreetName, 100)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.StreetPostDirection, 20)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.StreetSuffix, 10)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.SuiteType, 10)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.SuiteNumber, 15)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.BoxType, 10)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.BoxTypeNumber, 10)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.Box, 10)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.BoxNumber, 10)

                    ' The saved OutputColumns list must end up with one entry per parsed-output
                    ' column. Entries are matched to columns by output column name, and any
                    ' missing entry is built from that column's AddressDataColumn and Action
                    ' properties. When the property is unset, the list starts empty and every
                    ' column gets a new entry.
                    Dim newOutputs As List(Of OutputColumn)
                    Dim outputsProperty = ComponentMetaData.CustomPropertyCollection("OutputColumns")
                    If outputsProperty Is Nothing = False AndAlso outputsProperty.Value Is Nothing = False Then
                        newOutputs = SharedMethods.DeserializeListObject(Of OutputColumn)(outputsProperty.Value.ToString)
                    Else
                        newOutputs = New List(Of OutputColumn)
                    End If
                    'Go through all outputs and make sure there is an object for each one.
                    For Each outputCol As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                        Dim outputNotFound As Boolean = True
                        For Each newOutput In newOutputs
                            If outputCol.Name = newOutput.OutputColumnName Then
                                outputNotFound = False
                            End If
                        Next
                        If outputNotFound Then
                            Dim newOutputObject As New OutputColumn(outputCol.CustomPropertyCollection("AddressDataColumn").Value.ToString, CType(outputCol.CustomPropertyCollection("Action").Value.ToString, Enums.AddressOutputColumnAction), outputCol.Name, outputCol.Length, outputCol.CodePage, outputCol.DataType, outputCol.ID)
                            newOutputs.Add(newOutputObject)
                        End If
                    Next


                    ' Writes the merged list back as a serialized string, the same form that
                    ' DeserializeListObject reads.
                    ComponentMetaData.CustomPropertyCollection("OutputColumns").Value = SharedMethods.SerializeListObject(Of OutputColumn)(newOutputs)
                End If

                'Version 5
                If ComponentMetaData.Version <= 4 Then
                    'Need to add new column and flip  to replace on input in the collection
                    Dim outputsProperty = ComponentMetaData.CustomPropertyCollection("OutputColumns")
                    ' Each saved entry with action Replace_Column gives the input column named by
                    ' its OutputColumnName an AddressDataColumn property naming the address part
                    ' it receives; ConvertOutputColumnsToOutputObjects later finds replaced
                    ' columns through that property.
                    If outputsProperty Is Nothing = False AndAlso outputsProperty.Value Is Nothing = False Then
                        Dim output_Cols As List(Of OutputColumn) = SharedMethods.DeserializeListObject(Of OutputColumn)(outputsProperty.Value.ToString)
                        For Each outputCol In output_Cols
                            If outputCol.Action = AddressOutputColumnAction.Replace_Column Then
                                SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.InputCollection(0).InputColumnCollection(outputCol.OutputColumnName).CustomPropertyCollection, "AddressDataColumn", "The address column being replaced", outputCol.AddressColumnName, "", True, False)
                            End If
                        Next
                    End If
                End If

                ' Metadata at version 5 or lower gets the leading and trailing address data
                ' columns.
                If ComponentMetaData.Version <= 5 Then
                    'Add two new columns to the output if they DNE
                    Dim parsedOutput As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.LeadingAddressData, 255)
                    AddColumnToOutput(parsedOutput, OutputColumnNames.TrailingAddressData, 255)
                End If
            End If

            ' Update the version of the component
            ComponentMetaData.Version = latestVersion
        End Sub

        ''' <summary>
        ''' Builds the runtime mapping from the live metadata, not from the saved OutputColumns
        ''' property. Input columns that carry AddressDataColumn become Replace_Column entries, and
        ''' every parsed-output column becomes an Add_New_Column entry. Input columns are added
        ''' first, so if the same address part appears on both an input column and an output column,
        ''' List.Find in AddColumnToOutputBufferIndexes returns the input column.
        ''' </summary>
        Private Function ConvertOutputColumnsToOutputObjects() As List(Of OutputColumn)
            Dim newOutputColumns As New List(Of OutputColumn)

            'Add all input columns that represent existing descriptions
            For Each inputCol As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim addressDataColumn = SharedMethods.GetCustomPropertyInCollection(inputCol.CustomPropertyCollection, "AddressDataColumn")
                If addressDataColumn Is Nothing = False Then
                    Dim newOutputColumn As New OutputColumn(inputCol.CustomPropertyCollection("AddressDataColumn").Value.ToString, AddressOutputColumnAction.Replace_Column, inputCol.Name, inputCol.Length, inputCol.CodePage, inputCol.DataType, inputCol.ID)
                    newOutputColumns.Add(newOutputColumn)
                End If
            Next

            'Add all output columns that represent new descriptions.
            For Each outputCol As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                ' Unlike the input loop, output columns are not filtered, so each one is expected
                ' to carry the AddressDataColumn property that AddColumnToOutput sets.
                Dim newOutputColumn As New OutputColumn(outputCol.CustomPropertyCollection("AddressDataColumn").Value.ToString, AddressOutputColumnAction.Add_New_Column, outputCol.Name, outputCol.Length, outputCol.CodePage, outputCol.DataType, outputCol.ID)
                newOutputColumns.Add(newOutputColumn)
            Next

            Return newOutputColumns
        End Function

        ''' <summary>
        ''' Runs once before any rows arrive and fills every field that ProcessInput reads: the
        ''' debug flag, the error column index, the parser setup and case, the mode and quality
        ''' settings, both index dictionaries, the output IDs and the first input column's buffer
        ''' index. A mapped column that cannot be found throws here, before any row is processed.
        ''' </summary>
        Public Overrides Sub PreExecute()
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                mDebugMode = True
            End If
            'Errors
            Try
                ' ErrorDescription lives on the error output but, because that output is
                ' synchronous, it shares the input's buffer; the empty Catch leaves the index at
                ' -1 if the column cannot be found.
                mErrorDescriptionIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.OutputCollection(2).OutputColumnCollection("ErrorDescription").LineageID)
            Catch

            End Try

            mAddressParser = New NetAddress.NetAddress()
            mAddressParser.Static_Key_Name = "YOUR_NETADDRESS_LICENSE_NAME"
            mAddressParser.Static_Key = "YOUR_NETADDRESS_STATIC_KEY"

            ' Only a starting value: ProcessInput sets this flag again for each row, and the
            ' multi-column branch turns it off.
            mAddressParser.Address_CSZ_Combined = True
            ' The reference file path comes from the local machine registry; Registry.GetValue
            ' returns the supplied default "NetAddress.ref" when the key exists but the value does
            ' not.
            mAddressParser.Reference_File_Path = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "AddressRefFile", "NetAddress.ref").ToString()

            If mDebugMode Then
                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Net Address Location", Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "AddressRefFile", "NetAddress.ref").ToString(), "", 0, False)
            End If

            ' Maps the enum to the parser's case names, so ProperCase becomes "Mixed"; a value
            ' outside the three cases leaves the field at its initial "Mixed".
            Dim addressOutputCase = CType(ComponentMetaData.CustomPropertyCollection("OutputCase").Value, AddressParseCaseOutput)
            Select Case addressOutputCase
                Case AddressParseCaseOutput.None
                    mOutputCase = "None"
                Case AddressParseCaseOutput.ProperCase
                    mOutputCase = "Mixed"
                Case AddressParseCaseOutput.UpperCase
                    mOutputCase = "Upper"

            End Select
            Dim columnsSource = ComponentMetaData.CustomPropertyCollection("ColumnsSource")
            mIsSingleColumnInput = (columnsSource.Value.ToString = "SingleColumn")

            Dim newOutputs As List(Of OutputColumn) = ConvertOutputColumnsToOutputObjects()
            mInputBufferIndexes = New Dictionary(Of String, Integer)
            mIncludeOnlyHighQuality = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("IncludeOnlyHighQualityAddresses").Value)
            mReplaceNullText = Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("ReplaceNullText").Value)
            mHappenToNonParseable = CType(ComponentMetaData.CustomPropertyCollection("NonParseableAction").Value, NonParsableBehaviorEnum)

            ' In single column mode only Address1 is resolved, so the multi-column keys are never
            ' added to the dictionary and must not be read on that path.
            If mIsSingleColumnInput = True Then
                If mDebugMode Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", "Using single column mapping", "", 0, False)
                End If
                AddEntryToInputBufferIndex("Address1", "Address1Source")
            Else
                If mDebugMode Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", "Using multiple column mapping", "", 0, False)
                End If
                AddEntryToInputBufferIndex("Address1", "Address1Source")
                AddEntryToInputBufferIndex("Address2", "Address2Source")
                AddEntryToInputBufferIndex("City", "City1Source")
                AddEntryToInputBufferIndex("State", "State1Source")
                AddEntryToInputBufferIndex("PostalCode", "PostalCodeSource")

                ' Decides whether all five sources point at one column. Any index that differs
                ' from Address1 sets the flag to False and ends the loop, so the result does not
                ' depend on key order. For example, all five at index 3 gives True, while
                ' PostalCode unmapped at -1 gives False.
                If mInputBufferIndexes.Count > 0 Then
                    Dim address1ColumnIndex As Integer = mInputBufferIndexes("Address1")
                    For Each bufferIndex In mInputBufferIndexes.Keys
                        If address1ColumnIndex <> mInputBufferIndexes(bufferIndex) Then
                            mIsAllAddressDataComingFromSingleColumn = False
                            Exit For
                        Else
                            mIsAllAddressDataComingFromSingleColumn = True
                        End If
                    Next
                End If

            End If

            ' Every address part gets an entry, -1 when it is unmapped, so
            ' TryToOutputDataToBufferColumn can index by part name without a missing key.
            mOutputBufferIndexes = New Dictionary(Of String, Integer)

            AddColumnToOutputBufferIndexes(OutputColumnNames.AddressLine1, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.AddressLine2, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.City, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.Country, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.PostalCode, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.Quality, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.State, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.CSZQuality, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.StreetNumber, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.StreetPreDirection, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.StreetName, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.StreetSuffix, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.StreetPostDirection, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.SuiteType, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.SuiteNumber, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.BoxType, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.BoxTypeNumber, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.Box, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.BoxNumber, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.LeadingAddressData, newOutputs)
            AddColumnToOutputBufferIndexes(OutputColumnNames.TrailingAddressData, newOutputs)
            ' The IDs are taken by position, which matches the creation order in
            ' ProvideComponentProperties.
            mParsedOutputID = ComponentMetaData.OutputCollection(0).ID
            mNonParsedOutputID = ComponentMetaData.OutputCollection(1).ID
            mErrorOutputID = ComponentMetaData.OutputCollection(2).ID
            ' Buffer index of the first input column, passed to DirectErrorRow as the column
            ' reported for error rows.
            _firstInputID = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.InputCollection(0).InputColumnCollection(0).LineageID)
        End Sub

        ''' <summary>
        ''' Resolves one address part to a buffer index. A part written to a new output column is
        ''' looked up in the parsed output by column name; a part that replaces an input column is
        ''' looked up among the input columns, and a failure there becomes a message that points the
        ''' user to the mapping in the UI. The dictionary key is the entry's AddressColumnName,
        ''' which equals columnName because Find matched on it; calling this twice for the same part
        ''' would fail on Dictionary.Add.
        ''' </summary>
        Private Sub AddColumnToOutputBufferIndexes(columnName As String, outputColumns As List(Of OutputColumn))
            mCurrentOutputColumnName = columnName
            ' List.Find calls FindOutputColumnByName with each entry and returns the first entry
            ' whose AddressColumnName equals mCurrentOutputColumnName, or Nothing when none does.
            Dim currentOutputColumn As OutputColumn = outputColumns.Find(AddressOf FindOutputColumnByName)
            If currentOutputColumn Is Nothing Then
                'Doesn't exist in output columns so add it to the index as empty
                mOutputBufferIndexes.Add(columnName, -1)
            Else
                If currentOutputColumn.Action = AddressOutputColumnAction.Add_New_Column Then
                    Dim newOutputColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection(currentOutputColumn.OutputColumnName)
                    ' Columns of a synchronous output live in the input's buffer, so the index is
                    ' looked up in InputCollection(0).Buffer.
                    mOutputBufferIndexes.Add(currentOutputColumn.AddressColumnName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, newOutputColumn.LineageID))
                Else
                    Try
                        Dim newOutputColumn As IDTSInputColumn100 = ComponentMetaData.InputCollection(0).InputColumnCollection(currentOutputColumn.OutputColumnName)
                        mOutputBufferIndexes.Add(currentOutputColumn.AddressColumnName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, newOutputColumn.LineageID))
                    Catch ex As Exception
                        Throw New Exception(String.Format("Could not find the column '{0}' that is mapped to the '{1}' address data column. Please open the Address Parse UI, click the Parsed output tab and verify the '{1}' address data column is mapped correctly", currentOutputColumn.OutputColumnName, columnName))
                    End Try
                End If
                If mDebugMode Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", String.Format("Output buffer index for {0} is {1}", currentOutputColumn.AddressColumnName, mOutputBufferIndexes(currentOutputColumn.AddressColumnName)), "", 0, False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Predicate for List.Find; a Predicate(Of T) receives only the list item, so the search
        ''' key comes from a field. The comparison is case-sensitive.
        ''' </summary>
        Private Function FindOutputColumnByName(outputColumn As OutputColumn) As Boolean
            If outputColumn.AddressColumnName = mCurrentOutputColumnName Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Stores the buffer index of the source column named by a custom property under keyName,
        ''' or -1 when the property is empty. Any failure, such as a name that is not among the
        ''' selected input columns, is rethrown as a message naming the property.
        ''' </summary>
        Private Sub AddEntryToInputBufferIndex(keyName As String, propertyName As String)
            Try
                Dim customProperty = ComponentMetaData.CustomPropertyCollection(propertyName)
                If DoesPropertyHaveValue(customProperty) Then
                    Dim inputColumn As IDTSInputColumn100 = ComponentMetaData.InputCollection(0).InputColumnCollection(customProperty.Value)
                    mInputBufferIndexes.Add(keyName, BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, inputColumn.LineageID))
                Else
                    mInputBufferIndexes.Add(keyName, -1)
                End If
                If mDebugMode Then
                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - PreExecute", String.Format("Input buffer index for {0} is {1}", keyName, mInputBufferIndexes(keyName)), "", 0, False)
                End If
            Catch ex As Exception
                Throw New Exception("Could not find column " & propertyName & " from the source columns.")
            End Try
        End Sub

        ''' <summary>
        ''' For each row this builds the parser input according to the mode, parses, rates quality,
        ''' and then either writes the parsed parts into the row and directs it to the parsed
        ''' output, directs it to the non-parsed or error output, or leaves it undirected. An
        ''' exception inside a row goes to the input's ErrorRowDisposition; anything that escapes
        ''' that handler ends processing through the outer catch.
        ''' </summary>
        Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)

            Try

                Do While buffer.NextRow
                    Dim isHighQuality As Boolean
                    Dim currentRow As DirectRowsEnum

                    Try

                        'Need to update the output case each time to make sure it matches what the UI was set too.
                        mAddressParser.Output_Case = mOutputCase

                        If mIsSingleColumnInput Then

                            ' When this value is Nothing the row is left before parsing and is not
                            ' directed to any output.
                            Dim data As Object = buffer(mInputBufferIndexes("Address1"))
                            If data Is Nothing Then
                                Continue Do
                            End If
                            If mDebugMode Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - AddressData", data.ToString, "", 0, False)
                            End If
                            Dim addressOut As String = data.ToString
                            mAddressParser.Address_In = ReplaceBadCharactersAndNullText(addressOut)
                            mAddressParser.Address_CSZ_Combined = True
                            ' Only this branch sets the delimiter to "CityState"; the combined
                            ' multi-column branch below does not set it.
                            mAddressParser.Address_CSZ_Delimiter = "CityState"
                            mAddressParser.Parse()

                            ' A non-empty Return_Code means the parser itself failed, for example
                            ' "R35"; the throw goes to the row error handler with text from
                            ' FindErrorTextForReturnValue.
                            If String.IsNullOrEmpty(mAddressParser.Return_Code) = False Then
                                Throw New Exception(String.Format("An error occurred while trying to parse the address. The return value was {0} which means {1}. Please report this error to GarbeNix.", mAddressParser.Return_Code, FindErrorTextForReturnValue(mAddressParser.Return_Code)))
                            End If

                        ElseIf mIsAllAddressDataComingFromSingleColumn Then
                            ' GetDataFromBuffer returns an empty string for a null value or an
                            ' index of -1, so this branch always has a string to parse.
                            Dim allData As Object = GetDataFromBuffer(buffer, mInputBufferIndexes("Address1"))
                            Dim allAddressData As String
                            If allData Is Nothing Then
                                allAddressData = String.Empty
                            Else
                                allAddressData = allData.ToString
                            End If
                            If mDebugMode Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - AddressData", allAddressData, "", 0, False)
                            End If
                            mAddressParser.Address_In = ReplaceBadCharactersAndNullText(allAddressData)
                            mAddressParser.Address_CSZ_Combined = True
                            mAddressParser.Parse()

                            If String.IsNullOrEmpty(mAddressParser.Return_Code) = False Then
                                Throw New Exception(String.Format("An error occurred while trying to parse the address. The return value was {0} which means {1}. Please report this error to GarbeNix.", mAddressParser.Return_Code, FindErrorTextForReturnValue(mAddressParser.Return_Code)))
                            End If

                        Else

                            ' Street text and city/state/zip text are built separately and parsed
                            ' with Address_CSZ_Combined off; a column shared by several parts is
                            ' read only once, so its text is not repeated.
                            Dim streetAddress As String = String.Empty

                            ' Address1 and Address2 are joined with a space unless both map to one
                            ' column. For example "12 Main St" and "Apt 4" give "12 Main St Apt
                            ' 4", while an unmapped Address2 (index -1) adds an empty string and
                            ' leaves a trailing space.
                            If mInputBufferIndexes("Address1") = mInputBufferIndexes("Address2") Then
                                streetAddress = GetDataFromBuffer(buffer, mInputBufferIndexes("Address1")).ToString
                            Else
                                streetAddress = GetDataFromBuffer(buffer, mInputBufferIndexes("Address1")).ToString & " " & GetDataFromBuffer(buffer, mInputBufferIndexes("Address2")).ToString
                            End If
                            Dim cityStatePostal As String = String.Empty
                            ' Joins city, state and postal code with spaces, skipping a part whose
                            ' column was already read. City=5, State=5, PostalCode=6 gives the
                            ' city text, a space and then the postal code, because State repeats
                            ' City. City=5, State=6, PostalCode=5 gives city and state followed by
                            ' a trailing space, because PostalCode repeats City.
                            If mInputBufferIndexes("City") = mInputBufferIndexes("State") AndAlso mInputBufferIndexes("City") = mInputBufferIndexes("PostalCode") Then
                                cityStatePostal = GetDataFromBuffer(buffer, mInputBufferIndexes("City")).ToString
                            Else
                                cityStatePostal = GetDataFromBuffer(buffer, mInputBufferIndexes("City")).ToString + " "
                                If mInputBufferIndexes("City") <> mInputBufferIndexes("State") Then
                                    cityStatePostal &= GetDataFromBuffer(buffer, mInputBufferIndexes("State")).ToString + " "
                                End If
                                If mInputBufferIndexes("State") <> mInputBufferIndexes("PostalCode") AndAlso mInputBufferIndexes("City") <> mInputBufferIndexes("PostalCode") Then
                                    Dim postalCode As String = GetDataFromBuffer(buffer, mInputBufferIndexes("PostalCode")).ToString
                                    cityStatePostal &= postalCode
                                End If
                            End If

                            If mDebugMode Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - AddressData", streetAddress, "", 0, False)
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - CityStatePostalData", cityStatePostal, "", 0, False)
                            End If
                            mAddressParser.Address_In = ReplaceBadCharactersAndNullText(streetAddress)
                            mAddressParser.CSZ_In = ReplaceBadCharactersAndNullText(cityStatePostal)
                            mAddressParser.Address_CSZ_Combined = False
                            mAddressParser.Parse()

                            If String.IsNullOrEmpty(mAddressParser.Return_Code) = False Then
                                Throw New Exception(String.Format("An error occurred while trying to parse the address. The return value was {0} which means {1}. Please report this error to GarbeNix.", mAddressParser.Return_Code, FindErrorTextForReturnValue(mAddressParser.Return_Code)))
                            End If

                        End If

                        ' Both parts must be High or Medium; for example Address_Quality "High"
                        ' with CSZ_Quality "Low" is not high quality.
                        isHighQuality = ((mAddressParser.Address_Quality = "High" Or mAddressParser.Address_Quality = "Medium") AndAlso (mAddressParser.CSZ_Quality = "High" Or mAddressParser.CSZ_Quality = "Medium"))

                        currentRow = DirectRowsEnum.Output

                        ' With IncludeOnlyHighQuality off, every parsed row goes to the parsed
                        ' output. With it on, a low-quality row is skipped for Ignore_failure,
                        ' sent to the non-parsed or error output for the two redirect actions, or
                        ' thrown for Fail_component. That throw lands in the catch below, so it
                        ' follows the input's ErrorRowDisposition rather than failing the
                        ' component directly.
                        If mIncludeOnlyHighQuality = False OrElse (isHighQuality AndAlso mIncludeOnlyHighQuality = True) Then
                            currentRow = DirectRowsEnum.Output
                        Else
                            If mIncludeOnlyHighQuality AndAlso isHighQuality = False AndAlso mHappenToNonParseable = NonParsableBehaviorEnum.Ignore_failure Then
                                ' Continue Do leaves this row undirected, so it appears in no
                                ' output.
                                Continue Do
                            ElseIf mIncludeOnlyHighQuality AndAlso isHighQuality = False AndAlso mHappenToNonParseable = NonParsableBehaviorEnum.Redirect_errors_to_non_parsable_output Then
                                currentRow = DirectRowsEnum.NonParseOutput
                            ElseIf mIncludeOnlyHighQuality AndAlso isHighQuality = False AndAlso mHappenToNonParseable = NonParsableBehaviorEnum.Redirect_errors_to_error_output Then
                                currentRow = DirectRowsEnum.ErrorOutput
                            ElseIf mIncludeOnlyHighQuality AndAlso isHighQuality = False AndAlso mHappenToNonParseable = NonParsableBehaviorEnum.Fail_component Then
                                Throw New Exception(String.Format("Could not parse address '{0}' and the setting for non-parseable addresses was set to Fail Component.", mAddressParser.Address_Out))
                            End If
                        End If

                        If currentRow = DirectRowsEnum.Output Then
                            If mDebugMode Then
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Address", mAddressParser.Address_Out_Street, "", 0, False)
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Suite", mAddressParser.Address_Out_Suite, "", 0, False)
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed City", mAddressParser.City, "", 0, False)
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed State", mAddressParser.State, "", 0, False)
                                If mAddressParser.Zip4 IsNot Nothing Then
                                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Zip", mAddressParser.Zip & IIf(mAddressParser.Zip4.Length > 0, "-" & mAddressParser.Zip4, "").ToString, "", 0, False)
                                Else
                                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Zip", mAddressParser.Zip, "", 0, False)
                                End If
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Country", mAddressParser.Country, "", 0, False)
                                ComponentMetaData.FireInformation(0, ComponentMetaData.Name & " - Parsed Quality", mAddressParser.Address_Quality, "", 0, False)
                            End If


                            ' Only the parsed path writes address parts, so rows sent to the
                            ' non-parsed or error output keep their input values; parts with index
                            ' -1 are skipped.
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.AddressLine1, mAddressParser.Address_Out_Street)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.AddressLine2, mAddressParser.Address_Out_Suite)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.City, mAddressParser.City)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.State, mAddressParser.State)
                            ' Zip is joined to Zip4 with a hyphen only when Zip4 is non-empty:
                            ' "12345" and "6789" give "12345-6789", while an empty or Nothing Zip4
                            ' leaves "12345".
                            If mAddressParser.Zip4 IsNot Nothing Then
                                TryToOutputDataToBufferColumn(buffer, OutputColumnNames.PostalCode, mAddressParser.Zip & IIf(mAddressParser.Zip4.Length > 0, "-" & mAddressParser.Zip4, "").ToString)
                            Else
                                TryToOutputDataToBufferColumn(buffer, OutputColumnNames.PostalCode, mAddressParser.Zip)
                            End If
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.Country, mAddressParser.Country)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.Quality, mAddressParser.Address_Quality)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.CSZQuality, mAddressParser.CSZ_Quality)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.StreetNumber, mAddressParser.Street_Number)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.StreetName, mAddressParser.Street_Name)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.StreetSuffix, mAddressParser.Street_Suffix)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.StreetPreDirection, mAddressParser.Street_Pre_Dir)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.StreetPostDirection, mAddressParser.Street_Post_Dir)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.SuiteType, mAddressParser.Suite_Type)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.SuiteNumber, mAddressParser.Suite_Number)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.BoxType, mAddressParser.Box_Type)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.BoxTypeNumber, mAddressParser.Box_Type_Number)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.Box, mAddressParser.Box)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.BoxNumber, mAddressParser.Box_Number)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.LeadingAddressData, mAddressParser.Address_Leading_Data)
                            TryToOutputDataToBufferColumn(buffer, OutputColumnNames.TrailingAddressData, mAddressParser.Address_Trailing_Data)

                            buffer.DirectRow(mParsedOutputID)
                        ElseIf currentRow = DirectRowsEnum.NonParseOutput Then
                            buffer.DirectRow(mNonParsedOutputID)
                        ElseIf currentRow = DirectRowsEnum.ErrorOutput Then
                            ' No ErrorDescription text is written on this path, unlike rows
                            ' redirected by the catch below.
                            buffer.DirectErrorRow(mErrorOutputID, -1, _firstInputID)
                        End If

                    Catch ex As Exception
                        ' RD_FailComponent raises two errors through ErrorSupport, carrying the
                        ' full exception text in debug mode and only the message otherwise, then
                        ' throws; the outer catch wraps that exception again.
                        Select Case ComponentMetaData.InputCollection(0).ErrorRowDisposition
                            Case DTSRowDisposition.RD_FailComponent
                                If mDebugMode Then
                                    ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.ToString)
                                    ErrorSupport.FireErrorWithArgs(-1071607559, False, ComponentMetaData.IdentificationString)
                                Else
                                    ErrorSupport.FireErrorWithArgs(-1073548540, False, ex.Message)
                                    ErrorSupport.FireErrorWithArgs(-1071607559, False, ComponentMetaData.IdentificationString)
                                End If
                                Throw New PipelineComponentHResultException(-1071607559)

                            Case DTSRowDisposition.RD_RedirectRow
                                ' The message is written only when PreExecute found the
                                ' ErrorDescription column; the row then goes to the error output
                                ' either way.
                                If mErrorDescriptionIndex > -1 Then
                                    buffer(mErrorDescriptionIndex) = ex.Message
                                End If
                                buffer.DirectErrorRow(mErrorOutputID, -1, _firstInputID)

                            ' An ignored row is not directed anywhere, so it appears in no output.
                            Case DTSRowDisposition.RD_IgnoreFailure
                                If mDebugMode Then
                                    ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "An error was ignored:" & ex.Message, "", 0, False)
                                End If
                        End Select
                    End Try
                    'Return to empty
                    mAddressParser.Clear()

                Loop
            Catch ex As Exception
                ' Any exception that escapes a row ends the whole buffer; debug mode adds the
                ' stack trace to the message.
                If mDebugMode Then
                    Throw New Exception("ProcessInput failed: " & ex.ToString)
                Else
                    Throw New Exception("ProcessInput failed: " & ex.Message)
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Writes one parsed part when that part has a buffer column. A missing key or a failed
        ''' assignment, such as a value too long for the column, is rethrown with the column name
        ''' and value, so it reaches the row error handler in ProcessInput.
        ''' </summary>
        Private Sub TryToOutputDataToBufferColumn(buffer As PipelineBuffer, bufferColumn As String, data As String)
            Try
                If mOutputBufferIndexes(bufferColumn) >= 0 Then
                    buffer(mOutputBufferIndexes(bufferColumn)) = data
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Could not set buffer data for column '{0}' using value '{1}'. The error was '{2}'", bufferColumn, data, ex.Message))
            End Try
        End Sub

        ''' <summary>
        ''' Buffer index of the first input column, set at the end of PreExecute and passed to
        ''' DirectErrorRow for every error row.
        ''' </summary>
        Dim _firstInputID As Integer
        ''' <summary>
        ''' Encoding to ISO-8859-1 and decoding the bytes as ASCII turns every non-ASCII character
        ''' into "?". Characters outside Latin-1 are replaced when encoded, and accented Latin-1
        ''' bytes above 127 are replaced when decoded, so "Café" becomes "Caf?". When
        ''' ReplaceNullText is on, "null" is then removed in any letter case as a whole word, so
        ''' longer words that contain those four letters stay as they are.
        ''' </summary>
        Private Function ReplaceBadCharactersAndNullText(value As String) As String
            Dim encoder As System.Text.Encoding
            encoder = System.Text.Encoding.GetEncoding("iso-8859-1")
            ' The "null" removal runs after this conversion and leaves the surrounding spaces, so
            ' "12 null St" becomes "12  St" with two spaces.
            Dim newValue As String = System.Text.Encoding.ASCII.GetString(encoder.GetBytes(value))
            If mReplaceNullText Then
                newValue = System.Text.RegularExpressions.Regex.Replace(newValue, "\bnull\b", String.Empty, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If
            Return newValue
        End Function

        ''' <summary>
        ''' Returns the column value, or an empty string for an unmapped part (index -1) or a
        ''' Nothing value, so callers can call ToString without a null check.
        ''' </summary>
        Private Function GetDataFromBuffer(theBuffer As PipelineBuffer, bufferIndex As Integer) As Object
            If bufferIndex >= 0 Then
                If theBuffer(bufferIndex) Is Nothing Then
                    Return String.Empty
                Else
                    Return theBuffer(bufferIndex)
                End If
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Turns a parser return code into readable text for the row error message. The code is
        ''' upper-cased first, so the match ignores case, and any code not listed is reported as an
        ''' evaluation licence error.
        ''' </summary>
        Private Function FindErrorTextForReturnValue(parseReturn As String) As Object
            Select Case parseReturn.ToUpper
                Case "R35"
                    Return "Reference file was not found. This is typically located in C:\program files (x86)\GarbeNix\Task Factory\NetAddress.ref."
                Case "T00"
                    Return "Suffix table limit reached (1024)"
                Case "T01"
                    Return "Suite type table limit reached (256)"
                Case "T02"
                    Return "Filter table limit reached (128)"
                Case "T03"
                    Return "City / State table limit reached (256)"
                Case "L00"
                    Return "Evaluation period expired"
                Case "L01"
                    Return "Static key validation failed"
                Case Else
                    Return "Evaluation license error"
            End Select
        End Function
    End Class
End Namespace
