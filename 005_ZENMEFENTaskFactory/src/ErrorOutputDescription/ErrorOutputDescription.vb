' Turns the error output rows of upstream SSIS data flow components into readable error rows for
' an asynchronous transform (SynchronousInputID = 0). At design time, ProvideComponentProperties
' creates the custom properties and fixed output columns. Each attached path adds its upstream
' columns to _virtualInputColumns and appends a spare dangling input, and Validate and
' ReinitializeMetaData keep that list in step with upstream changes. At run time, PreExecute reads
' the flags, parses "Input Lineage ID" into _ciColumnInfo and resolves every buffer index, and
' PrimeOutput captures the output buffer. ProcessInput then writes one output row per input row
' and ends the rowset once every attached input is exhausted.
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Dts
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports System.Text
Imports System.Collections.Generic
Imports ZENMEFEN.TaskFactory.Sharepoint


Namespace ErrorOutputDescription

    ''' <summary>
    ''' Error Output Look up component generates a human readable description
    ''' for a row that has an error.
    ''' </summary>
    <DtsPipelineComponent( _
     DisplayName:="TF Error Output Description", _
     CurrentVersion:=2, _
     IconResource:="ZENMEFEN.TaskFactory.ErrorOutput.ico", _
     UITypeName:="ZENMEFEN.TaskFactory.ErrorOutputDescription.UI.ErrorOutputDescriptionUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
     ComponentType:=ComponentType.Transform)> _
    Public Class ErrorOutputDescription
        Inherits BasePipelineComponent


