' Implements a synchronous pipeline transform that tests input column values against per-column
' regular expressions and writes each result into a Boolean output column named after the input
' column with an "_IsValid" suffix. At design time, OnInputPathAttached and ReinitializeMetaData
' select upstream columns read-only through SetUsageType, which attaches the RegEx, RegExName,
' RegExID and ValidatorColumnOutputID properties. RemoveAndAddValidatorColumnsToOutput then
' rebuilds one Boolean output column per input column with a non-blank pattern, and stores that
' column's lineage ID back on the input column. At run time PreExecute must run before
' ProcessInput: it folds the component-level option flags into one RegexOptions value, compiles
' each pattern and caches buffer indexes in the _mColumns list. ProcessInput then walks every row,
' sets each validator flag and directs the row to the single output.
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities

Namespace DataValidationTransform

''' <summary>
''' CurrentVersion in this attribute is read back through reflection by SetComponentVersion and
''' GetComponentVersion, so raising it makes PerformUpgrade treat saved metadata with a lower
''' version as needing upgrade.
''' </summary>
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent(DisplayName:="TF Data Validation Transform", _
                      Description:="The Data Validation Transform will use Regular Expression to validate the data from the input.", _
                      UITypeName:="ZENMEFEN.TaskFactory.DataValidationTransform.UI.DataValidationUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
                      CurrentVersion:=2, _
                      IconResource:="ZENMEFEN.TaskFactory.DataValidation.ico", _
                      ComponentType:=ComponentType.Transform)> _
Public Class DataValidation
    Inherits Microsoft.SqlServer.Dts.Pipeline.PipelineComponent

    ''' <summary>
    ''' Per-column run-time cache, built once in PreExecute so that ProcessInput does no metadata
    ''' lookups per row. Both index fields are positions in the input buffer, which for this
    ''' synchronous output also holds the added Boolean columns.
    ''' </summary>
    Private Structure ColumnInfo
        Dim BufferIndex As Integer
        Dim Name As String
        ''' <summary>
        ''' Built with the combined options from PreExecute; it is created even for an empty
        ''' pattern, so HasRegEx, not a null check, decides whether the column is tested.
        ''' </summary>
        Dim RegEx As Regex
        ''' <summary>
        ''' True for DT_TEXT and DT_NTEXT, whose values must be read as byte arrays and decoded with
        ''' CodePage instead of read through the buffer indexer.
        ''' </summary>
        Dim IsBlob As Boolean
        Dim CodePage As Integer
        Dim BufferIndexOfValidatorColumn As Integer
        ''' <summary>
        ''' True only when the pattern string is non-empty; ProcessInput skips columns where this is
        ''' False and never writes their validator index.
        ''' </summary>
        Dim HasRegEx As Boolean
    End Structure
    ''' <summary>
    ''' Holds boxed ColumnInfo values, one per input column in InputColumnCollection order,
    ''' including columns that have no pattern.
    ''' </summary>
    Private _mColumns As ArrayList
    ''' <summary>
    ''' Set in PreExecute when the component name ends with "--DEBUG"; while False,
    ''' ComponentFireInformation emits nothing.
    ''' </summary>
    Private _mDebugMode As Boolean = False
    ''' <summary>
    ''' Cached in PreExecute because DirectRow needs the output ID for every row.
    ''' </summary>
    Private _mOutputID As Integer = 0

    '***************************************************************************
    '                            Design Time Methods                            '
    '                                                                           '
    '***************************************************************************

    Public Overrides Sub ProvideComponentProperties()

        ' Starting from empty metadata keeps repeated calls from duplicating inputs, outputs or
        ' custom properties.
        MyBase.RemoveAllInputsOutputsAndCustomProperties()

        ComponentMetaData.UsesDispositions = True

        ComponentMetaData.Name = "TF Data Validation Transform"
        ComponentMetaData.Description = "The Data Validation Transform will use Regular Expression to validate the data from the input."
        ComponentMetaData.ContactInfo = "Data Validation Transform;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example"

        ' The property names created here must match the names PreExecute reads; the option flags
        ' start with IgnoreCase, IgnorePatternWhitespace and CultureInvariant on, and Multiline
        ' and Singleline off.
        CreateCustomProperties()

        MyBase.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

        ' Stamps the current attribute version, so PerformUpgrade finds nothing to upgrade on a
        ' newly created component.
        Me.SetComponentVersion()

        'Add Input
        Dim pipelineInput As IDTSInput100 = MyBase.ComponentMetaData.InputCollection.New()
        pipelineInput.Name = "Input"
        ' Error rows on this input fail the component rather than being redirected.
        pipelineInput.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        'Add Output
        Dim pipelineOutput As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New()
        pipelineOutput.Name = "Validated Output"
        pipelineOutput.IsErrorOut = False
        ' Because the output is synchronous with the input, output rows are the input buffer rows,
        ' and the validator columns added later become extra columns in that same buffer.
        pipelineOutput.SynchronousInputID = MyBase.ComponentMetaData.InputCollection(0).ID
        ' In an exclusion group, a row reaches the output only when it is directed there, which is
        ' why ProcessInput calls DirectRow for each row.
        pipelineOutput.ExclusionGroup = 1

    End Sub

    ''' <summary>
    ''' Each property is created at component level and later read by name in PreExecute; renaming
    ''' one here without changing PreExecute leaves that setting unread.
    ''' </summary>
    Private Sub CreateCustomProperties()
        SharedMethods.CreateCustomProperty(ComponentMetaData, "COLUMN_MAPPINGS", String.Empty, "", "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "CustomExpressions", String.Empty, "", "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "EXPRESSION_IGNORE_CASE", String.Empty, True, "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "EXPRESSION_IGNORE_WHITESPACE", String.Empty, True, "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "EXPRESSION_MULTILINE", String.Empty, False, "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "EXPRESSION_SINGLELINE", String.Empty, False, "", True)
        SharedMethods.CreateCustomProperty(ComponentMetaData, "EXPRESSION_CULTURE_INVARIANT", String.Empty, True, "", True)
    End Sub

    ''' <summary>
    ''' Copies CurrentVersion from the class attribute (2) into the metadata so that saved packages
    ''' record which version wrote them.
    ''' </summary>
    Private Sub SetComponentVersion()

        Dim att As DtsPipelineComponentAttribute
        Dim t As Type = Me.GetType()
        att = DirectCast(Attribute.GetCustomAttribute(t, GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)

        ComponentMetaData.Version = att.CurrentVersion

    End Sub

    ''' <summary>
    ''' Only defers to the base class; a synchronous output has no buffers of its own to fill.
    ''' </summary>
    Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)

        MyBase.PrimeOutput(outputs, outputIDs, buffers)

    End Sub

    Public Overrides Sub PostExecute()
        MyBase.PostExecute()
    End Sub

    ''' <summary>
    ''' The checks run in order: exactly one input, at least one selected column, valid lineage IDs,
    ''' then every selectable upstream column selected. For example, if the user unselects one
    ''' DT_STR column, the result is VS_NEEDSNEWMETADATA, and the designer's ReinitializeMetaData
    ''' reselects it.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus

        Dim input As IDTSInput100

        If ComponentMetaData.InputCollection.Count <> 1 Then
            Dim fireAgain As Boolean
            ComponentMetaData.FireError(7, ComponentMetaData.Name, "Incorrect number of inputs", "", 0, fireAgain)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        input = ComponentMetaData.InputCollection(0)

        If input.InputColumnCollection.Count = 0 Then
            Dim fireAgain As Boolean
            ComponentMetaData.FireError(7, ComponentMetaData.Name, "Valid input source is missing.", "", 0, fireAgain)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ' Stale lineage IDs request new metadata, so ReinitializeMetaData can remove the invalid
        ' columns rather than the component being marked broken.
        If Not ComponentMetaData.AreInputColumnsValid Then
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        Dim vInput As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput
        ' Every upstream column other than DT_IMAGE and DT_NTEXT must also be an input column. A
        ' single unselected one sends the component back for new metadata.
        For Each vCol As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
            Dim vColUsed As Boolean = False
            For Each col As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                If col.LineageID = vCol.LineageID Then
                    vColUsed = True
                    Exit For
                End If
            Next
            ' DT_IMAGE and DT_NTEXT upstream columns may stay unselected without triggering a
            ' metadata refresh.
            If Not vColUsed AndAlso vCol.DataType <> DataType.DT_IMAGE AndAlso vCol.DataType <> DataType.DT_NTEXT Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If
        Next

        Return MyBase.Validate
    End Function

    ''' <summary>
    ''' The steps are cumulative by saved version: version 0 receives both changes, version 1 only
    ''' the CustomExpressions property, and version 2 neither.
    ''' </summary>
    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
        Dim currentVersion As Integer = GetComponentVersion()

        If ComponentMetaData.Version = 0 Then
            For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                ' Marks the stored value as an ID, so the pipeline treats ValidatorColumnOutputID
                ' as holding a lineage ID, the way SetUsageType sets it for new columns.
                If Not (inputColumn.CustomPropertyCollection("ValidatorColumnOutputID")) Is Nothing Then
                    inputColumn.CustomPropertyCollection("ValidatorColumnOutputID").ContainsID = True
                End If
            Next
        End If

        If ComponentMetaData.Version <= 1 Then
            SharedMethods.CreateCustomProperty(ComponentMetaData, "CustomExpressions", String.Empty, String.Empty, "", True)
        End If

        ' The version is only ever raised here, never lowered.
        If (ComponentMetaData.Version < currentVersion) Then ComponentMetaData.Version = currentVersion

    End Sub

    ''' <summary>
    ''' Uses the same reflection lookup as SetComponentVersion but returns the value instead of
    ''' storing it.
    ''' </summary>
    Private Function GetComponentVersion() As Integer
        Dim att As DtsPipelineComponentAttribute
        Dim t As Type = Me.GetType()
        att = DirectCast(Attribute.GetCustomAttribute(t, GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)

        Return att.CurrentVersion
    End Function

    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

        Try

            ' Passed by reference as the fireAgain flag of the debug messages below.
            Dim compileHasBeenCalled As Boolean = False

            While buffer.NextRow
                'validatorColumn
                For columnCount As Integer = 0 To _mColumns.Count - 1

                    ' Unboxes a copy of the cached ColumnInfo; changes to info would not reach
                    ' _mColumns.
                    Dim info As ColumnInfo = DirectCast(_mColumns(columnCount), ColumnInfo)

                    Dim name As String = info.Name

                    If info.HasRegEx Then

                        Dim value As String

                        ' A null cell never reaches the regex; its validator column is set to
                        ' False below.
                        If Not buffer.IsNull(info.BufferIndex) Then
                            ' A blob value is read as its full byte length and decoded with the
                            ' cached code page, so DT_NTEXT is decoded as UTF-16 and DT_TEXT with
                            ' the column's own code page.
                            If info.IsBlob Then
                                Dim codePage As Integer = info.CodePage
                                Dim blobLengthLong As UInteger = buffer.GetBlobLength(info.BufferIndex)
                                ' GetBlobData takes an Integer length, so a blob longer than
                                ' Int32.MaxValue bytes throws, which the Catch block reports
                                ' before failing the component.
                                If (blobLengthLong < 0) OrElse (blobLengthLong > Int32.MaxValue) Then
                                    Throw New Exception("GetBlobLength out of range, Min & Max Int32.")
                                End If
                                Dim blobLength As Integer = Convert.ToInt32(blobLengthLong)
                                Dim blobData As Byte() = buffer.GetBlobData(info.BufferIndex, 0, blobLength)
                                value = Text.Encoding.GetEncoding(codePage).GetString(blobData, 0, blobLength)
                            Else
                                ' Non-blob values are converted with ToString and trimmed, while
                                ' blob text is not trimmed. For example, with the pattern "^\d+$"
                                ' the value " 42 " becomes "42" and matches.
                                value = buffer(info.BufferIndex).ToString().Trim()
                            End If
                        Else
                            value = Nothing
                        End If

                        If (Not value Is Nothing) Then
                            ComponentFireInformation(0, ComponentMetaData.Name + " - ProcessInput", "RegEx on Column " + name + " = " + info.RegEx.ToString() + " - Buffer Index: " + CStr(info.BufferIndex), "", 0, compileHasBeenCalled)
                            ComponentFireInformation(0, ComponentMetaData.Name + " - ProcessInput", "BufferIndexOfValidatorColumn:" + CStr(info.BufferIndexOfValidatorColumn), "", 0, compileHasBeenCalled)
                            ' IsMatch succeeds if any part of the value matches, so only patterns
                            ' anchored with ^ and $ test the whole value.
                            buffer.SetBoolean(info.BufferIndexOfValidatorColumn, info.RegEx.IsMatch(value))
                        Else
                            buffer.SetBoolean(info.BufferIndexOfValidatorColumn, False)
                        End If

                    End If
                Next

                ' Every row is directed to the output whether or not it passed; failed rows carry
                ' False in their validator columns rather than being filtered out.
                buffer.DirectRow(_mOutputID)

            End While
        Catch ex As Exception
            FireError(50, "ProcessInput", ex.ToString)
            Throw New PipelineComponentHResultException("ProcessInput failed: " & ex.Message, -1)
        End Try
    End Sub

    Public Overrides Sub PreExecute()

        Try

            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                _mDebugMode = True
            End If

            _mOutputID = ComponentMetaData.OutputCollection(0).ID

            ' Compiled is always set, and each enabled flag is ORed in. With the defaults, the
            ' pattern "^ abc $" is read as "^abc$" because pattern whitespace is ignored, and it
            ' matches "ABC" because case is ignored.
            Dim options As RegexOptions = RegexOptions.Compiled

            Dim IgnoreCaseProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_IGNORE_CASE")
            ' A missing or null property leaves the flag off; a value that Convert.ToBoolean
            ' cannot parse throws, and the Catch block reports it and stops execution.
            If Not IgnoreCaseProperty Is Nothing AndAlso _
                Not IgnoreCaseProperty.Value Is Nothing AndAlso _
                Convert.ToBoolean(IgnoreCaseProperty.Value) Then
                options = options Or RegexOptions.IgnoreCase
            End If

            Dim IgnoreWhitespaceProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_IGNORE_WHITESPACE")
            If Not IgnoreWhitespaceProperty Is Nothing AndAlso _
                Not IgnoreWhitespaceProperty.Value Is Nothing AndAlso _
                Convert.ToBoolean(IgnoreWhitespaceProperty.Value) Then
                options = options Or RegexOptions.IgnorePatternWhitespace
            End If

            Dim IsMultilineProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_MULTILINE")
            If Not IsMultilineProperty Is Nothing AndAlso _
                Not IsMultilineProperty.Value Is Nothing AndAlso _
                Convert.ToBoolean(IsMultilineProperty.Value) Then
                options = options Or RegexOptions.Multiline
            End If

            Dim IsSinglelineProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_SINGLELINE")
            If Not IsSinglelineProperty Is Nothing AndAlso _
                Not IsSinglelineProperty.Value Is Nothing AndAlso _
                Convert.ToBoolean(IsSinglelineProperty.Value) Then
                options = options Or RegexOptions.Singleline
            End If

            Dim IsCultureInvariantProperty As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_CULTURE_INVARIANT")
            If Not IsCultureInvariantProperty Is Nothing AndAlso _
                Not IsCultureInvariantProperty.Value Is Nothing AndAlso _
                Convert.ToBoolean(IsCultureInvariantProperty.Value) Then
                options = options Or RegexOptions.CultureInvariant
            End If

            ' Sized to the input column count, since every input column gets one entry.
            _mColumns = New ArrayList(ComponentMetaData.InputCollection(0).InputColumnCollection.Count)

            For Each y_Column As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

                ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("Creating CurrentInfo for {0} .", y_Column.Name), "", 0, False)

                Dim currentInfo As New ColumnInfo
                currentInfo.Name = y_Column.Name
                ' Input columns are located in the buffer by lineage ID, because buffer positions
                ' are not the same as collection positions.
                currentInfo.BufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, y_Column.LineageID)

                ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("Creating RegEx for {0} .", y_Column.Name), "", 0, False)

                ' An invalid pattern makes the Regex constructor throw, so execution stops here
                ' before any row is processed.
                If Not y_Column.CustomPropertyCollection("RegEx").Value Is Nothing Then
                    Dim regEx As String = y_Column.CustomPropertyCollection("RegEx").Value.ToString()
                    currentInfo.RegEx = New Regex(regEx, options)
                    If regEx.Length > 0 Then
                        currentInfo.HasRegEx = True
                    Else
                        currentInfo.HasRegEx = False
                    End If
                Else
                    currentInfo.HasRegEx = False
                End If

                ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("IsBlog for {0} .", y_Column.Name), "", 0, False)

                ' Only DT_TEXT and DT_NTEXT are treated as blobs; DT_NTEXT always uses the Unicode
                ' code page, and DT_TEXT uses the code page declared on the column.
                If y_Column.DataType = DataType.DT_TEXT OrElse y_Column.DataType = DataType.DT_NTEXT Then
                    currentInfo.IsBlob = True
                    If y_Column.DataType = DataType.DT_NTEXT Then
                        currentInfo.CodePage = Text.Encoding.Unicode.CodePage
                    Else
                        currentInfo.CodePage = y_Column.CodePage
                    End If
                End If


                ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("Creating OutputID for {0} .", y_Column.Name), "", 0, False)

                ' The validator buffer index is looked up only when the property holds a positive
                ' integer; otherwise BufferIndexOfValidatorColumn keeps its Integer default of 0.
                If Not y_Column.CustomPropertyCollection("ValidatorColumnOutputID").Value Is Nothing AndAlso _
                   Not String.IsNullOrEmpty(y_Column.CustomPropertyCollection("ValidatorColumnOutputID").Value.ToString) AndAlso _
                   Convert.ToInt32(y_Column.CustomPropertyCollection("ValidatorColumnOutputID").Value) > 0 Then
                    ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("OutputID for {0} = {1}.", y_Column.Name, y_Column.CustomPropertyCollection("ValidatorColumnOutputID").Value), "", 0, False)
                    currentInfo.BufferIndexOfValidatorColumn = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, _
                        Convert.ToInt32(y_Column.CustomPropertyCollection("ValidatorColumnOutputID").Value))
                End If

                If Not currentInfo.RegEx Is Nothing Then
                    ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("CurrentInfo for {0} created. RegEx = {1}", currentInfo.Name, currentInfo.RegEx.ToString()), "", 0, False)
                Else
                    ComponentFireInformation(0, ComponentMetaData.Name + " - PreExecute", String.Format("CurrentInfo for {0} created.", currentInfo.Name), "", 0, False)
                End If

                ' Adding boxes a copy, and the list order follows InputColumnCollection order.
                _mColumns.Add(currentInfo)

            Next

        Catch ex As Exception
            ' Errors here are reported and then rethrown, which stops execution.
            FireError(0, "PreExecute", ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Forwards to FireInformation only in debug mode, so the per-row messages in ProcessInput cost
    ''' nothing otherwise.
    ''' </summary>
    Private Sub ComponentFireInformation(ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, ByRef fireAgain As Boolean)
        If _mDebugMode Then ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
    End Sub

    ''' <summary>
    ''' Removes invalid columns, reselects unselected upstream columns except DT_IMAGE and DT_NTEXT,
    ''' makes sure each has its custom properties, and then rebuilds the validator output columns.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        If Not ComponentMetaData.AreInputColumnsValid Then ComponentMetaData.RemoveInvalidInputColumns()

        Dim _vInput As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput
        Dim _input As IDTSInput100 = ComponentMetaData.InputCollection(0)
        For Each vCol As IDTSVirtualInputColumn100 In _vInput.VirtualInputColumnCollection
            Dim vColUsed As Boolean = False
            For Each col As IDTSInputColumn100 In _input.InputColumnCollection
                If vCol.LineageID = col.LineageID Then
                    vColUsed = True
                    Exit For
                End If
            Next
            If Not vColUsed AndAlso vCol.DataType <> DataType.DT_IMAGE AndAlso vCol.DataType <> DataType.DT_NTEXT Then
                Dim inputCol As IDTSInputColumn100
                ' SetUsageType already creates the custom properties; the checks below add RegEx,
                ' RegExID and ValidatorColumnOutputID only if they are missing.
                inputCol = SetUsageType(MyBase.ComponentMetaData.InputCollection(0).ID, _vInput, vCol.LineageID, DTSUsageType.UT_READONLY)

                If (inputCol.CustomPropertyCollection("RegEx") Is Nothing) Then
                    Dim regExProperty As IDTSCustomProperty100
                    regExProperty = inputCol.CustomPropertyCollection.New()
                    regExProperty.Name = "RegEx"
                    regExProperty.Description = "The regular expression used to validate the data in this column"
                End If

                If (inputCol.CustomPropertyCollection("RegExID") Is Nothing) Then
                    Dim regExProperty As IDTSCustomProperty100
                    regExProperty = inputCol.CustomPropertyCollection.New()
                    regExProperty.Name = "RegExID"
                    regExProperty.Description = "Used by the Regular Expression Editor"
                End If

                If (inputCol.CustomPropertyCollection("ValidatorColumnOutputID") Is Nothing) Then
                    Dim outputProperty As IDTSCustomProperty100
                    outputProperty = inputCol.CustomPropertyCollection.New()
                    outputProperty.Name = "ValidatorColumnOutputID"
                    outputProperty.Description = "Used to track the output column of a input column that will be validated using a regular expression."
                    outputProperty.ContainsID = True
                End If


            End If
        Next

        ' Runs after column selection so that the validator columns reflect the current set of
        ' input columns and patterns.
        RemoveAndAddValidatorColumnsToOutput()

        MyBase.ReinitializeMetaData()
    End Sub

    ''' <summary>
    ''' Validator columns are recognised only by the "*Validation" description prefix written by
    ''' AddValidatorOutputColumn. Each rebuild gives the new columns new lineage IDs, which are
    ''' written back to the input columns.
    ''' </summary>
    Private Sub RemoveAndAddValidatorColumnsToOutput()

        Dim input As IDTSInput100 = MyBase.ComponentMetaData.InputCollection(0)
        Dim output As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection(0)

        '' remove previous columns
        Dim outputColumnsToRemove As New List(Of Integer)
        For Each c As IDTSOutputColumn100 In output.OutputColumnCollection
            ' IndexOf returning 0 means the description starts with "*Validation"; any output
            ' column with that prefix is removed.
            If c.Description.IndexOf("*Validation") = 0 Then
                outputColumnsToRemove.Add(c.ID)
            End If
        Next
        ' IDs are collected first and removed afterwards, so the collection is not changed while
        ' it is being enumerated.
        For Each id As Integer In outputColumnsToRemove
            output.OutputColumnCollection.RemoveObjectByID(id)
        Next

        '' create new columns
        For Each c As IDTSInputColumn100 In input.InputColumnCollection
            ' A pattern of only whitespace counts as blank here and gets no validator column.
            If Not c.CustomPropertyCollection("RegEx").Value Is Nothing AndAlso _
               c.CustomPropertyCollection("RegEx").Value.ToString.Trim.Length > 0 Then
                AddValidatorOutputColumn(output.ID, c)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Only read-only and ignored usage types are accepted; read-only selection also attaches the
    ''' per-column properties that the rest of the component reads by name.
    ''' </summary>
    Public Overrides Function SetUsageType(ByVal inputID As Integer, ByVal virtualInput As Wrapper.IDTSVirtualInput100, ByVal lineageID As Integer, ByVal usageType As Wrapper.DTSUsageType) As Wrapper.IDTSInputColumn100

        ' With no virtual input there is no column to inspect, so the call goes straight to the
        ' base class.
        If virtualInput Is Nothing Then Return MyBase.SetUsageType(inputID, virtualInput, lineageID, usageType)

        Dim vCol As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageID)

        Select Case usageType
            Case DTSUsageType.UT_READONLY
                Dim col As IDTSInputColumn100 = MyBase.SetUsageType(inputID, virtualInput, lineageID, usageType)
                If usageType = DTSUsageType.UT_READONLY Then
                    ' Creates the four per-column properties, and marks ValidatorColumnOutputID as
                    ' containing an ID because it stores an output column lineage ID.
                    SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "RegEx", "The regular expression used to validate the data in this column", String.Empty, "", True, False)
                    SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "RegExName", "The name of the regular expression used to validate the data in this column", String.Empty, "", True, False)
                    SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "RegExID", "Used by the Regular Expression Editor", "", "", True, False)
                    Dim outputProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "ValidatorColumnOutputID", "Used to track the output column of a input column that will be validated using a regular expression.", String.Empty, "", True, False)
                    outputProperty.ContainsID = True
                End If
                Return col
            ' Read-write is rejected with an error event followed by an HResult exception, because
            ' the component only reads input values.
            Case DTSUsageType.UT_READWRITE
                FireError(51, "DataValidation", String.Format("The usage type of column {0} is read-write. Data Validation only supports read-only usage type columns", vCol.Name))
                Throw New PipelineComponentHResultException(-1071628253)
            Case DTSUsageType.UT_IGNORED
                Return MyBase.SetUsageType(inputID, virtualInput, lineageID, usageType)
        End Select

        ' Reached for any usage type not handled above.
        Throw New PipelineComponentHResultException(-1071628253)

    End Function

    ''' <summary>
    ''' For the input column "Email", this creates "Email_IsValid" of type DT_BOOL with the
    ''' description "*Validation for Email column", which RemoveAndAddValidatorColumnsToOutput later
    ''' relies on to find it.
    ''' </summary>
    Private Sub AddValidatorOutputColumn(ByVal OutputID As Integer, ByVal inputColumn As IDTSInputColumn100)

        Dim outputColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection.GetObjectByID(OutputID).OutputColumnCollection.New()
        outputColumn.Name = inputColumn.Name + "_IsValid"
        outputColumn.Description = "*Validation for " + inputColumn.Name + " column"
        outputColumn.SetDataTypeProperties(DataType.DT_BOOL, 0, 0, 0, 0)

        ' The new column's lineage ID is what PreExecute later looks up to find the buffer index
        ' for the validation result.
        inputColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value = outputColumn.LineageID

    End Sub

    ''' <summary>
    ''' Attaching a path selects the upstream columns immediately, so the user starts with columns
    ''' ready for patterns.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)

        SetupInputColumnsFromVirtualInput(MyBase.ComponentMetaData.InputCollection.GetObjectByID(inputID))

    End Sub

    Private Sub SetupInputColumnsFromVirtualInput(ByVal inputMain As IDTSInput100)

        Dim vInput As IDTSVirtualInput100 = inputMain.GetVirtualInput
        For Each vCol As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
            ' DT_TEXT is also skipped here, in addition to DT_IMAGE and DT_NTEXT.
            If vCol.DataType <> DataType.DT_IMAGE AndAlso vCol.DataType <> DataType.DT_NTEXT AndAlso vCol.DataType <> DataType.DT_TEXT Then
                Me.SetUsageType(inputMain.ID, vInput, vCol.LineageID, DTSUsageType.UT_READONLY)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Insertion is blocked through shared helpers, which keeps the metadata at one input and one
    ''' output.
    ''' </summary>
    <CLSCompliant(False)>
    Public Overrides Function InsertInput(ByVal insertPlacement As Wrapper.DTSInsertPlacement, ByVal inputID As Integer) As Wrapper.IDTSInput100
        Return SharedMethods.PreventInsertInput(MyBase.ComponentMetaData)
    End Function

    ''' <summary>
    ''' Additional outputs are blocked the same way.
    ''' </summary>
    <CLSCompliant(False)>
    Public Overrides Function InsertOutput(ByVal insertPlacement As Wrapper.DTSInsertPlacement, ByVal outputID As Integer) As Wrapper.IDTSOutput100
        Return SharedMethods.PreventInsertOutput(MyBase.ComponentMetaData)
    End Function

    ''' <summary>
    ''' User-added output columns are blocked; the only output columns are the validator columns
    ''' created in code.
    ''' </summary>
    <CLSCompliant(False)>
    Public Overrides Function InsertOutputColumnAt(ByVal outputID As Integer, ByVal outputColumnIndex As Integer, ByVal name As String, ByVal description As String) As Wrapper.IDTSOutputColumn100
        Return SharedMethods.PreventInsertOutputColumnAt(MyBase.ComponentMetaData)
    End Function

    ''' <summary>
    ''' The empty body does no extra work on deletion; the deleted column's validator output stays
    ''' until RemoveAndAddValidatorColumnsToOutput next runs.
    ''' </summary>
    Public Overrides Sub OnDeletingInputColumn(ByVal inputID As Integer, ByVal inputColumnID As Integer)
    End Sub

    ''' <summary>
    ''' Deleting the input is blocked through the shared helper.
    ''' </summary>
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        SharedMethods.PreventDeleteInput(ComponentMetaData)
    End Sub

    ''' <summary>
    ''' Deleting the output is blocked the same way.
    ''' </summary>
    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        SharedMethods.PreventDeleteOutput(ComponentMetaData)
    End Sub

    ''' <summary>
    ''' Supplies an empty help file and context, and discards the cancel flag returned by FireError.
    ''' </summary>
    Private Sub FireError(ByVal errorCode As Integer, ByVal subcomponent As String, ByVal description As String)
        Dim bCancel As Boolean
        ComponentMetaData.FireError(errorCode, subcomponent, description, "", 0, bCancel)
    End Sub
End Class

End Namespace
