' Merges the SSIS error outputs of one or more upstream components into a single asynchronous
' output. For each error row it writes the error code, the failing column's lineage ID, a text
' description from ComponentMetaData.GetErrorDescription, the upstream component name and the
' failing column's name, and it can also copy upstream columns through. At design time,
' OnInputPathAttached, OnInputPathDetached and ReinitializeMetaData keep _virtualInputColumns
' matched to the upstream columns of every input, and Validate decides when to rebuild that list.
' At run time the calls come in a fixed order. PreExecute reads the flags, parses "Input Lineage
' ID" and resolves every buffer index, PrimeOutput keeps the output buffer, ProcessInput fills it
' row by row, and PostExecute reports how many rows were written.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.ErrorOutputDescription
Imports System.Text


Namespace ErrorOutputDescription
    ''' <summary>
    ''' CurrentVersion 2 matches the last upgrade step in PerformUpgrade, which runs its steps for
    ''' packages saved with a lower ComponentMetaData.Version.
    ''' </summary>
    <DtsPipelineComponent(DisplayName:="TF Error Output Description", _
            ComponentType:=ComponentType.Transform, _
            CurrentVersion:=2, _
            UITypeName:="ZENMEFEN.TaskFactory.ErrorOutputDescription.UI.ErrorOutputDescriptionUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
            IconResource:="ZENMEFEN.TaskFactory.ErrorOutput.ico")> _
    Public Class ErrorOutputDescription
        Inherits BasePipelineComponent

        ''' <summary>
        ''' Parsed from the "Input Lineage ID" property in SetupColumnInformations, with one entry
        ''' per semicolon-terminated record. AddErrorContextToOut uses it to turn an ErrorColumn
        ''' lineage ID into a column name, type text and length.
        ''' </summary>
        Dim columnInfos() As Global.ZENMEFEN.TaskFactory.ErrorOutputDescription.ColumnInfo
        ''' <summary>
        ''' Tracks each upstream column of each attached input: its input ID, its input lineage ID,
        ''' its linked output column and its resolved buffer indexes. Validate creates it from
        ''' ComponentMetaData when this instance has none yet.
        ''' </summary>
        Dim _virtualInputColumns As VirtualInputColumns
        ''' <summary>
        ''' Both arrays are indexed by an input's position in InputCollection, not by its ID. An
        ''' entry holds -1 when that input has no column with the matching name.
        ''' </summary>
        Dim _inputsErrorCodeBufferIndex() As Integer
        Dim _inputsErrorColumnBufferIndex() As Integer
        ''' <summary>
        ''' Output buffer indexes of the fixed EOD_ columns. GetBufferColumnIndexes resets them to
        ''' -1, and a column with -1 is skipped when rows are written.
        ''' </summary>
        Dim _outputErrorCodeBufferIndex As Integer
        Dim _outputErrorColumnBufferIndex As Integer
        Dim _outputDescriptionBufferIndex As Integer
        Dim _outputComponentNameBufferIndex As Integer
        Dim _outputColumnNameBufferIndex As Integer
        Dim _outputColumnTypeBufferIndex As Integer
        Dim _outputColumnLengthBufferIndex As Integer
        ''' <summary>
        ''' Captured in PrimeOutput and written by every ProcessInput call, so PrimeOutput must run
        ''' before any rows arrive.
        ''' </summary>
        Dim _outputBuffer As PipelineBuffer
        ''' <summary>
        ''' Counts the inputs that have not yet delivered their end of rowset. The output's end of
        ''' rowset is set once it reaches zero.
        ''' </summary>
        Dim _remainingUpstreamComponents As Integer
        ''' <summary>
        ''' Incremented once per output row added, and reported by PostExecute.
        ''' </summary>
        Dim _rowCount As Integer

        ''' <summary>
        ''' Loaded from the matching custom properties in PreExecute. Each flag gates writing of one
        ''' output value in the per-row helpers.
        ''' </summary>
        Private Property AddErrorCode() As Boolean
        Private Property AddErrorColumn() As Boolean
        Private Property AddErrorDescription() As Boolean
        Private Property AddComponentName() As Boolean
        Private Property AddColumnName() As Boolean
        Private Property AddColumnType() As Boolean
        Private Property AddColumnLength() As Boolean

        ''' <summary>
        ''' Called when the component is first added. The base call must come first because the code
        ''' below renames the input and output collections at index 0, which that call is expected
        ''' to create.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()

            ComponentMetaData.InputCollection(0).Name = "Error Input 0"

            ComponentMetaData.InputCollection(0).Dangling = False
            ComponentMetaData.OutputCollection(0).Name = "Error Description Output"
            ' A SynchronousInputID of 0 makes the output asynchronous. Rows are therefore never
            ' passed through, and ProcessInput must add each output row itself through
            ' _outputBuffer.
            ComponentMetaData.OutputCollection(0).SynchronousInputID = 0

            ' The properties must exist before validation or execution read them.
            ' SetComponentVersion runs last, after the metadata is complete.
            CreateCustomProperties()
            CreateOutputColumns()

            SetComponentVersion()

        End Sub

        ''' <summary>
        ''' Creates the five fixed output columns. GetBufferColumnIndexes finds them by these exact
        ''' names, so renaming one here without changing it there leaves its index at -1 and the
        ''' value is never written.
        ''' </summary>
        Private Sub CreateOutputColumns()
            Dim outputColError As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColError.Name = "EOD_ErrorCode"
            outputColError.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)

            Dim outputColFailedComponent As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColFailedComponent.Name = "EOD_ErrorColumn"
            outputColFailedComponent.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)

            Dim outputColDescription As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColDescription.Name = "EOD_ErrorDescription"
            ' The description is written as a code page 1252 string of length 500.
            outputColDescription.SetDataTypeProperties(DataType.DT_STR, 500, 0, 0, 1252)

            Dim outputColFailedComponentName As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColFailedComponentName.Name = "EOD_ComponentName"
            outputColFailedComponentName.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)

            Dim outputColFailedColumnName As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            outputColFailedColumnName.Name = "EOD_ColumnName"
            outputColFailedColumnName.SetDataTypeProperties(DataType.DT_STR, 100, 0, 0, 1252)

        End Sub

        ''' <summary>
        ''' Every flag is created with an explicit default. "Show warning" starts True, and Validate
        ''' returns VS_ISBROKEN while it is True. Nothing in this class sets it back to False.
        ''' </summary>
        Private Sub CreateCustomProperties()
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Show warning", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Error Code", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Error Column", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Error Description", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Component Name", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Column Name", String.Empty, True, "", True).Value = True
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Column Type", String.Empty, False, "", True).Value = False
            SharedMethods.CreateCustomProperty(ComponentMetaData, "Add Column Length", String.Empty, False, "", True).Value = False

            ' ContainsID marks the value as holding lineage IDs written as "#id".
            ' SetupColumnInformations parses records shaped "#lineage:name:type:length;" and
            ' strips the "#" before parsing the number.
            With SharedMethods.CreateCustomProperty(ComponentMetaData, "Input Lineage ID", String.Empty, False, "", True)
                .ContainsID = True
                .Value = String.Empty
            End With

        End Sub

        ''' <summary>
        ''' The steps use "&lt;=" tests, so a package saved at version 0 or 1 passes through both
        ''' blocks in order and ends at the current version.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim curversion As Integer = GetComponentVersion()
            If ComponentMetaData.Version < curversion Then
                ' The component version is lower than the current component version. Check what previous version it is and do the upgrade step by step
                If ComponentMetaData.Version <= 1 Then
                    ' V0/V1 ==> V2  : "Input Lineage ID" custom property is converted ID
                    '               : "Virtual Input Columns" check boc
                    'Change the LineageID property of the "Input Lineage ID" custom property to "containing ID"
                    ComponentMetaData.CustomPropertyCollection("Input Lineage ID").ContainsID = True
                    ' Both properties hold lineage IDs, so both get the ContainsID flag before
                    ' their values are rewritten into "#"-prefixed form.
                    ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").ContainsID = True

                    ' Splitting on ";" leaves an empty last piece after the trailing separator.
                    ' IsNullOrEmpty skips that piece.
                    Dim inputLineageIDs As String() = ComponentMetaData.CustomPropertyCollection("Input Lineage ID").Value.ToString().Split(";")
                    Dim sb As New Text.StringBuilder(100)

                    For Each inputLineageID As String In inputLineageIDs
                        If Not String.IsNullOrEmpty(inputLineageID) Then
                            Dim inputLineageIDComplex As String() = inputLineageID.Split(":")
                            ' A record such as "12:Name:DT_I4:0" becomes "#12:Name:DT_I4:0;". Only
                            ' the first four fields are kept, and a record with fewer than four
                            ' fields throws.
                            sb.Append("#" & inputLineageIDComplex(0) & ":" & inputLineageIDComplex(1) & ":" & inputLineageIDComplex(2) & ":" & inputLineageIDComplex(3) & ";")
                        End If
                    Next

                    ComponentMetaData.CustomPropertyCollection("Input Lineage ID").Value = sb.ToString()

                    'Change the LineageID property of the "Virtual Input Columns" custom property to "containing ID"
                    Dim virtualInputCols As String() = ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").Value.ToString().Split(";")

                    sb = New Text.StringBuilder(100)
                    For Each vInputCol As String In virtualInputCols
                        If Not String.IsNullOrEmpty(vInputCol) Then
                            Dim vInputColComplex As String() = vInputCol.Split(":")

                            ' Adds "#" before fields 1, 4, 7 and 8 (zero-based) of each 15-field
                            ' record, so those fields are treated as IDs. A record with fewer than
                            ' 15 fields throws.
                            sb.Append(vInputColComplex(0) & ":#" & vInputColComplex(1) & ":" & vInputColComplex(2) & ":" & vInputColComplex(3) & ":#" & vInputColComplex(4) & _
                            ":" & vInputColComplex(5) & ":" & vInputColComplex(6) & ":#" & vInputColComplex(7) & ":#" & vInputColComplex(8) & ":" & vInputColComplex(9) & ":" & _
                            vInputColComplex(10) & ":" & vInputColComplex(11) & ":" & vInputColComplex(12) & ":" & vInputColComplex(13) & ":" & vInputColComplex(14) & ";")
                        End If
                    Next

                    ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").Value = sb.ToString()
                End If

                ' For every tracked column whose output column is used, adds an "Output Lineage
                ' ID" property on the matching input column, holding "#" plus the output lineage
                ' ID. A failure for one column fires an error, and the loop continues with the
                ' rest.
                If ComponentMetaData.Version <= 2 Then
                    Dim virtualInputCols As String() = ComponentMetaData.CustomPropertyCollection("Virtual Input Columns").Value.ToString().Split(";")
                    For Each vInputCol As String In virtualInputCols
                        If Not String.IsNullOrEmpty(vInputCol) Then
                            Dim vInputColumn As New VirtualInputColumn(vInputCol)
                            If vInputColumn.OutputColumnIsUsed Then
                                Try
                                    Dim meta As IDTSCustomPropertyCollection100 = ComponentMetaData.InputCollection.GetObjectByID(vInputColumn.InputId).InputColumnCollection. _
                                        GetInputColumnByLineageID(vInputColumn.InputColumnLineageId).CustomPropertyCollection
                                    With SharedMethods.CreateCustomPropertyInCollection(meta, "Output Lineage ID", String.Empty, "", "", True, False)
                                        .ContainsID = True
                                        .Value = String.Format(System.Globalization.CultureInfo.InvariantCulture, "#{0}", vInputColumn.OutputColumnLineageId)
                                    End With
                                Catch ex As Exception
                                    ComponentMetaData.FireError(0, ComponentMetaData.Name, String.Format(System.Globalization.CultureInfo.InvariantCulture, "Could not upgrade columns. Error was '{0}'", ex.Message), String.Empty, 0, False)
                                End Try
                            End If
                        End If
                    Next
                End If

                ' Stamped only after every step has run, so a later load does not repeat the
                ' upgrade.
                ComponentMetaData.Version = curversion
            End If
        End Sub

        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
            Return MyBase.InsertInput(insertPlacement, inputID)
        End Function

        ''' <summary>
        ''' Renames the attached input with its ID. For example, input 42 named "Error Input"
        ''' becomes "Error Input 42 - 'Error Input'". It then records each upstream column and adds
        ''' one new unattached input, so another error path can always be connected. Any failure is
        ''' reported as a warning instead of being thrown.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
            Try
                MyBase.OnInputPathAttached(inputID)
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection.GetObjectByID(inputID)
                Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()
                input.Name = "Error Input " & input.ID.ToString & " - '" & input.Name & "'"
                input.Dangling = False

                For Each vColumn As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                    'Define the type of column and its usage
                    Dim vInputCol As VirtualInputColumn = New VirtualInputColumn(input, vColumn)
                    ' Each tracked column gets its unique alias before it joins the collection.
                    _virtualInputColumns.SetUniqueAlias(vInputCol)
                    _virtualInputColumns.Collection.Add(vInputCol)
                    ' Read-only usage puts the upstream column into this input's buffer. Without
                    ' it, FindColumnByLineageID could not locate it for the ErrorCode and
                    ' ErrorColumn lookups or the pass-through copy.
                    Dim col = Me.SetUsageType(inputID, vInput, vColumn.LineageID, DTSUsageType.UT_READONLY)
                Next

                ' The spare input is marked dangling so that an unconnected input does not, by
                ' itself, make the component invalid.
                Dim newInput As IDTSInput100 = ComponentMetaData.InputCollection.New()
                newInput.Dangling = True
                newInput.Name = "Error Input"

            Catch ex As Exception
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "OnInputPathAttached : " & ex.Message, "", 0)
            End Try
        End Sub

        ''' <summary>
        ''' Removes every tracked column of the detached input, together with its linked output
        ''' column, and then removes the input itself.
        ''' </summary>
        Public Overrides Sub OnInputPathDetached(ByVal inputID As Integer)
            Try
                Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
                Dim vInputCols As New List(Of VirtualInputColumn)
                For Each vInputCol As VirtualInputColumn In _virtualInputColumns.Collection
                    If vInputCol.InputId = inputID Then
                        vInputCols.Add(vInputCol)
                    End If
                Next

                ' i only advances past entries of other inputs. Removing an entry shifts the later
                ' ones down into position i. For example, with [A(5), B(7), C(5)] and input 5
                ' detached: A is removed at i=0, B at i=0 is kept and i becomes 1, then C is
                ' removed and the pending list is empty, so the loop stops.
                Dim i As Integer = 0
                While vInputCols.Count > 0
                    Dim vInputCol As VirtualInputColumn = DirectCast(_virtualInputColumns.Collection(i), VirtualInputColumn)
                    If vInputCol.InputId = inputID Then
                        If vInputCol.OutputColumnIsUsed Then
                            output.OutputColumnCollection.RemoveObjectByID(vInputCol.OutputColumnId)
                        End If
                        _virtualInputColumns.Collection.Remove(vInputCol)
                        vInputCols.Remove(vInputCol)
                    Else
                        i += 1
                    End If
                End While

                ' The base handler runs before the input object is removed from the collection.
                MyBase.OnInputPathDetached(inputID)
                ComponentMetaData.InputCollection.RemoveObjectByID(inputID)

            Catch ex As Exception
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "OnInputPathDetached : " & ex.Message, "", 0)
            End Try
        End Sub

        ''' <summary>
        ''' The checks run in a fixed order: the "Show warning" flag, the existence of inputs, the
        ''' required error columns, drift in upstream columns, and the output shape. Drift does not
        ''' fail this call. It sets "Show warning" and rebuilds the metadata, so the next validation
        ''' reports broken.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            ' Passed ByRef to FireError, and its returned value is not read.
            Dim canContinue As Boolean

            Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "Show warning")

            If Convert.ToBoolean(customProperty.Value) Then
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Upstream components have changed, edit the component to refresh column information.", "", 0)
                Return DTSValidationStatus.VS_ISBROKEN
            End If
            ' Creates the tracking list from ComponentMetaData when this instance has none,
            ' because AreInputColumnsValid and ReinitializeMetaData both depend on it.
            If _virtualInputColumns Is Nothing OrElse _virtualInputColumns.Collection Is Nothing Then
                _virtualInputColumns = New VirtualInputColumns(ComponentMetaData)
            End If

            If ComponentMetaData.InputCollection.Count = 0 Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "You need to connect at least one input.", "", 0, canContinue)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            If Not ValidateInputColumns() Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Input doesn't contain ErrorCode and ErrorColumn columns, or their datatype is not DT_I4.", "", 0, canContinue)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' Runs the local drift check first. If the local check already failed, Or Else skips
            ' the framework's own check.
            If Not AreInputColumnsValid() OrElse Not ComponentMetaData.AreInputColumnsValid Then
                customProperty.Value = True
                ReinitializeMetaData()
            End If

            ' Requires exactly one output with at least one column. Otherwise there would be
            ' nothing for PrimeOutput and ProcessInput to fill.
            If ComponentMetaData.OutputCollection.Count <> 1 OrElse ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count <= 0 Then
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "Output contains 0 column, edit the component to configure output.", "", 0)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            Return MyBase.Validate()
        End Function

        ''' <summary>
        ''' First compares the total number of upstream columns with the number of tracked entries.
        ''' For example, inputs with 5 and 4 columns against 9 tracked entries pass. It then checks
        ''' that each tracked column still exists with the same name, data type and length. Any
        ''' failure, including an exception from a lookup, returns False with a warning.
        ''' </summary>
        Private Function AreInputColumnsValid() As Boolean
            Dim vInputColumnsCount As Integer = 0

            For Each input As IDTSInput100 In ComponentMetaData.InputCollection
                vInputColumnsCount += input.GetVirtualInput().VirtualInputColumnCollection.Count
            Next

            If vInputColumnsCount <> _virtualInputColumns.Collection.Count Then
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, "The number of available columns has changed.", "", 0)
                Return False
            End If

            Try
                For Each vInputColumn As VirtualInputColumn In _virtualInputColumns.Collection
                    Dim oInputColumn As IDTSVirtualInputColumn100 = ComponentMetaData.InputCollection.FindObjectByID(vInputColumn.InputId) _
                        .GetVirtualInput().VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(vInputColumn.InputColumnLineageId)

                    If oInputColumn Is Nothing Then Throw New ApplicationException("The column " & vInputColumn.InputColumnName & " has been deleted.")
                    If Not oInputColumn.Name.Equals(vInputColumn.InputColumnName) Then Throw New ApplicationException("The column " & vInputColumn.InputColumnName & " has been renamed.")
                    If Not oInputColumn.DataType = vInputColumn.DataType Then Throw New ApplicationException("The column " & vInputColumn.InputColumnName & "'s datatype has changed.")
                    If Not oInputColumn.Length = vInputColumn.Length Then Throw New ApplicationException("The column " & vInputColumn.InputColumnName & "'s length has changed.")
                Next
            Catch ex As Exception
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name & ":Validate", "Modification have been detected in input columns : " & ex.ToString, "", 0)
                Return False
            End Try

            Return True
        End Function

        ''' <summary>
        ''' Unattached inputs count as valid. Each attached input must expose both "ErrorCode" and
        ''' "ErrorColumn" as DT_I4, and the names are matched case-sensitively. The first attached
        ''' input that fails stops the loop and makes the result False.
        ''' </summary>
        Private Function ValidateInputColumns() As Boolean
            Dim inputIsValid As Boolean = False

            For Each input As IDTSInput100 In ComponentMetaData.InputCollection
                If Not input.IsAttached Then
                    inputIsValid = True
                Else
                    Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()
                    Dim foundErrorCode As Boolean = False
                    Dim foundErrorColumn As Boolean = False
                    For Each vColumn As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                        ' A column named ErrorCode with another data type is not counted, so the
                        ' input fails the check even though the name is present.
                        If vColumn.Name.Equals("ErrorCode") AndAlso vColumn.DataType = DataType.DT_I4 Then
                            foundErrorCode = True
                        ElseIf vColumn.Name.Equals("ErrorColumn") AndAlso vColumn.DataType = DataType.DT_I4 Then
                            foundErrorColumn = True
                        End If

                        ' Stops scanning this input's columns once both required columns have been
                        ' seen.
                        If foundErrorCode Then
                            If foundErrorColumn Then Exit For
                        End If
                    Next

                    inputIsValid = foundErrorCode AndAlso foundErrorColumn

                    If Not inputIsValid Then Exit For
                End If

            Next

            Return inputIsValid
        End Function


        ''' <summary>
        ''' Existing entries are reconciled first, which drops deleted columns and refreshes types.
        ''' Only then are new upstream columns added, so an entry removed in the first pass is not
        ''' re-added as a duplicate.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()
            ReinitializeVirtualInputColumnsMetaData()
            InitializeVirtualInputColumnsMetaData()

            MyBase.ReinitializeMetaData()
        End Sub

        ''' <summary>
        ''' Adds every upstream column that has no tracked entry with the same input ID and lineage
        ''' ID. The pair is used because lineage IDs are looked up per input. New entries get the
        ''' same alias and read-only usage as in OnInputPathAttached.
        ''' </summary>
        Private Sub InitializeVirtualInputColumnsMetaData()
            For Each input As IDTSInput100 In ComponentMetaData.InputCollection
                Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()
                For Each vInputColumn As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                    Dim vCol As IDTSVirtualInputColumn100 = vInputColumn
                    Dim found As Boolean = False
                    For i As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                        Dim inputColumn As VirtualInputColumn = CType(_virtualInputColumns.Collection(i), VirtualInputColumn)
                        If inputColumn.InputId = input.ID Then
                            If inputColumn.InputColumnLineageId = vCol.LineageID Then
                                found = True
                                Exit For
                            End If
                        End If
                    Next

                    If Not found Then
                        Dim vInputColumn2 As New VirtualInputColumn(input, vCol)
                        _virtualInputColumns.SetUniqueAlias(vInputColumn2)
                        _virtualInputColumns.Collection.Add(vInputColumn2)
                        SetUsageType(input.ID, vInput, vCol.LineageID, DTSUsageType.UT_READONLY)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Any failure while looking up a tracked column marks it as missing. A changed data type
        ''' is copied onto the linked output column, which keeps the typed copy in
        ''' AddColumnsPipeline consistent. Removal is delayed to a second loop because this loop
        ''' walks the collection by index.
        ''' </summary>
        Private Sub ReinitializeVirtualInputColumnsMetaData()
            Dim columnMissing As New List(Of VirtualInputColumn)

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            For i As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                Dim inputcolumn As VirtualInputColumn = DirectCast(_virtualInputColumns.Collection(i), VirtualInputColumn)

                Try
                    Dim input As IDTSInput100 = ComponentMetaData.InputCollection.FindObjectByID(inputcolumn.InputId)
                    Dim oinputUpstreamColumn As IDTSVirtualInputColumn100 = input.GetVirtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(inputcolumn.InputColumnLineageId)
                    If oinputUpstreamColumn Is Nothing Then Throw New ApplicationException("The column " & inputcolumn.InputName & " has been deleted.")
                    inputcolumn.ReInitializeInput(input, oinputUpstreamColumn)
                    If Not inputcolumn.IsSameDataType(oinputUpstreamColumn) Then
                        If inputcolumn.OutputColumnIsUsed Then
                            ' The output column takes the upstream column's type, length,
                            ' precision, scale and code page before the tracked entry is updated,
                            ' so both end up describing the new type.
                            output.OutputColumnCollection.GetOutputColumnByLineageID(inputcolumn.OutputColumnLineageId).SetDataTypeProperties(oinputUpstreamColumn.DataType, oinputUpstreamColumn.Length, oinputUpstreamColumn.Precision, oinputUpstreamColumn.Scale, oinputUpstreamColumn.CodePage)
                        End If
                        inputcolumn.ReInitializeDataType(oinputUpstreamColumn)
                    End If
                Catch ex As Exception
                    ' Whatever exception was caught, the warning reports the column as deleted,
                    ' and the entry is queued for removal.
                    ComponentMetaData.FireWarning(0, ComponentMetaData.Name & ":ReinitializeMetaData", "Modification have been detected in input columns : The column " & _
                        inputcolumn.InputColumnName & " has been deleted.", "", 0)
                    columnMissing.Add(inputcolumn)
                    Continue For
                End Try
            Next

            ' Removes the linked output column before the tracked entry, so no output column is
            ' left pointing at a column that no longer exists.
            For Each inputColumn As VirtualInputColumn In columnMissing
                If inputColumn.OutputColumnIsUsed Then
                    output.OutputColumnCollection.RemoveObjectByID(inputColumn.OutputColumnId)
                End If
                _virtualInputColumns.Collection.Remove(inputColumn)
            Next
        End Sub

        ''' <summary>
        ''' Order matters here. The flags and columnInfos do not depend on buffers, but both index
        ''' passes write into the _virtualInputColumns entries that ProcessInput later reads.
        ''' </summary>
        Public Overrides Sub PreExecute()
            MyBase.PreExecute()

            ' Count minus one leaves out the spare unattached input that OnInputPathAttached
            ' always adds. For example, two connected error paths give Count 3, so the counter
            ' starts at 2.
            _remainingUpstreamComponents = ComponentMetaData.InputCollection.Count - 1
            _rowCount = 0
            'Get usage column properties
            AddErrorCode = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Error Code", True))
            AddErrorColumn = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Error Column", True))
            AddErrorDescription = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Error Description", True))
            AddComponentName = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Component Name", True))
            AddColumnName = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Column Name", True))
            AddColumnType = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Column Type", False))
            AddColumnLength = Convert.ToBoolean(SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, "Add Column Length", False))

            'Cache additional column information to simplify and speed up the data transformation at runtime
            SetupColumnInformations()

            'get input/output error columns index
            GetVirtualInputColumnIndexes()

            ' get columns indexes from the output buffer
            GetBufferColumnIndexes()

        End Sub

        ''' <summary>
        ''' Matches output columns by name to the fixed EOD_ fields. Every other output column is
        ''' treated as a pass-through copy and matched by lineage ID to a tracked entry, which then
        ''' stores its OutputBufferIndex.
        ''' </summary>
        Private Sub GetBufferColumnIndexes()
            With ComponentMetaData.OutputCollection(0)
                'Initialize to -1 because 0 is a valid column index
                _outputErrorCodeBufferIndex = -1
                _outputErrorColumnBufferIndex = -1
                _outputDescriptionBufferIndex = -1
                _outputComponentNameBufferIndex = -1
                _outputColumnNameBufferIndex = -1
                _outputColumnTypeBufferIndex = -1
                _outputColumnLengthBufferIndex = -1

                For i As Integer = 0 To .OutputColumnCollection.Count - 1
                    Dim outputColumnTemp = ComponentMetaData.OutputCollection(0).OutputColumnCollection(i)
                    ' The index is looked up in the output's own buffer, which is separate from
                    ' the input buffers because the output is asynchronous.
                    Dim columnIndex As Integer = BufferManager.FindColumnByLineageID(.Buffer, outputColumnTemp.LineageID)
                    If outputColumnTemp.Name.Equals("EOD_ErrorCode") Then
                        _outputErrorCodeBufferIndex = columnIndex
                    ElseIf outputColumnTemp.Name.Equals("EOD_ErrorColumn") Then
                        _outputErrorColumnBufferIndex = columnIndex
                    ElseIf outputColumnTemp.Name.Equals("EOD_ErrorDescription") Then
                        _outputDescriptionBufferIndex = columnIndex
                    ElseIf outputColumnTemp.Name.Equals("EOD_ComponentName") Then
                        _outputComponentNameBufferIndex = columnIndex
                    ElseIf outputColumnTemp.Name.Equals("EOD_ColumnName") Then
                        _outputColumnNameBufferIndex = columnIndex
                    ElseIf outputColumnTemp.Name.Equals("EOD_ColumnType") Then
                        _outputColumnTypeBufferIndex = columnIndex
                    ElseIf outputColumnTemp.Name.Equals("EOD_ColumnLengh") Then
                        _outputColumnLengthBufferIndex = columnIndex
                    Else
                        ' Only the first tracked entry whose OutputColumnLineageId matches
                        ' receives the index.
                        For columnNO As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                            Dim col As VirtualInputColumn = CType(_virtualInputColumns.Collection(columnNO), VirtualInputColumn)
                            If outputColumnTemp.LineageID = col.OutputColumnLineageId Then
                                col.OutputBufferIndex = columnIndex
                                Exit For
                            End If
                        Next
                    End If
                Next
            End With
        End Sub

        ''' <summary>
        ''' For each input, finds the buffer positions of ErrorCode and ErrorColumn by name and
        ''' stores them at that input's position. It also sets InputBufferIndex on the tracked entry
        ''' with the same input ID and lineage ID.
        ''' </summary>
        Private Sub GetVirtualInputColumnIndexes()

            ' ReDim sizes both arrays to the current number of inputs, so every index that
            ' ProcessInput computes with GetObjectIndexByID has a slot.
            ReDim _inputsErrorCodeBufferIndex(ComponentMetaData.InputCollection.Count - 1)
            ReDim _inputsErrorColumnBufferIndex(ComponentMetaData.InputCollection.Count - 1)
            For i As Integer = 0 To ComponentMetaData.InputCollection.Count - 1
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(i)
                Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput()
                Dim errorCodeColumnIndex As Integer = -1
                Dim errorColumnColumnIndex As Integer = -1

                For vColumnNO As Integer = 0 To vInput.VirtualInputColumnCollection.Count - 1
                    Dim vColumn As IDTSVirtualInputColumn100 = vInput.VirtualInputColumnCollection(vColumnNO)
                    ' Uses input.Buffer, so each index is valid only for buffers delivered to this
                    ' particular input.
                    Dim columnIndex As Integer = BufferManager.FindColumnByLineageID(input.Buffer, vColumn.LineageID)
                    If vColumn.Name.Equals("ErrorCode") Then
                        errorCodeColumnIndex = columnIndex
                    ElseIf vColumn.Name.Equals("ErrorColumn") Then
                        errorColumnColumnIndex = columnIndex
                    End If

                    Dim x As Integer = 0
                    While x < _virtualInputColumns.Collection.Count
                        Dim inputCol As VirtualInputColumn = CType(_virtualInputColumns.Collection(x), VirtualInputColumn)
                        If input.ID = inputCol.InputId Then
                            If vColumn.LineageID = inputCol.InputColumnLineageId Then
                                inputCol.InputBufferIndex = columnIndex
                                Exit While
                            End If
                        End If

                        x += 1

                    End While
                Next
                _inputsErrorCodeBufferIndex(i) = errorCodeColumnIndex
                _inputsErrorColumnBufferIndex(i) = errorColumnColumnIndex
            Next

        End Sub

        ''' <summary>
        ''' Parses records such as "#12:Name:DT_STR:50;#15:Id:DT_I4:0;". The trailing ";" gives
        ''' three pieces, so Length - 2 keeps indexes 0 to 1. An empty value splits into one empty
        ''' piece, which gives a zero-length array. Any malformed record fires three errors and
        ''' throws, which fails PreExecute.
        ''' </summary>
        Private Sub SetupColumnInformations()

            Dim value As Object = SharedMethods.GetCustomPropertyValueInCollection(ComponentMetaData.CustomPropertyCollection, _
                    "Input Lineage ID", String.Empty)

            Try
                Dim infoTemp As String() = DirectCast(value, String).Split(";")
                ReDim columnInfos(infoTemp.Length - 2)

                For x As Integer = 0 To infoTemp.Length - 2
                    Dim singlevalue As String() = infoTemp(x).Split(":")
                    columnInfos(x) = New Global.ZENMEFEN.TaskFactory.ErrorOutputDescription.ColumnInfo()

                    ' Removes the "#" marker added for ContainsID before parsing. A non-numeric
                    ' lineage ID or length throws into the Catch block below.
                    columnInfos(x).LineageID = Integer.Parse(singlevalue(0).Replace("#", ""))
                    columnInfos(x).Name = singlevalue(1)
                    ' The data type is stored as the raw text from the property.
                    ' AddErrorContextToOut writes it out as a string.
                    columnInfos(x).DataType = singlevalue(2)
                    columnInfos(x).Length = Int32.Parse(singlevalue(3).Replace("#", ""))
                Next
            Catch ex As Exception
                Dim cancel As Boolean
                ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                    "Bad 'Input Lineage ID' property, component's interface need to be open to initialize this property.", "", 0, cancel)
                ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                   ex.Message, "", 0, cancel)
                ComponentMetaData.FireError(0, ComponentMetaData.Name, _
                    ex.StackTrace, "", 0, cancel)
                Throw New ApplicationException("Bad 'Input Lineage ID' property.")
            End Try

        End Sub

        ''' <summary>
        ''' The single asynchronous output's buffer is kept for ProcessInput. If no buffer is
        ''' supplied, the field keeps its previous value.
        ''' </summary>
        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs As Integer(), ByVal buffers As PipelineBuffer())
            If buffers.Length = 0 Then Return
            _outputBuffer = buffers(0)
        End Sub

        ''' <summary>
        ''' Handles one buffer from one error input. Every input row produces exactly one output
        ''' row, which is filled with the error code and description, the error context, and any
        ''' pass-through columns that belong to that input.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            Try
                Dim inputIndex As Integer = ComponentMetaData.InputCollection.GetObjectIndexByID(inputID)
                ' A -1 index would make the array lookups below meaningless, so this input is
                ' rejected outright.
                If inputIndex = -1 Then Throw New ApplicationException("Invalid input index")

                'access to content of Error Input columns
                Dim errorCodeInputColumnBufferIndex As Integer = _inputsErrorCodeBufferIndex(inputIndex)
                Dim errorColumnInputColumnBufferIndex As Integer = _inputsErrorColumnBufferIndex(inputIndex)

                ' Both columns are required for every row, so a missing index stops processing
                ' before any row is added.
                If errorCodeInputColumnBufferIndex = -1 OrElse errorColumnInputColumnBufferIndex = -1 Then
                    Throw New ApplicationException("Invalid error column index")
                End If

                While buffer.NextRow()
                    _outputBuffer.AddRow()
                    _rowCount += 1

                    'add error code in _outputErrorCodeBufferIndex
                    AddErrorCodeToOut(errorCodeInputColumnBufferIndex, buffer)

                    ' add error column id in _outputErrorColumnBufferIndex
                    ' add column specific information 
                    AddErrorContextToOut(inputID, errorColumnInputColumnBufferIndex, buffer)

                    'add columns that want output Index != -1
                    For i As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                        AddColumnsPipeline(inputID, buffer, i)
                    Next
                End While

                ' Each input signals its end of rowset once. With two connected inputs the counter
                ' goes 2, 1, 0, and the output's end of rowset is set only when the last input
                ' finishes.
                If buffer.EndOfRowset Then
                    _remainingUpstreamComponents -= 1
                    If _remainingUpstreamComponents <= 0 Then
                        _outputBuffer.SetEndOfRowset()
                    End If
                End If
            Catch ex As Exception
                ' The message and the stack trace are reported as separate errors, and the new
                ' exception makes the data flow fail.
                ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.Message, String.Empty, 0, Nothing)
                ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.StackTrace, String.Empty, 0, Nothing)
                Throw New ApplicationException("Could Not Process Input")
            End Try
        End Sub

        ''' <summary>
        ''' A null ErrorColumn skips everything here, including the component name. A value of 0
        ''' writes "[NonColumnSpecificError]" as the column name. Any other value is looked up in
        ''' columnInfos by lineage ID, and nothing is written when no entry matches.
        ''' </summary>
        Private Sub AddErrorContextToOut(ByVal inputID As Integer, ByVal errorColumnInputColumnBufferIndex As Integer, ByVal buffer As PipelineBuffer)
            If buffer.IsNull(errorColumnInputColumnBufferIndex) Then Return

            Dim value As Integer = buffer.GetInt32(errorColumnInputColumnBufferIndex)

            If AddErrorColumn AndAlso _outputErrorColumnBufferIndex <> -1 Then
                _outputBuffer.SetInt32(_outputErrorColumnBufferIndex, value)
            End If

            ' The columnInfos lookup runs only when at least one of name, type or length is both
            ' enabled and present in the output.
            If (AddColumnName AndAlso _outputColumnNameBufferIndex <> -1) OrElse _
                (AddColumnType AndAlso _outputColumnTypeBufferIndex <> -1) OrElse _
                (AddColumnLength AndAlso _outputColumnLengthBufferIndex <> -1) Then

                If value = 0 Then
                    If AddColumnName AndAlso _outputColumnNameBufferIndex <> -1 Then
                        _outputBuffer.SetString(_outputColumnNameBufferIndex, "[NonColumnSpecificError]")
                    End If
                Else
                    Dim x As Integer = 0
                    ' Without an Exit For, x ends at columnInfos.Length. The check below uses that
                    ' to detect that no entry matched.
                    For x = 0 To columnInfos.Length - 1
                        If columnInfos(x).LineageID = value Then Exit For
                    Next x

                    If x < columnInfos.Length Then
                        If AddColumnName AndAlso _outputColumnNameBufferIndex <> -1 Then
                            _outputBuffer.SetString(_outputColumnNameBufferIndex, columnInfos(x).Name)
                        End If

                        If AddColumnType AndAlso _outputColumnTypeBufferIndex <> -1 Then
                            _outputBuffer.SetString(_outputColumnTypeBufferIndex, columnInfos(x).DataType)
                        End If

                        If AddColumnLength AndAlso _outputColumnLengthBufferIndex <> -1 Then
                            _outputBuffer.SetInt32(_outputColumnLengthBufferIndex, columnInfos(x).Length)
                        End If
                    End If

                End If

            End If

            ' Takes the upstream component name from the first tracked ErrorCode column of this
            ' input. ValidateInputColumns makes every attached input carry an ErrorCode column.
            If AddComponentName AndAlso _outputComponentNameBufferIndex <> -1 Then
                For columnNO As Integer = 0 To _virtualInputColumns.Collection.Count - 1
                    Dim vInputColumn As VirtualInputColumn = CType(_virtualInputColumns.Collection(columnNO), VirtualInputColumn)
                    If inputID = vInputColumn.InputId Then
                        If vInputColumn.InputColumnName.Equals("ErrorCode") Then
                            _outputBuffer.SetString(_outputComponentNameBufferIndex, vInputColumn.InputColumnUpstreamComponentName)
                            Exit For
                        End If
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' A null ErrorCode leaves both the code and the description unwritten. The description
        ''' comes from ComponentMetaData.GetErrorDescription with CRLFs removed. If that call
        ''' throws, "Error undefined" is written instead.
        ''' </summary>
        Private Sub AddErrorCodeToOut(ByVal errorCodeInputColumnBufferIndex As Integer, ByVal buffer As PipelineBuffer)
            If buffer.IsNull(errorCodeInputColumnBufferIndex) Then Return

            Dim value As Integer = buffer.GetInt32(errorCodeInputColumnBufferIndex)

            If AddErrorCode AndAlso _outputErrorCodeBufferIndex <> -1 Then
                _outputBuffer.SetInt32(_outputErrorCodeBufferIndex, value)
            End If

            If AddErrorDescription AndAlso _outputDescriptionBufferIndex <> -1 Then
                Dim description As String

                Try
                    description = ComponentMetaData.GetErrorDescription(value).Replace(vbCrLf, "")
                Catch ex As Exception
                    description = "Error undefined"
                End Try

                _outputBuffer.SetString(_outputDescriptionBufferIndex, description)
            End If
        End Sub

        ''' <summary>
        ''' Copies one tracked column into the current output row. The copy is skipped when the
        ''' column belongs to another input, has no used output column, or has no output buffer
        ''' index.
        ''' </summary>
        Private Sub AddColumnsPipeline(ByVal inputID As Integer, ByVal buffer As PipelineBuffer, ByVal i As Integer)
            Dim icolumn As VirtualInputColumn = CType(_virtualInputColumns.Collection(i), VirtualInputColumn)
            ' The last test, "Not ... <> -1", is True exactly when the output buffer index is -1.
            If inputID <> icolumn.InputId OrElse Not icolumn.OutputColumnIsUsed OrElse Not icolumn.OutputBufferIndex <> -1 Then
                Return
            End If
            'Copy the content between the two columns
            If icolumn.InputBufferIndex <> -1 Then
                Try
                    ' The tracked DataType picks the typed getter and setter, so both buffer
                    ' columns must share that type. ReinitializeVirtualInputColumnsMetaData keeps
                    ' them aligned.
                    Select Case icolumn.DataType
                        Case DataType.DT_IMAGE, DataType.DT_TEXT, DataType.DT_NTEXT
                            ' Reads the whole blob, with its length narrowed by CInt, and appends
                            ' it to the output column in one call.
                            _outputBuffer.AddBlobData(icolumn.OutputBufferIndex, buffer.GetBlobData(icolumn.InputBufferIndex, 0, CInt(buffer.GetBlobLength(icolumn.InputBufferIndex))))
                        Case DataType.DT_BOOL
                            _outputBuffer.SetBoolean(icolumn.OutputBufferIndex, buffer.GetBoolean(icolumn.InputBufferIndex))
                        Case DataType.DT_BYTES
                            _outputBuffer.SetBytes(icolumn.OutputBufferIndex, buffer.GetBytes(icolumn.InputBufferIndex))
                        Case DataType.DT_CY, DataType.DT_DECIMAL, DataType.DT_NUMERIC
                            _outputBuffer.SetDecimal(icolumn.OutputBufferIndex, buffer.GetDecimal(icolumn.InputBufferIndex))
                        Case DataType.DT_DATE, DataType.DT_DBTIMESTAMP
                            _outputBuffer.SetDateTime(icolumn.OutputBufferIndex, buffer.GetDateTime(icolumn.InputBufferIndex))
                        Case DataType.DT_DBTIMESTAMP2
                            _outputBuffer.SetDateTime(icolumn.OutputBufferIndex, buffer.GetDateTime(icolumn.InputBufferIndex))
                        Case DataType.DT_DBTIME2
                            _outputBuffer.SetTime(icolumn.OutputBufferIndex, buffer.GetTime(icolumn.InputBufferIndex))
                        Case DataType.DT_DBTIMESTAMPOFFSET
                            _outputBuffer.SetDateTimeOffset(icolumn.OutputBufferIndex, buffer.GetDateTimeOffset(icolumn.InputBufferIndex))
                        Case DataType.DT_DBDATE
                            _outputBuffer.SetDate(icolumn.OutputBufferIndex, buffer.GetDate(icolumn.InputBufferIndex))
                        Case DataType.DT_DBTIME
                            _outputBuffer.SetTime(icolumn.OutputBufferIndex, buffer.GetTime(icolumn.InputBufferIndex))
                        Case DataType.DT_GUID
                            _outputBuffer.SetGuid(icolumn.OutputBufferIndex, buffer.GetGuid(icolumn.InputBufferIndex))
                        Case DataType.DT_I1
                            _outputBuffer.SetSByte(icolumn.OutputBufferIndex, buffer.GetSByte(icolumn.InputBufferIndex))
                        Case DataType.DT_I2
                            _outputBuffer.SetInt16(icolumn.OutputBufferIndex, buffer.GetInt16(icolumn.InputBufferIndex))
                        Case DataType.DT_I4
                            _outputBuffer.SetInt32(icolumn.OutputBufferIndex, buffer.GetInt32(icolumn.InputBufferIndex))
                        Case DataType.DT_I8
                            _outputBuffer.SetInt64(icolumn.OutputBufferIndex, buffer.GetInt64(icolumn.InputBufferIndex))
                        Case DataType.DT_R4
                            _outputBuffer.SetSingle(icolumn.OutputBufferIndex, buffer.GetSingle(icolumn.InputBufferIndex))
                        Case DataType.DT_R8
                            _outputBuffer.SetDouble(icolumn.OutputBufferIndex, buffer.GetDouble(icolumn.InputBufferIndex))
                        Case DataType.DT_STR, DataType.DT_WSTR
                            _outputBuffer.SetString(icolumn.OutputBufferIndex, buffer.GetString(icolumn.InputBufferIndex))
                        Case DataType.DT_UI1
                            _outputBuffer.SetByte(icolumn.OutputBufferIndex, buffer.GetByte(icolumn.InputBufferIndex))
                        Case DataType.DT_UI2
                            _outputBuffer.SetUInt16(icolumn.OutputBufferIndex, buffer.GetUInt16(icolumn.InputBufferIndex))
                        Case DataType.DT_UI4
                            _outputBuffer.SetUInt32(icolumn.OutputBufferIndex, buffer.GetUInt32(icolumn.InputBufferIndex))
                        Case DataType.DT_UI8
                            _outputBuffer.SetUInt64(icolumn.OutputBufferIndex, buffer.GetUInt64(icolumn.InputBufferIndex))
                        Case DataType.DT_NULL
                            _outputBuffer.SetNull(icolumn.OutputBufferIndex)
                        ' Types not listed above fall back to the buffer's untyped default
                        ' indexer.
                        Case Else
                            _outputBuffer(icolumn.OutputBufferIndex) = buffer(icolumn.InputBufferIndex)
                    End Select
                Catch ex As Exception
                    _outputBuffer.SetNull(icolumn.OutputBufferIndex)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Reports the number of output rows added across all inputs before the base cleanup runs.
        ''' </summary>
        Public Overrides Sub PostExecute()
            Dim cancel As Boolean = False
            ComponentMetaData.FireInformation(0, ComponentMetaData.Name, "Component " & Chr(34) & ComponentMetaData.Name & Chr(34) & " wrote " & _
                _rowCount.ToString & " rows.", String.Empty, 0, cancel)
            MyBase.PostExecute()
        End Sub

    End Class
End Namespace