#Region " Class variables "

        ''' <summary>
        ''' Lookup table parsed from the "Input Lineage ID" property in SetupColumnInfo, used to
        ''' turn the lineage ID found in an ErrorColumn value into a column name, type and length.
        ''' </summary>
        Private _ciColumnInfo() As ColumnInfo
        ''' <summary>
        ''' Tracked upstream columns, each keeping its input ID, input and output lineage IDs and
        ''' the buffer indexes found in PreExecute; Validate creates it from the metadata when it is
        ''' Nothing.
        ''' </summary>
        Private _virtualInputColumns As VirtualInputColumns

        'Buffer Indexes
        Dim _errorCodeIndexes() As Integer
        ''' <summary>
        ''' Both per-input arrays are indexed by the input's position in InputCollection, not by its
        ''' ID, and hold -1 when that input has no ErrorCode or ErrorColumn column.
        ''' </summary>
        Dim _errorColumnIndexes() As Integer
        ''' <summary>
        ''' Output buffer indexes of the fixed EOD_ columns; SetupColumnIndexes resets each to -1 so
        ''' a column missing from the output turns its value off instead of pointing at a wrong
        ''' slot.
        ''' </summary>
        Dim _errorCodeIndex As Integer
        Dim _errorColumnIndex As Integer
        Dim _errorDescriptionIndex As Integer
        Dim _componentNameIndex As Integer
        Dim _columnNameIndex As Integer
        Dim _columnTypeIndex As Integer
        Dim _columnLengthIndex As Integer

        'Data
        Dim _outputBuffer As PipelineBuffer
        ''' <summary>
        ''' Number of attached inputs still sending rows; when it reaches zero, ProcessInput closes
        ''' the output rowset.
        ''' </summary>
        Dim _nbActiveInput As Integer
        ''' <summary>
        ''' Counts the output rows added during the run; PostExecute reports it.
        ''' </summary>
        Dim _nbGeneratedRows As Integer

        'Config
        Private Property AddErrorCode() As Boolean
        ''' <summary>
        ''' These flags mirror the "Add ..." custom properties and are read once in PreExecute, so
        ''' changes made during execution are not seen.
        ''' </summary>
        Private Property AddErrorColumn() As Boolean
        Private Property AddErrorDescription() As Boolean
        Private Property AddComponentName() As Boolean
        Private Property AddColumnName() As Boolean
        Private Property AddColumnType() As Boolean
        Private Property AddColumnLength() As Boolean

#End Region


#Region " Pipeline Methods "
        ''' <summary>
        ''' Sets up a new component with one input and one asynchronous output, then its properties,
        ''' fixed columns and version, in that order.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            ' The first input is marked not dangling here, although OnInputPathAttached marks
            ' later inputs dangling until a path reaches them.
            ComponentMetaData.InputCollection(0).Name = "Error Input 0"
            ComponentMetaData.InputCollection(0).Dangling = False

            ComponentMetaData.OutputCollection(0).Name = "Error Description Output"
            ' A SynchronousInputID of 0 makes the output asynchronous, so rows are added to the
            ' captured output buffer in PrimeOutput rather than passed through.
            ComponentMetaData.OutputCollection(0).SynchronousInputID = 0

            CreateCustomProperties()
            CreateInitialOutputColumns()
            SetComponentVersion()
        End Sub

        ''' <summary>
        ''' Create initials columns, The output contains one row per error rows and per error column in error row.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CreateInitialOutputColumns()
            ' Creates the five fixed columns: two DT_I4 integers and three ANSI strings in code
            ' page 1252, with 500 characters for the description and 100 for the names.
            ' SetupColumnIndexes finds these columns again by name, so renaming one here disables
            ' its value at run time.
            Dim outputColumn As IDTSOutputColumn100
            outputColumn = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColumn.Name = "EOD_ErrorCode"
            outputColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)

            outputColumn = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColumn.Name = "EOD_ErrorColumn"
            outputColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)

            outputColumn = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColumn.Name = "EOD_ErrorDescription"
            outputColumn.SetDataTypeProperties(DataType.DT_STR, 500, 0, 0, 1252)

            outputColumn = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColumn.Name = "EOD_ComponentName"
            outputColumn.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)

            outputColumn = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColumn.Name = "EOD_ColumnName"
            outputColumn.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)
        End Sub


        Private Sub CreateCustomProperties()
            ' "Show warning" starts as True and only Validate writes it, setting it to True again;
            ' while it is True, Validate reports the component as broken.
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Show warning", String.Empty, True, "", True).Value = True

            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Error Code", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Error Column", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Error Description", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Component Name", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Column Name", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Column Type", String.Empty, False, "", True).Value = False
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Column Length", String.Empty, False, "", True).Value = False

            'Hidden custom properties
            With SharedMethods.CreateCustomProperty(ComponentMetaData, "Input Lineage ID", String.Empty, False, "", True)
                ' ContainsID tells the runtime the value holds lineage IDs; each entry is stored
                ' as "#lineageId:name:type:length;" and SetupColumnInfo strips the '#'.
                .ContainsID = True
                .Value = String.Empty
            End With
        End Sub

        ''' <summary>
        ''' Upgrades the stored metadata one step at a time. Because Version is only written at the
        ''' end, a version 1 package runs both the reformatting block and the version 2 block, in
        ''' that order.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim thisCompVersion As Integer = GetComponentVersion()

            If (ComponentMetaData.Version < thisCompVersion) Then
                ' Version 1 stored the ID fields without the '#' marker that goes with ContainsID
                ' = True; this block adds it to each ID field.
                If ComponentMetaData.Version <= 1 Then
                    ComponentMetaData.CustomPropertyCollection("Input Lineage ID").ContainsID = True
                    ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").ContainsID = True

                    'Reformat Input Lineage ID
                    Dim allColumnsInfo As String = ComponentMetaData.CustomPropertyCollection("Input Lineage ID").Value.ToString()
                    ' Each entry "12:Amount:DT_I4:4;" becomes "#12:Amount:DT_I4:4;". Empty pieces,
                    ' such as the one after the last ';', are skipped, and any non-empty piece
                    ' must have at least four ':' fields.
                    Dim allColumnsInfoArray() As String = allColumnsInfo.Split(";"c)
                    Dim sb As New StringBuilder(100)
                    For Each colinfo As String In allColumnsInfoArray
                        If Not String.IsNullOrEmpty(colinfo) Then
                            Dim a() As String = colinfo.Split(":"c)
                            sb.Append("#" + a(0) + ":" + a(1) + ":" + a(2) + ":" + a(3) + ";")
                        End If
                    Next
                    ComponentMetaData.CustomPropertyCollection("Input Lineage ID").Value = sb.ToString()

                    'Reformat Virtual Input Column
                    Dim virtualColumnsInfo As String = ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").Value.ToString()
                    Dim virtualColumnsInfoArray() As String = virtualColumnsInfo.Split(";"c)
                    Dim sb2 As New StringBuilder(100)
                    For Each vicolinfo As String In virtualColumnsInfoArray
                        If Not String.IsNullOrEmpty(vicolinfo) Then
                            Dim vici() As String = vicolinfo.Split(":"c)
                            ' Puts '#' in front of fields 1, 4, 7 and 8 of each fifteen-field
                            ' entry and keeps the other fields as they are; a piece with fewer
                            ' than fifteen fields throws here.
                            sb2.Append(vici(0) + ":#" + vici(1) + ":" + vici(2) + ":" + vici(3) + ":#" + vici(4) + ":" + vici(5) + ":" + vici(6) + ":#" + vici(7) + ":#" + vici(8) + ":" + vici(9) + ":" + vici(10) + ":" + vici(11) + ":" + vici(12) + ":" + vici(13) + ":" + vici(14) + ";")
                        End If
                    Next
                    ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").Value = sb2.ToString()
                End If

                'Create IS custom properties (not first time)
                If ComponentMetaData.Version <= 2 Then
                    ' Packages up to version 2 lack the per-column "Output Lineage ID" property;
                    ' each used column gets one on its input column, holding the lineage ID of the
                    ' output column it feeds.
                    Dim virtualColumnsInfo As String = ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").Value.ToString()
                    Dim virtualColumnsInfoArray() As String = virtualColumnsInfo.Split(";"c)
                    For Each vicolinfo As String In virtualColumnsInfoArray
                        If Not String.IsNullOrEmpty(vicolinfo) Then
                            Dim icolumn As New VirtualInputColumn(vicolinfo)
                            If icolumn.OutputColumnIsUsed Then
                                Try
                                    Dim ic As IDTSCustomProperty100
                                    ' The input column is found through the entry's input ID and
                                    ' input lineage ID, so an entry whose input or column no
                                    ' longer exists throws and is reported by the Catch below.
                                    ic = SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.InputCollection.GetObjectByID(icolumn.InputId).InputColumnCollection.GetInputColumnByLineageID(icolumn.InputColumnLineageId).CustomPropertyCollection, _
                                     "Output Lineage ID", String.Empty, "", "", True, False)
                                    ic.ContainsID = True
                                    ic.Value = icolumn.OutputColumnLineageId
                                Catch ex As Exception
                                    ' A failure is reported for that column and the loop moves on,
                                    ' so the other columns are still upgraded and the version is
                                    ' still raised.
                                    ComponentMetaData.FireError(0, ComponentMetaData.Name, String.Format(System.Globalization.CultureInfo.InvariantCulture, "Could not upgrade columns. Error was '{0}'", ex.Message), String.Empty, 0, False)
                                End Try
                            End If
                        End If
                    Next
                End If

                'Update Component Version 
                ComponentMetaData.Version = thisCompVersion
            End If
        End Sub

        Public Overrides Function InsertInput(ByVal insertPlacement As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSInsertPlacement, ByVal inputID As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100
            ' Passes straight to the base implementation; no extra input setup happens here.
            Return MyBase.InsertInput(insertPlacement, inputID)
        End Function

        ''' <summary>
        ''' Add inputs, virtual input, custom property on new input, 
        ''' create virtual input columns and all associated custom properties.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
            Try

                ' The base call runs first so the input has its virtual input before the columns
                ' are read.
                MyBase.OnInputPathAttached(inputID)
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection.GetObjectByID(inputID)
                Dim VirtualInput As IDTSVirtualInput100 = input.GetVirtualInput()

                'Set Ready
                input.Name = "Error Input " + input.ID.ToString() + " - '" + input.Name + "'"
                ' Before this step the input was renamed to include its ID and old name; for
                ' example, input 42 named "Error Input" becomes "Error Input 42 - 'Error Input'".
                input.Dangling = False

                For Each vInputColumn As IDTSVirtualInputColumn100 In VirtualInput.VirtualInputColumnCollection
                    Dim iColumn As New VirtualInputColumn(input, vInputColumn)
                    _virtualInputColumns.SetUniqueAlias(iColumn)
                    _virtualInputColumns.Collection.Add(iColumn)
                    ' Every upstream column, not just the error columns, is tracked under a unique
                    ' alias and set to read-only use, so its value appears in the input buffer and
                    ' can be copied in SetBufferValue.
                    SetUsageType(inputID, VirtualInput, vInputColumn.LineageID, DTSUsageType.UT_READONLY)
                Next

                ' A fresh dangling input is added after each attachment so another error path can
                ' be connected; PreExecute relies on this spare input when it subtracts one from
                ' the input count.
                Dim inputNew As IDTSInput100 = ComponentMetaData.InputCollection.New()
                inputNew.Dangling = True
                inputNew.Name = "Error Input"
            Catch ex As Exception
                ' Any failure is downgraded to a warning, so the attach still succeeds, possibly
                ' with only some columns tracked.
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "OnInputPathAttached : " + ex.Message, String.Empty, 0)
            End Try
        End Sub

        ''' <summary>
        ''' Remove input and associated virtual input columns. Remove custom created output columns.
        ''' </summary>
        ''' <param name="inputID">input id</param>
        Public Overrides Sub OnInputPathDetached(ByVal inputID As Integer)
            Try
                Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                ' Matching entries are collected first because removing items while a For Each
                ' walks the same collection would throw.
                Dim inputColumnsToDelete As New List(Of VirtualInputColumn)
                'Remove virtualInputColumns

                For Each icolumn As VirtualInputColumn In _virtualInputColumns.Collection
                    If icolumn.InputId = inputID Then
                        inputColumnsToDelete.Add(icolumn)
                    End If
                Next
                ' The index i only moves on when the current item belongs to another input; after
                ' a removal, the next item shifts into slot i. The loop ends once every collected
                ' entry has been removed.
                Dim i As Integer = 0
                While inputColumnsToDelete.Count > 0
                    Dim icolumn As VirtualInputColumn = _virtualInputColumns.Collection.Item(i)
                    If icolumn.InputId = inputID Then
                        If icolumn.OutputColumnIsUsed Then
                            ' An entry that feeds an output column takes that column with it, so
                            ' no output column is left reading from a vanished input.
                            output.OutputColumnCollection.RemoveObjectByID(icolumn.OutputColumnId)
                        End If
                        _virtualInputColumns.Collection.Remove(icolumn)
                        inputColumnsToDelete.Remove(icolumn)
                    Else
                        i += 1
                    End If
                End While

                MyBase.OnInputPathDetached(inputID)
                ' The input itself is removed after the base call, so the component does not keep
                ' an empty input slot for the detached path.
                ComponentMetaData.InputCollection.RemoveObjectByID(inputID)
            Catch ex As Exception
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "OnInputPathDetached : " + ex.Message, String.Empty, 0)
            End Try
        End Sub

        ''' <summary>
        ''' Determine component validity
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            'Check if output is up to date
            If Convert.ToBoolean(SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Show warning").Value) Then
                ' A True flag always fails validation with this warning, before any other check
                ' runs.
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Upstream components have changed, edit the component to refresh column information.", "", 0)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' The tracked list is rebuilt from the stored metadata when it is missing, for example
            ' on the first validation after the package loads.
            If _virtualInputColumns Is Nothing OrElse _virtualInputColumns.Collection Is Nothing Then
                _virtualInputColumns = New VirtualInputColumns(ComponentMetaData)
            End If

            'Check There is inputs correctly configured
            If ComponentMetaData.InputCollection.Count = 0 Then
                ' When there are no inputs at all, validation fails before the error column check,
                ' which would also return False for an empty collection.
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "You need to connect at least one input.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            'Check that the attached inputs contain ErrorCode and ErrorColumn columns
            If Not ValidateErrorColumn() Then
                ' The component only works on error output rows, so every attached input must
                ' supply both DT_I4 error columns.
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Input doesn't contain ErrorCode and ErrorColumn columns, or their datatype is not DT_I4.", "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            'Check columns are Valid
            If Not ValidateInputs() OrElse Not ComponentMetaData.AreInputColumnsValid Then
                ' Metadata that has drifted is repaired by ReinitializeMetaData, but the flag set
                ' here makes the next validation report broken until it is cleared.
                SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Show warning").Value = True
                ReinitializeMetaData()
            End If

            'Check Output
            If ComponentMetaData.OutputCollection.Count <> 1 OrElse ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count <= 0 Then
                ' A component with no output columns, or with more or fewer than one output, has
                ' nothing to write, so it is reported as broken.
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Output contains 0 column, edit the component to configure output.", "", 0)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' The base class makes the final decision once all of these checks pass.
            Return MyBase.Validate()
        End Function

        ''' <summary>
        ''' Returns False when upstream metadata no longer matches the tracked list. It first
        ''' compares the total column count over all inputs, then checks each tracked column for
        ''' deletion, renaming, and a change of type or length.
        ''' </summary>
        Private Function ValidateInputs() As Boolean
            Dim nbInputColumns As Integer = 0

            For Each inputT As IDTSInput100 In ComponentMetaData.InputCollection
                Dim vInput As IDTSVirtualInput100 = inputT.GetVirtualInput()
                nbInputColumns += vInput.VirtualInputColumnCollection.Count
            Next


            ' Example: two inputs with 5 and 7 virtual columns give 12, so a tracked list of 11
            ' means a column was added upstream.
            If nbInputColumns <> _virtualInputColumns.Collection.Count Then
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "The number of available columns has changed.", "", 0)
                Return False
            End If

            'Check that the inputs are identical
            Try
                For Each icolumn As VirtualInputColumn In _virtualInputColumns.Collection
                    Dim c As IDTSVirtualInputColumn100

                    ' FindObjectByID can return Nothing for a removed input; the
                    ' NullReferenceException from the next member call is caught below and also
                    ' makes the method return False.
                    c = ComponentMetaData.InputCollection.FindObjectByID(icolumn.InputId).GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(icolumn.InputColumnLineageId)
                    If c Is Nothing Then
                        Throw New ApplicationException("The column " + icolumn.InputColumnName + " has been deleted.")
                    End If

                    ' Names are compared case-sensitively, so a change in letter case alone counts
                    ' as a rename.
                    If Not c.Name.Equals(icolumn.InputColumnName) Then
                        Throw New ApplicationException("The column " + icolumn.InputColumnName + " has been renamed.")
                    End If

                    If c.DataType <> icolumn.DataType Then
                        Throw New ApplicationException("The column " + icolumn.InputColumnName + "'s datatype has changed.")
                    End If

                    If c.Length <> icolumn.Length Then
                        Throw New ApplicationException("The column " + icolumn.InputColumnName + "'s length has changed.")
                    End If
                Next
            Catch ex As Exception
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name + ":Validate", "Modification have been detected in input columns : " + ex.ToString(), "", 0)
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Unattached inputs count as valid. Each attached input needs a DT_I4 column named exactly
        ''' "ErrorCode" and another named "ErrorColumn", and the first input that fails stops the
        ''' scan with False.
        ''' </summary>
        Private Function ValidateErrorColumn() As Boolean
            Dim validColumn As Boolean = False
            For Each IInput As IDTSInput100 In ComponentMetaData.InputCollection
                ' The spare dangling input created by OnInputPathAttached lands here, so it never
                ' fails validation.
                If Not IInput.IsAttached Then
                    validColumn = True
                Else
                    Dim Ivi As IDTSVirtualInput100 = IInput.GetVirtualInput()
                    Dim errorCodeFound As Boolean = False
                    Dim errorColumnFound As Boolean = False

                    'Search for ErrorCode and ErrorColumn columns
                    For Each Ivci As IDTSVirtualInputColumn100 In Ivi.VirtualInputColumnCollection
                        ' A column with the right name but another data type does not count as
                        ' found.
                        If Ivci.Name.Equals("ErrorCode") AndAlso Ivci.DataType = DataType.DT_I4 Then
                            errorCodeFound = True
                        ElseIf Ivci.Name.Equals("ErrorColumn") AndAlso Ivci.DataType = DataType.DT_I4 Then
                            errorColumnFound = True
                        End If
                        If errorCodeFound AndAlso errorColumnFound Then
                            Exit For
                        End If
                    Next
                    ' The result is reset for each attached input, so one good input cannot hide a
                    ' bad one that follows it.
                    validColumn = errorCodeFound AndAlso errorColumnFound
                End If
                If Not validColumn Then
                    Exit For
                End If
            Next
            ' Returns False for an empty input collection, because the loop never runs.
            Return validColumn
        End Function

#End Region


#Region " Component Runtime Methods "
        ''' <summary>
        ''' Check that the input component have changed since last validation.
        ''' If yes reinitialize metadata.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            ' Existing entries are refreshed or pruned before new upstream columns are appended,
            ' so AddNewColumns compares against a list that only holds columns still present.
            ReinitializeOutputColumns()
            AddNewColumns()
            MyBase.ReinitializeMetaData()
        End Sub

        ''' <summary>
        ''' Add newly created columns to virtual input columns.
        ''' </summary>
        Private Sub AddNewColumns()
            ' Adds a tracked entry for every virtual column whose input ID and lineage ID pair is
            ' not yet tracked; entries that already exist are left as they are.
            For Each IInput As IDTSInput100 In ComponentMetaData.InputCollection
                Dim vi As IDTSVirtualInput100 = IInput.GetVirtualInput()
                For Each ivcol As IDTSVirtualInputColumn100 In vi.VirtualInputColumnCollection
                    Dim columnfound As Boolean = False
                    For i As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                        Dim icolumn As VirtualInputColumn = _virtualInputColumns.Collection.Item(i)
                        ' Matching needs both IDs, since the same lineage ID can reach this
                        ' component through more than one input.
                        If icolumn.InputId = IInput.ID AndAlso icolumn.InputColumnLineageId = ivcol.LineageID Then
                            columnfound = True
                            Exit For
                        End If
                    Next
                    ' New columns get the same treatment as in OnInputPathAttached: a unique
                    ' alias, tracking and read-only usage.
                    If Not columnfound Then
                        Dim vinputColumn As New VirtualInputColumn(IInput, ivcol)
                        _virtualInputColumns.SetUniqueAlias(vinputColumn)
                        _virtualInputColumns.Collection.Add(vinputColumn)
                        SetUsageType(IInput.ID, vi, ivcol.LineageID, DTSUsageType.UT_READONLY)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Reinitialize output columns
        ''' </summary>
        Private Sub ReinitializeOutputColumns()
            ' Removals are gathered and applied after the loop so the index-based walk over the
            ' tracked list stays valid.
            Dim columnsToDelete As New List(Of VirtualInputColumn)
            With ComponentMetaData.OutputCollection(0)
                For i As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                    Dim icol As VirtualInputColumn
                    Dim c As IDTSVirtualInputColumn100
                    Dim input As IDTSInput100
                    icol = CType(_virtualInputColumns.Collection.Item(i), VirtualInputColumn)
                    Try
                        ' Any exception in this block, including a missing input, marks the entry
                        ' for removal, and the warning below names it as deleted.
                        input = ComponentMetaData.InputCollection.FindObjectByID(icol.InputId)
                        c = input.GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(icol.InputColumnLineageId)
                        If c Is Nothing Then
                            Throw New ApplicationException("The column " + icol.InputName + " has been deleted.")
                        End If
                        icol.ReInitializeInput(input, c)
                        If Not icol.IsSameDataType(c) Then
                            If icol.OutputColumnIsUsed Then
                                ' When an upstream column changes type, the output column it feeds
                                ' gets the same type, length, precision, scale and code page, so
                                ' the typed copy in SetBufferValue still matches.
                                .OutputColumnCollection.GetOutputColumnByLineageID(icol.OutputColumnLineageId).SetDataTypeProperties(c.DataType, c.Length, c.Precision, c.Scale, c.CodePage)
                            End If
                            icol.ReInitializeDataType(c)
                        End If
                    Catch ex As Exception
                        ComponentMetaData.FireWarning(0, ComponentMetaData.Name + ":ReinitializeMetaData", "Modification have been detected in input columns : " + "The column " + icol.InputColumnName + " has been deleted.", "", 0)
                        ' Entries are only collected here; removing them from the collection being
                        ' indexed would skip the next entry.
                        columnsToDelete.Add(icol)
                    End Try
                Next
                ' Each removed entry also drops its output column when it feeds one, keeping the
                ' output free of columns with no source.
                For Each icol As VirtualInputColumn In columnsToDelete
                    If icol.OutputColumnIsUsed Then
                        .OutputColumnCollection.RemoveObjectByID(icol.OutputColumnId)
                    End If
                    _virtualInputColumns.Collection.Remove(icol)
                Next
            End With
        End Sub

        ''' <summary>
        ''' Retrieve component custom properties values, bound column and data information
        ''' </summary>
        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
            ' The count minus one leaves out the spare dangling input. For example, three inputs
            ' with two attached gives 2, and the output rowset ends after the second EndOfRowset.
            _nbActiveInput = ComponentMetaData.InputCollection.Count - 1
            _nbGeneratedRows = 0
            AddErrorCode = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Error Code", True))
            AddErrorColumn = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Error Column", True))
            AddErrorDescription = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Error Description", True))
            AddComponentName = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Component Name", True))
            AddColumnName = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Column Name", True))
            AddColumnType = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Column Type", False))
            AddColumnLength = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Column Length", False))
            ' Order matters: the column info and the input indexes come before the output indexes,
            ' and all three must be ready before ProcessInput runs.
            SetupColumnInfo()
            SetupErrorColumnIndexes()
            SetupColumnIndexes()
        End Sub

        ''' <summary>
        ''' Set output column indexes in 'outputbuffer'
        ''' </summary>
        Private Sub SetupColumnIndexes()
            'Find the index of each output column
            With ComponentMetaData.OutputCollection(0)
                ' Each fixed index starts at -1 and only becomes valid when an output column with
                ' exactly that name exists.
                _errorCodeIndex = -1
                _errorColumnIndex = -1
                _errorDescriptionIndex = -1
                _componentNameIndex = -1
                _columnNameIndex = -1
                _columnTypeIndex = -1
                _columnLengthIndex = -1

                For i As Integer = 0 To .OutputColumnCollection.Count - 1
                    Dim c As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection(i)
                    'Retrieve buffer index
                    Dim index As Integer = BufferManager.FindColumnByLineageID(.Buffer, c.LineageID)
                    If c.Name.Equals("EOD_ErrorCode") Then
                        _errorCodeIndex = index
                    ElseIf c.Name.Equals("EOD_ErrorColumn") Then
                        _errorColumnIndex = index
                    ElseIf c.Name.Equals("EOD_ErrorDescription") Then
                        _errorDescriptionIndex = index
                    ElseIf c.Name.Equals("EOD_ComponentName") Then
                        _componentNameIndex = index
                    ElseIf c.Name.Equals("EOD_ColumnName") Then
                        _columnNameIndex = index
                    ElseIf c.Name.Equals("EOD_ColumnType") Then
                        _columnTypeIndex = index
                    ElseIf c.Name.Equals("EOD_ColumnLengh") Then
                        _columnLengthIndex = index
                    Else 'An user column
                        'search in virtual input columns
                        For j As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                            ' Any other output column is a copied user column; its buffer index is
                            ' stored on the tracked entry whose output lineage ID matches, and
                            ' SetBufferValue writes there.
                            Dim icol As VirtualInputColumn = _virtualInputColumns.Collection.Item(j)
                            If c.LineageID = icol.OutputColumnLineageId Then
                                icol.OutputBufferIndex = index
                                Exit For
                            End If
                        Next
                    End If
                Next
            End With

        End Sub

        ''' <summary>
        ''' Setup component error column indexes
        ''' </summary>
        Private Sub SetupErrorColumnIndexes()
            ' Arrays are sized to the full input count, including unattached inputs, so
            ' ProcessInput can index them by the position it gets from GetObjectIndexByID.
            ReDim _errorCodeIndexes(ComponentMetaData.InputCollection.Count - 1)
            ReDim _errorColumnIndexes(ComponentMetaData.InputCollection.Count - 1)

            For IinputIndex As Integer = 0 To ComponentMetaData.InputCollection.Count - 1
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(IinputIndex)
                Dim vi As IDTSVirtualInput100 = input.GetVirtualInput()
                'Search for ErrorCode and ErrorColumn columns
                Dim errorCodeIndex, errorColumnIndex As Integer
                errorCodeIndex = -1
                errorColumnIndex = -1
                For vinputColumnIndex As Integer = 0 To vi.VirtualInputColumnCollection.Count - 1
                    Dim vinputColumn As IDTSVirtualInputColumn100
                    vinputColumn = vi.VirtualInputColumnCollection(vinputColumnIndex)
                    'Retrieve buffer index
                    Dim index As Integer = BufferManager.FindColumnByLineageID(input.Buffer, vinputColumn.LineageID)
                    If vinputColumn.Name.Equals("ErrorCode") Then
                        errorCodeIndex = index
                    ElseIf vinputColumn.Name.Equals("ErrorColumn") Then
                        errorColumnIndex = index
                    End If

                    'Save input buffer index
                    Dim j As Integer = 0
                    ' Only the first tracked entry with the same input ID and lineage ID gets the
                    ' index; entries never matched keep their old value, and SetBufferValue skips
                    ' entries left at -1.
                    While j < _virtualInputColumns.Collection.Count
                        Dim icol As VirtualInputColumn = _virtualInputColumns.Collection.Item(j)
                        If input.ID = icol.InputId AndAlso vinputColumn.LineageID = icol.InputColumnLineageId Then
                            icol.InputBufferIndex = index
                            Exit While
                        End If
                        j += 1
                    End While
                Next
                ' For example, an input at position 1 whose ErrorCode column sits at buffer index
                ' 5 gets _errorCodeIndexes(1) = 5; if no such column exists, the value stays -1.
                _errorCodeIndexes(IinputIndex) = errorCodeIndex
                _errorColumnIndexes(IinputIndex) = errorColumnIndex
            Next
        End Sub


        Private Sub SetupColumnInfo()
            ' Parses the ';'-separated "Input Lineage ID" value into _ciColumnInfo; any parse
            ' failure fires errors and then throws, which stops PreExecute.
            Dim allColumnsInfo As Object = _
                SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Input Lineage ID", String.Empty)
            'Parse 'IDColumnInfoCollection' property
            Try
                ' Splitting "#12:A:DT_I4:4;#13:B:DT_STR:50;" gives three pieces, the last one
                ' empty because of the trailing ';'.
                Dim allColumnsInfoArray() As String = CType(allColumnsInfo, String).Split(";"c)
                ' The upper bound Length - 2 drops that empty last piece: three pieces give two
                ' entries, indexes 0 and 1. An empty property gives ReDim(-1), an empty array, and
                ' no lookup can match. A last entry without a trailing ';' is not read.
                ReDim _ciColumnInfo(allColumnsInfoArray.Length - 2)
                For idx As Integer = 0 To allColumnsInfoArray.Length - 2
                    Dim colinfo() As String = allColumnsInfoArray(idx).Split(":"c)
                    _ciColumnInfo(idx) = New ColumnInfo
                    ' The '#' marker added for ContainsID is stripped before parsing; the data
                    ' type is kept as its stored text and later written to the output unchanged.
                    _ciColumnInfo(idx).LineageID = Int32.Parse(colinfo(0).Replace("#", ""))
                    _ciColumnInfo(idx).Name = colinfo(1)
                    _ciColumnInfo(idx).DataType = colinfo(2)
                    _ciColumnInfo(idx).Length = Int32.Parse(colinfo(3).Replace("#", ""))
                Next
            Catch ex As Exception
                Dim bCancel As Boolean
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Bad 'Input Lineage ID' property, component's interface need to be open to initialize this property.", "", 0, bCancel)
                ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.Message, "", 0, bCancel)
                ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.StackTrace, "", 0, bCancel)
                ' The caught exception is replaced with a generic one after its message and stack
                ' trace have been reported as errors.
                Throw New ApplicationException("Bad 'Input Lineage ID' property.")
            End Try
        End Sub

        ''' <summary>
        ''' There is only one output, so the first buffer is kept and all inputs write into it; if
        ''' no buffer is passed, the field keeps its previous value.
        ''' </summary>
        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)
            If buffers.Length <> 0 Then
                _outputBuffer = buffers(0)
            End If
        End Sub

        ''' <summary>
        ''' For each row, generate one row per error error encountered and set output values.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            ' Writes one output row for each incoming error row, not one per column, then copies
            ' this input's tracked columns into it. Any failure is reported and rethrown, which
            ' fails the data flow.
            Dim cancel As Boolean
            Try

                ' The input's position, not its ID, indexes the error-column arrays filled in
                ' SetupErrorColumnIndexes.
                Dim inputIndex As Integer = ComponentMetaData.InputCollection.GetObjectIndexByID(inputID)
                If inputIndex = -1 Then
                    Throw New ApplicationException("Invalid input index")
                End If

                'Get error column indexes
                Dim errorCodeIndex As Integer = _errorCodeIndexes(inputIndex)
                Dim errorColumnIndex As Integer = _errorColumnIndexes(inputIndex)

                ' Rows are only processed when both error columns were found in the input buffer;
                ' Validate should already have ensured this.
                If errorCodeIndex = -1 OrElse errorColumnIndex = -1 Then
                    Throw New ApplicationException("Invalid error column index")
                End If

                'Process input rows
                While buffer.NextRow()
                    ' The output row is added before any values are written; fields whose flag is
                    ' off or whose source is null are not written.
                    _outputBuffer.AddRow()
                    _nbGeneratedRows += 1
                    SetErrorCodeIndexBufferValue(errorCodeIndex, buffer)
                    SetErrorColumnIndexBufferValue(inputID, errorColumnIndex, buffer)
                    For j As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                        ' Every tracked column is offered, but SetBufferValue only copies those
                        ' that belong to this input and feed an output column.
                        SetBufferValue(inputID, buffer, j)
                    Next


                End While
                ' A buffer can end its rowset after delivering rows, so the check runs after the
                ' loop. When the last active input finishes, the single output rowset is closed.
                If buffer.EndOfRowset Then
                    _nbActiveInput -= 1
                    If _nbActiveInput <= 0 Then
                        _outputBuffer.SetEndOfRowset()
                    End If
                End If
            Catch ex As Exception
                ' Errors are fired with the message and stack trace before a generic exception
                ' replaces the original one.
                ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.Message, String.Empty, 0, cancel)
                ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.StackTrace, String.Empty, 0, cancel)
                Throw New ApplicationException("Could Not Process Input")
            End Try
        End Sub

        ''' <summary>
        ''' Fills ErrorColumn and the column details it leads to, plus the upstream component name.
        ''' A null ErrorColumn value skips all of these, including the component name.
        ''' </summary>
        Private Sub SetErrorColumnIndexBufferValue(ByVal inputID As Integer, ByVal errorColumnIndex As Integer, ByVal buffer As PipelineBuffer)
            ' The value read here is the lineage ID of the failing column, which is why
            ' _ciColumnInfo is searched by lineage ID.
            If Not buffer.IsNull(errorColumnIndex) Then
                Dim errorColumnId As Integer = buffer.GetInt32(errorColumnIndex)

                If (AddErrorColumn AndAlso _errorColumnIndex <> -1) Then
                    _outputBuffer.SetInt32(_errorColumnIndex, errorColumnId)
                End If

                'Set Column Name, Type or Length
                If (AddColumnName AndAlso _columnNameIndex <> -1) OrElse _
                    (AddColumnType AndAlso _columnTypeIndex <> -1) OrElse _
                    (AddColumnLength AndAlso _columnLengthIndex <> -1) Then

                    ' An ErrorColumn of 0 means no specific column failed; only the name gets the
                    ' placeholder, and type and length stay unwritten.
                    If errorColumnId = 0 Then
                        If AddColumnName AndAlso _columnNameIndex <> -1 Then
                            _outputBuffer.SetString(_columnNameIndex, "[NonColumnSpecificError]")
                        End If
                    Else
                        ' Linear search over _ciColumnInfo; when nothing matches, idx ends equal
                        ' to the array length and no detail is written. For example, with 57
                        ' stored at index 2, idx stops at 2 and that entry's name is used.
                        Dim idx As Integer
                        'search for column
                        For idx = 0 To _ciColumnInfo.Length - 1
                            If _ciColumnInfo(idx).LineageID = errorColumnId Then
                                Exit For
                            End If
                        Next
                        ' This check also covers an empty _ciColumnInfo, where the search loop
                        ' never runs and idx is 0.
                        If idx < _ciColumnInfo.Length Then
                            If AddColumnName AndAlso _columnNameIndex <> -1 Then
                                _outputBuffer.SetString(_columnNameIndex, _ciColumnInfo(idx).Name)
                            End If
                            If AddColumnType AndAlso _columnTypeIndex <> -1 Then
                                _outputBuffer.SetString(_columnTypeIndex, _ciColumnInfo(idx).DataType)
                            End If
                            If AddColumnLength AndAlso _columnLengthIndex <> -1 Then
                                _outputBuffer.SetInt32(_columnLengthIndex, _ciColumnInfo(idx).Length)
                            End If
                        End If
                    End If
                End If
                ' The component name comes from this input's tracked "ErrorCode" entry, whose
                ' upstream component is the one that produced the error row.
                If AddComponentName AndAlso _componentNameIndex <> -1 Then
                    'Search for ErrorCode column corresponding to this input
                    For idx As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                        Dim icol As VirtualInputColumn = _virtualInputColumns.Collection.Item(idx)
                        If inputID = icol.InputId AndAlso icol.InputColumnName.Equals("ErrorCode") Then
                            ' Only the first matching entry is used, so there is one name per
                            ' input.
                            _outputBuffer.SetString(_componentNameIndex, icol.InputColumnUpstreamComponentName)
                            Exit For
                        End If
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the error code and, when asked for, its description; a null ErrorCode leaves both
        ''' unwritten.
        ''' </summary>
        Private Sub SetErrorCodeIndexBufferValue(ByVal errorCodeIndex As Integer, ByVal buffer As PipelineBuffer)
            If Not buffer.IsNull(errorCodeIndex) Then
                Dim errorCode As Integer = buffer.GetInt32(errorCodeIndex)

                If (AddErrorCode AndAlso _errorCodeIndex <> -1) Then
                    _outputBuffer.SetInt32(_errorCodeIndex, errorCode)
                End If
                If (AddErrorDescription AndAlso _errorDescriptionIndex <> -1) Then
                    Dim description As String
                    ' The description is flattened to one line by removing newlines before it goes
                    ' into the 500-character DT_STR column.
                    Try
                        description = ComponentMetaData.GetErrorDescription(errorCode).Replace(Environment.NewLine, "")
                    Catch ex As Exception
                        ' Codes the runtime cannot describe still produce a row, with this fixed
                        ' text.
                        description = "Error undefined"
                    End Try
                    _outputBuffer.SetString(_errorDescriptionIndex, description)
                End If
            End If
        End Sub
#End Region


#Region " Input Column manipulation "
        ''' <summary>
        ''' Copies one tracked column from the input buffer to the output buffer using the typed
        ''' getter and setter for its stored data type.
        ''' </summary>
        Private Sub SetBufferValue(ByVal inputID As Integer, ByVal buffer As PipelineBuffer, ByVal j As Integer)
            Dim icol As VirtualInputColumn = _virtualInputColumns.Collection.Item(j)
            ' A column is only copied when it comes from the input being processed, feeds an
            ' output column and has both buffer indexes; otherwise the output field is left as it
            ' is.
            If inputID = icol.InputId AndAlso icol.OutputColumnIsUsed AndAlso icol.OutputBufferIndex <> -1 AndAlso icol.InputBufferIndex <> -1 Then
                Try
                    ' The branch follows the type stored on the entry, which
                    ' ReinitializeOutputColumns keeps equal to the upstream type and to the output
                    ' column's type.
                    Select Case icol.DataType
                        Case DataType.DT_I8
                            _outputBuffer.SetInt64(icol.OutputBufferIndex, buffer.GetInt64(icol.InputBufferIndex))
                        Case DataType.DT_BOOL
                            _outputBuffer.SetBoolean(icol.OutputBufferIndex, buffer.GetBoolean(icol.InputBufferIndex))
                        Case DataType.DT_BYTES
                            _outputBuffer.SetBytes(icol.OutputBufferIndex, buffer.GetBytes(icol.InputBufferIndex))
                        Case DataType.DT_CY, DataType.DT_NUMERIC, DataType.DT_DECIMAL
                            _outputBuffer.SetDecimal(icol.OutputBufferIndex, buffer.GetDecimal(icol.InputBufferIndex))
                        Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP
                            _outputBuffer.SetDateTime(icol.OutputBufferIndex, buffer.GetDateTime(icol.InputBufferIndex))
                        Case DataType.DT_DBTIMESTAMP2
                            _outputBuffer.SetDateTime(icol.OutputBufferIndex, buffer.GetDateTime(icol.InputBufferIndex))
                        Case DataType.DT_DBDATE
                            _outputBuffer.SetDate(icol.OutputBufferIndex, buffer.GetDate(icol.InputBufferIndex))
                        Case DataType.DT_DBTIME
                            _outputBuffer.SetTime(icol.OutputBufferIndex, buffer.GetTime(icol.InputBufferIndex))
                        Case DataType.DT_DBTIME2
                            _outputBuffer.SetTime(icol.OutputBufferIndex, buffer.GetTime(icol.InputBufferIndex))
                        Case DataType.DT_DBTIMESTAMPOFFSET
                            _outputBuffer.SetDateTimeOffset(icol.OutputBufferIndex, buffer.GetDateTimeOffset(icol.InputBufferIndex))
                        Case DataType.DT_GUID
                            _outputBuffer.SetGuid(icol.OutputBufferIndex, buffer.GetGuid(icol.InputBufferIndex))
                        Case DataType.DT_I1
                            _outputBuffer.SetSByte(icol.OutputBufferIndex, buffer.GetSByte(icol.InputBufferIndex))
                        Case DataType.DT_I2
                            _outputBuffer.SetInt16(icol.OutputBufferIndex, buffer.GetInt16(icol.InputBufferIndex))
                        Case DataType.DT_I4
                            _outputBuffer.SetInt32(icol.OutputBufferIndex, buffer.GetInt32(icol.InputBufferIndex))
                        Case DataType.DT_R4
                            _outputBuffer.SetSingle(icol.OutputBufferIndex, buffer.GetSingle(icol.InputBufferIndex))
                        Case DataType.DT_R8
                            _outputBuffer.SetDouble(icol.OutputBufferIndex, buffer.GetDouble(icol.InputBufferIndex))
                        Case DataType.DT_STR, DataType.DT_WSTR
                            _outputBuffer.SetString(icol.OutputBufferIndex, buffer.GetString(icol.InputBufferIndex))
                        Case DataType.DT_UI1
                            _outputBuffer.SetByte(icol.OutputBufferIndex, buffer.GetByte(icol.InputBufferIndex))
                        Case DataType.DT_UI2
                            _outputBuffer.SetUInt16(icol.OutputBufferIndex, buffer.GetUInt16(icol.InputBufferIndex))
                        Case DataType.DT_UI4
                            _outputBuffer.SetUInt32(icol.OutputBufferIndex, buffer.GetUInt32(icol.InputBufferIndex))
                        Case DataType.DT_UI8
                            _outputBuffer.SetUInt64(icol.OutputBufferIndex, buffer.GetUInt64(icol.InputBufferIndex))
                        Case DataType.DT_NULL
                            _outputBuffer.SetNull(icol.OutputBufferIndex)
                        Case DataType.DT_IMAGE, DataType.DT_NTEXT, DataType.DT_TEXT
                            ' Blob types are copied whole, from offset 0 to the blob length, with
                            ' the length cast to Integer.
                            _outputBuffer.AddBlobData(icol.OutputBufferIndex, buffer.GetBlobData(icol.InputBufferIndex, 0, CType(buffer.GetBlobLength(icol.InputBufferIndex), Integer)))
                        Case Else
                            ' Any type not listed is copied through the untyped buffer indexer.
                            _outputBuffer(icol.OutputBufferIndex) = buffer(icol.InputBufferIndex)
                    End Select
                Catch ex As Exception
                    ' Any exception from a getter or setter sets the output field to null, so one
                    ' bad value blanks that field instead of failing the row.
                    _outputBuffer.SetNull(icol.OutputBufferIndex)
                End Try
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Reports how many rows this run wrote, then lets the base class finish.
        ''' </summary>
        Public Overrides Sub PostExecute()
            Dim refire As Boolean = False
            ' The message uses the count kept by ProcessInput, which includes rows added before a
            ' failure.
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "Component """ + ComponentMetaData.Name + """ wrote " + _nbGeneratedRows.ToString() + " rows.", String.Empty, 0, refire)
            MyBase.PostExecute()
        End Sub
    End Class
End Namespace
