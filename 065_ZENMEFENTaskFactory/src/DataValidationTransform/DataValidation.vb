' Validates data in a pipeline transform by matching each selected input column against its own
' regular expression and writing the result into a Boolean "_IsValid" column that rides on a
' synchronous output. At design time, ProvideComponentProperties builds the single input and
' output and the component-level regex option flags. SetUsageType attaches the per-column RegEx,
' RegExName, RegExID and ValidatorColumnOutputID properties. ReinitializeMetaData rebuilds the
' Boolean columns and stores each one's lineage ID back on its input column. At run time
' PreExecute must run before ProcessInput: it builds the regex options and caches one
' ValidatorInfo per input column, which ProcessInput reads for every row.
#Region "Usings"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions

Imports Microsoft.SqlServer.Dts
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
#End Region


Namespace DataValidationTransform
    ''' <summary>
    ''' CurrentVersion in this attribute is read back by reflection in SetVersion and
    ''' GetCurrentComponentVersion, so raising it makes PerformUpgrade step packages saved at a
    ''' lower version up to the new number.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponent(UITypeName:="ZENMEFEN.TaskFactory.DataValidationTransform.UI.DataValidationUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
        CurrentVersion:=2, _
        DisplayName:="TF Data Validation Transform", _
        Description:="The Data Validation Transform will use Regular Expression to validate the data from the input.", _
        ComponentType:=ComponentType.Transform, _
        IconResource:="ZENMEFEN.TaskFactory.DataValidation.ico")> _
    Public Class DataValidation
        Inherits PipelineComponent

#Region "Declarations"

        ''' <summary>
        ''' Filled by PreExecute with one boxed ValidatorInfo per input column, in input-column
        ''' order, and read on every row by ProcessInput; it is Nothing until PreExecute has run.
        ''' </summary>
        Private _ValidatorInfoCollection As ArrayList
        ' will hold the input column ID of the column to be validated
        ' and the input column ID of the validator column
        Private Structure ValidatorInfo

            ''' <summary>
            ''' Position of the validated column in the pipeline buffer, resolved from its lineage
            ''' ID in PreExecute.
            ''' </summary>
            Public ValidationColumnBufferIndex As Integer
            Public ValidationColumnName As String
            ''' <summary>
            ''' Stays Nothing when the column's RegEx property value is Nothing; it is also built
            ''' for an empty pattern, but PerformValidation is then False.
            ''' </summary>
            Public RegularExpression As Regex
            ''' <summary>
            ''' True only for DT_TEXT and DT_NTEXT columns, which ProcessInput reads through the
            ''' blob API instead of Item.
            ''' </summary>
            Public IsBlob As Boolean
            ''' <summary>
            ''' Only set for blob columns; a value of 0 makes ProcessInput decode the bytes as
            ''' UTF-16.
            ''' </summary>
            Public CodePage As Integer
            ''' <summary>
            ''' Buffer index of the Boolean result column; it keeps the structure default of 0 when
            ''' ValidatorColumnOutputID is empty or not positive.
            ''' </summary>
            Public ValidatorColumnBufferIndex As Integer
            ''' <summary>
            ''' True only when the RegEx property holds a non-empty string; when False, ProcessInput
            ''' never touches this column's result column.
            ''' </summary>
            Public PerformValidation As Boolean

        End Structure

        ' used for debugging
        Dim mDebug As Boolean = False
        ''' <summary>
        ''' Output ID cached by PreExecute so ProcessInput can pass it to DirectRow without looking
        ''' it up on every row. mDebug above is turned on by a "--DEBUG" name suffix and gates
        ''' FireInfo.
        ''' </summary>
        Dim mOutputId As Integer = 0

#End Region

#Region "Design Time"

        ''' <summary>
        ''' Runs when the component is first added to a data flow and sets up its full default
        ''' metadata.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()

#Region "Component Metadata"

            ' Clearing everything first means a repeated call rebuilds the metadata instead of
            ' adding second copies of the input, output and properties.
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' Turning on dispositions lets the input carry the error row disposition set below.
            ComponentMetaData.UsesDispositions = True

            ComponentMetaData.Name = "TF Data Validation Transform"
            ComponentMetaData.Description = "The Data Validation Transform will use Regular Expression to validate the data from the input."
            ComponentMetaData.ContactInfo = "Data Validation Transform;Northwind Tools, Inc; " + _
                "Task Factory (c) 2009 - 2016 Northwind Tools, Inc; http://www.vendor.example;support@vendor.example"

#End Region


#Region "Custom Properties"

            ' Creates the component-level properties, including the five regex option flags that
            ' PreExecute reads.
            Call CreateCustomProperties()

#End Region

#Region "RuntimeConnection"

            ' No connection managers are used, so any existing runtime connections are dropped.
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

#End Region

            ' Stamping the current version here means newly added components never go through the
            ' upgrade steps in PerformUpgrade.
            Call SetVersion()

            Dim inputMain As IDTSInput100 = ComponentMetaData.InputCollection.New
            inputMain.Name = "Input"
            ' A failing row stops the component instead of being redirected or ignored.
            inputMain.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim outputMain As IDTSOutput100 = ComponentMetaData.OutputCollection.New
            outputMain.Name = "Validated Output"
            outputMain.IsErrorOut = False
            ' Tying the output to the input makes it synchronous, so its Boolean columns are extra
            ' columns in the input's buffer and ProcessInput writes them in place.
            outputMain.SynchronousInputID = ComponentMetaData.InputCollection(0).ID
            ' A non-zero exclusion group means rows reach this output only when sent with
            ' DirectRow, which is why ProcessInput calls DirectRow(mOutputId) for every row.
            outputMain.ExclusionGroup = 1

        End Sub

        ''' <summary>
        ''' Creates seven component-level properties; the five EXPRESSION_* flags are turned into
        ''' RegexOptions in PreExecute, and their defaults here are ignore case, ignore whitespace
        ''' and culture invariant on, with multiline and singleline off.
        ''' </summary>
        Private Sub CreateCustomProperties()

#Region ""

            ' COLUMN_MAPPINGS and CustomExpressions start as empty strings.
            Dim ColumnInfo As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "COLUMN_MAPPINGS", _
                                          String.Empty, "", "", True)

            Dim Expressions As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "CustomExpressions", _
                                          String.Empty, "", "", True)

            ' Defaults to True, so a pattern matches text regardless of letter case unless a user
            ' turns this off.
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "EXPRESSION_IGNORE_CASE", _
                                          String.Empty, True, "", True)

            ' Defaults to True, which maps to IgnorePatternWhitespace: unescaped spaces in a
            ' pattern are dropped, so "a b" matches "ab" and not "a b".
            SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "EXPRESSION_IGNORE_WHITESPACE", _
                                          String.Empty, True, "", True)

            ' Defaults to False; when on, ^ and $ match at each line break instead of only at the
            ' ends of the text.
            Dim Multiline As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "EXPRESSION_MULTILINE", _
                                          String.Empty, False, "", True)

            ' Defaults to False; when on, "." also matches a newline.
            Dim Singleline As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "EXPRESSION_SINGLELINE", _
                                          String.Empty, False, "", True)

            ' Defaults to True, so case-insensitive matching uses the invariant culture instead of
            ' the current one.
            Dim CultureInvariant As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "EXPRESSION_CULTURE_INVARIANT", _
                                          String.Empty, True, "", True)


#End Region


        End Sub

        ' Add methods to maintain custom properties 
#Region "Set/Get Component Properties"

        ' component version
        Private Sub SetVersion()

            ' Reads the DtsPipelineComponent attribute on the runtime type, giving 2 for the
            ' attribute on this class.
            Dim Attributes = CType(Attribute.GetCustomAttribute( _
                                    Me.GetType, _
                                    GetType(DtsPipelineComponentAttribute), False), _
                                        DtsPipelineComponentAttribute)
            ' Saves that version into the package so a later load can compare it in
            ' PerformUpgrade.
            ComponentMetaData.Version = Attributes.CurrentVersion
        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Defers to the base class; the only output is synchronous, so there is nothing to prime
        ''' here.
        ''' </summary>
        Public Overrides Sub PrimeOutput(ByVal outputs As Integer, ByVal outputIDs() As Integer, ByVal buffers() As PipelineBuffer)

            MyBase.PrimeOutput(outputs, outputIDs, buffers)

        End Sub

        ''' <summary>
        ''' Defers to the base class; the cached validator list is rebuilt by the next PreExecute.
        ''' </summary>
        Public Overrides Sub PostExecute()

            MyBase.PostExecute()

        End Sub

#Region "Conditioning Methods"

        ' validate metadata
        Public Overrides Function Validate() As DTSValidationStatus

            ' Required ByRef argument of FireError; its returned value is not used.
            Dim bCancel As Boolean

            ' The component is built around exactly one input, and later code always reads
            ' InputCollection(0).
            If ComponentMetaData.InputCollection.Count <> 1 Then
                ComponentMetaData.FireError(7, ComponentMetaData.Name, _
                    "Incorrect number of inputs", "", 0, bCancel)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' With no selected columns there is nothing to validate, so the metadata is reported
            ' as broken.
            If ComponentMetaData.InputCollection(0).InputColumnCollection.Count = 0 Then
                ComponentMetaData.FireError(7, ComponentMetaData.Name, _
                    "Valid input source is missing.", "", 0, bCancel)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ' Columns whose lineage no longer exists upstream make the designer request new
            ' metadata, which leads to ReinitializeMetaData removing them.
            If Not ComponentMetaData.AreInputColumnsValid Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' The virtual input lists every upstream column, whether it is selected or not.
            Dim DummyInput As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput

            ' Each upstream column must either be selected or be one of this component's own
            ' result columns; otherwise the metadata is out of date.
            For Each vColumn As IDTSVirtualInputColumn100 In DummyInput.VirtualInputColumnCollection

                Dim ColumnIsUsed As Boolean = False

                ' Binary columns are never selected by OnInputPathAttachedP or
                ' ReinitializeMetaData, so their absence is expected.
                If vColumn.DataType = DataType.DT_IMAGE Or vColumn.DataType = DataType.DT_BYTES Then
                    Continue For
                End If

                ' Linear search by lineage ID; the virtual column counts as used if any selected
                ' input column shares its lineage.
                For Each iColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                    If iColumn.LineageID = vColumn.LineageID Then
                        ColumnIsUsed = True
                        Exit For
                    End If
                Next

                ' virtual input column is not being used and we did not add it
                If Not ColumnIsUsed And Not vColumn.Name.EndsWith("_IsValid", StringComparison.OrdinalIgnoreCase) Then
                    ' For example, a new upstream column "Zip" that is not selected lands here,
                    ' and ReinitializeMetaData will then select it and give it the per-column
                    ' properties.
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

            Next

            ' Reached only when the single input exists, has columns, is valid, and covers every
            ' non-binary, non-"_IsValid" upstream column.
            Return DTSValidationStatus.VS_ISVALID

        End Function

#End Region

#Region "Upgrade Component Version"

        ' upgrade from an older version
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)

            ' get the current component version
            Dim curVersion As Integer = GetCurrentComponentVersion()

            ' version 0 to 1: update the ValidatorColumnOutputID property column type
            If ComponentMetaData.Version = 0 Then
                ' For packages saved at version 0, each input column's ValidatorColumnOutputID is
                ' marked as holding an ID so the pipeline treats its value as a lineage ID.
                For Each iColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                    If iColumn.CustomPropertyCollection("ValidatorColumnOutputID") IsNot Nothing Then
                        ' Select Case True with Case True always runs its body; it acts only as a
                        ' block around the statement.
                        Select Case True
                            Case True
                                iColumn.CustomPropertyCollection("ValidatorColumnOutputID").ContainsID = True
                        End Select
                    End If
                Next
            End If

            ' added custom properties for version 2
            If ComponentMetaData.Version <= 1 Then
                ' Packages at version 0 or 1 lack CustomExpressions, so it is added with an empty
                ' default.
                SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "CustomExpressions", _
                                          String.Empty, String.Empty, "", True)
            End If

            ' make sure we update the component version before exiting
            If ComponentMetaData.Version < curVersion Then
                ' The version is raised only after the steps above, so each step sees the version
                ' the package was saved with.
                ComponentMetaData.Version = curVersion
            End If

        End Sub

        ' get the version number of the component
        Private Function GetCurrentComponentVersion() As Integer

            ' MyBase.GetType() still returns the runtime type, so this reads the same attribute
            ' SetVersion does.
            Dim attributes = CType(Attribute.GetCustomAttribute(MyBase.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)

            Return attributes.CurrentVersion

        End Function

#End Region

#Region "Runtime"

        ''' <summary>
        ''' For every row, each cached ValidatorInfo is applied in turn, then the row is sent to the
        ''' single output; any failure is logged and rethrown as an HRESULT exception that fails the
        ''' component.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            ' Passed ByRef to FireInfo, which only raises events when debug mode is on.
            Dim ExtFirePreview As Boolean = False

            Try
                While buffer.NextRow()

                    ' Depends on PreExecute having filled _ValidatorInfoCollection; if it is
                    ' Nothing the access throws and is reported through the Catch block.
                    For i As Integer = 0 To _ValidatorInfoCollection.Count - 1

                        ' Reading a Structure out of the ArrayList unboxes a copy, so changes to
                        ' CurrentInfo here would not be stored back.
                        Dim CurrentInfo As ValidatorInfo = _ValidatorInfoCollection(i)
                        Dim ColumnName As String = CurrentInfo.ValidationColumnName
                        Dim ColumnText As String

                        ' Columns with no pattern are skipped entirely and their result column is
                        ' never written.
                        If CurrentInfo.PerformValidation Then

                            ' A null column value leaves ColumnText as Nothing, which the branch
                            ' below turns into False.
                            If Not buffer.IsNull(CurrentInfo.ValidationColumnBufferIndex) Then
                                ' Check first if is blob.....
                                If CurrentInfo.IsBlob Then
                                    Dim blobCodePage As Integer = CurrentInfo.CodePage
                                    Dim blobLen As UInteger
                                    ' GetBlobLength returns an unsigned length, but GetBlobData
                                    ' takes an Integer count, so lengths above Int32.MaxValue are
                                    ' rejected before conversion.
                                    blobLen = buffer.GetBlobLength(CurrentInfo.ValidationColumnBufferIndex)
                                    If blobLen < 0 OrElse blobLen > Integer.MaxValue Then
                                        Throw New Exception("GetBlobLength out of range, Min & Max Int32.")
                                    End If
                                    Dim blobSize As Integer = Convert.ToInt32(blobLen)
                                    ' Reads the entire blob from offset 0 in a single call.
                                    Dim blobData() As Byte = buffer.GetBlobData(CurrentInfo.ValidationColumnBufferIndex, 0, blobSize)

                                    ' A code page of 0, as DT_NTEXT columns carry, decodes as
                                    ' UTF-16; a DT_TEXT column with code page 1252 decodes with
                                    ' that code page. Blob text is not trimmed, unlike the
                                    ' non-blob branch.
                                    ColumnText = If(blobCodePage = 0, System.Text.Encoding.Unicode, System.Text.Encoding.GetEncoding(blobCodePage)).GetString(blobData, 0, blobSize)
                                Else
                                    ' not blob
                                    ColumnText = buffer.Item(CurrentInfo.ValidationColumnBufferIndex).ToString.Trim()
                                End If
                            Else
                                ' Nothing marks a null column so the result column is set to False
                                ' below.
                                ColumnText = Nothing
                            End If

                            ' Empty strings still go through the regex, so a pattern that accepts
                            ' empty text can mark a trimmed all-space value as valid.
                            If ColumnText IsNot Nothing Then

                                ' Both info messages appear only in debug mode, because FireInfo
                                ' checks mDebug.
                                FireInfo(0, ComponentMetaData.Name + " - ProcessInput", _
                                       "RegEx on Column " + ColumnName + " = " + CurrentInfo.RegularExpression.ToString() + _
                                       " - Buffer Index: " + CurrentInfo.ValidationColumnBufferIndex.ToString, "", 0, ExtFirePreview)

                                FireInfo(0, ComponentMetaData.Name + " - ProcessInput", _
                                        "BufferIndexOfValidatorColumn:" + CurrentInfo.ValidatorColumnBufferIndex.ToString(), "", _
                                        0, ExtFirePreview)

                                ' IsMatch succeeds on a match anywhere in the text unless the
                                ' pattern is anchored: \d{5} marks "ab12345cd" True, while ^\d{5}$
                                ' marks it False.
                                buffer.SetBoolean(CurrentInfo.ValidatorColumnBufferIndex, _
                                    CurrentInfo.RegularExpression.IsMatch(ColumnText))
                            Else
                                ' A null value is always recorded as invalid, whatever the pattern
                                ' would say about an empty string.
                                buffer.SetBoolean(CurrentInfo.ValidatorColumnBufferIndex, False)
                            End If

                        End If

                    Next

                    ' Each row must be directed explicitly because the output has a non-zero
                    ' exclusion group.
                    buffer.DirectRow(mOutputId)

                End While

            Catch ex As Exception

                ' The full exception text, including the stack trace, goes into the error event
                ' before the component fails.
                FireError(50, "ProcessInput", ex.ToString)
                ' The new exception carries only the message, wrapped with an HRESULT of -1 for
                ' the pipeline.
                Throw New PipelineComponentHResultException("ProcessInput failed: " + ex.Message, -1)
            End Try


        End Sub

        ''' <summary>
        ''' Runs once before any rows: it turns the component-level flags into RegexOptions, then
        ''' builds one ValidatorInfo per input column with its buffer indexes and compiled regex.
        ''' </summary>
        Public Overrides Sub PreExecute()

            Try

                ' Renaming the component so it ends in "--DEBUG" switches on all FireInfo output
                ' for this run.
                If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                    mDebug = True
                End If

                ' cache the data id for quick access
                mOutputId = ComponentMetaData.OutputCollection(0).ID
                ' Every regex is compiled, which costs time here but speeds per-row matching; the
                ' option flags below are OR'd onto this.
                Dim regOptions As RegexOptions = RegexOptions.Compiled

                ' Each flag is added only when its property exists, has a value and converts to
                ' True; with the defaults from CreateCustomProperties the result is Compiled Or
                ' IgnoreCase Or IgnorePatternWhitespace Or CultureInvariant. A value
                ' Convert.ToBoolean cannot parse throws and ends in the Catch below.
                Dim IgnoreCaseProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_IGNORE_CASE")
                If IgnoreCaseProp IsNot Nothing Then
                    ' Select Case True with Case True always runs its body, so it adds nothing to
                    ' the checks around it.
                    Select Case True
                        Case True
                            If IgnoreCaseProp.Value IsNot Nothing Then
                                Select Case Convert.ToBoolean(IgnoreCaseProp.Value)
                                    Case True
                                        regOptions = regOptions Or RegexOptions.IgnoreCase
                                    Case False
                                        ' do nothing
                                End Select
                            End If
                    End Select
                End If

                ' Adds IgnorePatternWhitespace, which also makes an unescaped # begin a comment
                ' inside the pattern.
                Dim IgnoreWhiteSpaceProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_IGNORE_WHITESPACE")
                If IgnoreWhiteSpaceProp IsNot Nothing Then
                    Select Case True
                        Case True
                            If IgnoreWhiteSpaceProp.Value IsNot Nothing Then
                                Select Case Convert.ToBoolean(IgnoreWhiteSpaceProp.Value)
                                    Case True
                                        regOptions = regOptions Or RegexOptions.IgnorePatternWhitespace
                                    Case False
                                        ' do nothing
                                End Select
                            End If
                    End Select
                End If

                ' Adds Multiline, changing ^ and $ to match at line breaks.
                Dim MultilineProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_MULTILINE")
                If MultilineProp IsNot Nothing Then
                    Select Case True
                        Case True
                            If MultilineProp.Value IsNot Nothing Then
                                Select Case Convert.ToBoolean(MultilineProp.Value)
                                    Case True
                                        regOptions = regOptions Or RegexOptions.Multiline
                                    Case False
                                        ' do nothing
                                End Select
                            End If
                    End Select
                End If

                ' Same checks as the other flags, written without the Select Case True block.
                Dim SinglelineProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_SINGLELINE")
                If SinglelineProp IsNot Nothing Then
                    If SinglelineProp.Value IsNot Nothing Then
                        Select Case Convert.ToBoolean(SinglelineProp.Value)
                            Case True
                                regOptions = regOptions Or RegexOptions.Singleline
                            Case False
                                'do nothing
                        End Select
                    End If
                End If

                ' Adds CultureInvariant, which affects case-insensitive comparisons.
                Dim CultureInvariantProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("EXPRESSION_CULTURE_INVARIANT")
                If CultureInvariantProp IsNot Nothing Then
                    Select Case True
                        Case True
                            If CultureInvariantProp.Value IsNot Nothing Then
                                Select Case Convert.ToBoolean(CultureInvariantProp.Value)
                                    Case True
                                        regOptions = regOptions Or RegexOptions.CultureInvariant
                                    Case False
                                        ' do nothing
                                End Select
                            End If
                    End Select
                End If

                ' move all pre-validation code to PreExecute so we can handle multiple inputs
                _ValidatorInfoCollection = New ArrayList(ComponentMetaData.InputCollection(0).InputColumnCollection.Count)

                ' One ValidatorInfo is built for every selected input column, in collection order,
                ' whether or not it has a pattern.
                For Each iColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection

                    ' populated a structure to capture information about this column
                    Dim CurrentInfo As ValidatorInfo = Nothing

                    ' Debug-only progress messages; the same pattern repeats through the loop.
                    FireInfo(0, ComponentMetaData.Name + " - PreExecute", String.Format("Creating CurrentInfo for {0} .", iColumn.Name), "", 0, False)

                    ' Kept only for the debug messages in ProcessInput.
                    CurrentInfo.ValidationColumnName = iColumn.Name

                    ' populate the buffer index of the column to be validated
                    CurrentInfo.ValidationColumnBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, iColumn.LineageID)

                    ' Lets create the RegEx so it is faster to validate....
                    FireInfo(0, ComponentMetaData.Name + " - PreExecute", String.Format("Creating RegEx for {0} .", iColumn.Name), "", 0, False)

                    ' now setup the new RegEx to be used in the validation....
                    If iColumn.CustomPropertyCollection("RegEx").Value IsNot Nothing Then

                        ' The raw property value is used untrimmed, so leading or trailing spaces
                        ' are part of the pattern.
                        Dim strUpdatedRegEx As String = iColumn.CustomPropertyCollection("RegEx").Value.ToString

                        ' A pattern that is not a valid regular expression throws here and the
                        ' whole PreExecute fails through the Catch below.
                        CurrentInfo.RegularExpression = New Regex(strUpdatedRegEx, regOptions)

                        ' An empty pattern still yields a Regex object, but validation stays off
                        ' for that column.
                        If strUpdatedRegEx.Length > 0 Then
                            CurrentInfo.PerformValidation = True
                        Else
                            CurrentInfo.PerformValidation = False
                        End If

                    Else
                        ' No RegEx value at all means the column is never validated.
                        CurrentInfo.PerformValidation = False

                    End If

                    FireInfo(0, ComponentMetaData.Name + " - PreExecute", String.Format("IsBlog for {0} .", iColumn.Name), "", 0, False)

                    ' Only DT_TEXT and DT_NTEXT take the blob path; DT_IMAGE and DT_BYTES columns
                    ' are never selected, and every other type is read with Item and ToString.
                    Select Case iColumn.DataType
                        Case DataType.DT_TEXT, DataType.DT_NTEXT
                            CurrentInfo.IsBlob = True
                            CurrentInfo.CodePage = iColumn.CodePage
                        Case Else
                    End Select

                    FireInfo(0, ComponentMetaData.Name + " - PreExecute", String.Format("Creating OutputID for {0} .", iColumn.Name), "", 0, False)

                    ' The result column's buffer index is looked up only when
                    ' ValidatorColumnOutputID is set and positive.
                    If iColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value IsNot Nothing AndAlso _
                            Not String.IsNullOrEmpty(iColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value.ToString()) Then

                        ' see if there already an id populated...
                        If Convert.ToInt32(iColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value) > 0 Then

                            ' set debugging of output ID values
                            FireInfo(0, ComponentMetaData.Name + " - PreExecute", _
                                String.Format("OutputID for {0} = {1}.", iColumn.Name, iColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value), "", 0, False)

                            ' The stored value is the output column's lineage ID; because the
                            ' output is synchronous, that column lives in the input's buffer and
                            ' is found there.
                            CurrentInfo.ValidatorColumnBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, Convert.ToInt32(iColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value))
                        End If
                    End If
                    ' debugging
                    If (Not CurrentInfo.RegularExpression Is Nothing) Then
                        ' The regex text is included in the debug message only when one was
                        ' created.
                        FireInfo(0, ComponentMetaData.Name + " - PreExecute", String.Format("CurrentInfo for {0} created. RegEx = {1}", CurrentInfo.ValidationColumnName, CurrentInfo.RegularExpression.ToString), "", 0, False)
                    Else
                        FireInfo(0, ComponentMetaData.Name + " - PreExecute", String.Format("CurrentInfo for {0} created.", CurrentInfo.ValidationColumnName), "", 0, False)
                    End If
                    ' Add boxes a copy, so it must come after every field of CurrentInfo has been
                    ' set.
                    _ValidatorInfoCollection.Add(CurrentInfo)
                Next

            Catch ex As Exception
                ' Failures while building the cache are reported with the message only, then
                ' rethrown.
                FireError(0, "PreExecute", ex.Message)
                ' A bare Throw keeps the original stack trace for the caller.
                Throw
            End Try

        End Sub

        ' fires information events only when the component runs in debug mode
        Private Sub FireInfo(ByVal informationCode As Integer, ByVal subComponent As String, ByVal description As String, _
                             ByVal helpFile As String, ByVal helpContext As Integer, ByRef fireAgain As Boolean)

            ' FireInformation is called only in debug mode; otherwise fireAgain is left as passed
            ' in.
            If mDebug Then
                ComponentMetaData.FireInformation(informationCode, subComponent, description, helpFile, helpContext, fireAgain)
            End If

        End Sub

#End Region

#Region "Editor"

        ' set the usage type of a column
        Public Overrides Function SetUsageType(ByVal inputID As Integer, ByVal virtualInput As IDTSVirtualInput100, ByVal lineageID As Integer, ByVal usageType As DTSUsageType) As IDTSInputColumn100

            ' Without a virtual input the column cannot be looked up, so the base class handles
            ' the call unchanged.
            If virtualInput Is Nothing Then
                Return MyBase.SetUsageType(inputID, virtualInput, lineageID, usageType)
            End If

            ' The looked-up column is used only to name it in the read-write error message.
            Dim vColumn As IDTSVirtualInputColumn100 = virtualInput.VirtualInputColumnCollection.GetVirtualInputColumnByLineageID(lineageID)

            Select Case usageType

                ' Read-only is the only usage that selects a column here; the base class creates
                ' the input column and this code then attaches the per-column properties.
                Case DTSUsageType.UT_READONLY
                    ' set data
                    Dim inputColumn As IDTSInputColumn100 = MyBase.SetUsageType(inputID, virtualInput, lineageID, usageType)

                    ' ready only column, lets setup our custom properties
                    If usageType = DTSUsageType.UT_READONLY Then

                        ' Holds the pattern that PreExecute compiles and
                        ' RemoveOrCreateOutputColumns checks before creating a result column.
                        SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, _
                                        "RegEx", _
                                        "The regular expression used to validate the data in this column", _
                                        String.Empty, "", True, False)

                        SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, _
                                         "RegExName", _
                                        "The name of the regular expression used to validate the data in this column", _
                                        String.Empty, "", True, False)

                        Dim IDCustomProp As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, _
                                        "RegExID", _
                                        "Used by the Regular Expression Editor", _
                                        "", "", True, False)

                        ' Starts empty; CreateOutputFDataValidation later stores the result
                        ' column's lineage ID here.
                        Dim newOutputId As IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(inputColumn.CustomPropertyCollection, _
                                        "ValidatorColumnOutputID", _
                                        "Used to track the output column of a input column that will be validated using a regular expression.", _
                                        String.Empty, "", True, False)


                        ' Marks the value as a lineage ID so the pipeline treats it as an ID
                        ' instead of plain text.
                        newOutputId.ContainsID = True

                    End If


                    ' Returned to callers such as ReinitializeMetaData, which add any properties
                    ' still missing.
                    Return inputColumn

                ' The component only reads input values and writes results to its own columns, so
                ' read-write selection is refused with an error event before the exception.
                Case DTSUsageType.UT_READWRITE
                    'only applies when selecting Pass-Thru Column,
                    'since we cannot change the data at the input
                    'we can only validate values at the input, not output
                    FireError(51, "DataValidation", _
                        String.Format("The usage type of column {0} is read-write. Data Validation only supports read-only usage type columns", vColumn.Name))

                    ' Throwing stops the designer from applying the read-write usage.
                    Throw New PipelineComponentHResultException(-1071628253)

                ' Ignoring a column is passed to the base class, which removes it from the input.
                Case DTSUsageType.UT_IGNORED
                    Return MyBase.SetUsageType(inputID, _
                                                virtualInput, _
                                                lineageID, _
                                                usageType)

                Case Else
                    ' Any other usage type is refused with the same HRESULT as read-write.
                    Throw New PipelineComponentHResultException(-1071628253)

            End Select

        End Function

        ' Check for each input column then it will verify if custom properties
        ' pass in a string contain the properties for Validation
        Private Sub CreateOutputFDataValidation(ByVal outputId As Integer, ByVal iColumn As IDTSInputColumn100)
            ' create the output column used to validate if the column data is valid
            Dim NewOutputColumn As IDTSOutputColumn100 = _
                   ComponentMetaData.OutputCollection.GetObjectByID(outputId).OutputColumnCollection.New
            ' The "_IsValid" suffix is what Validate uses to recognise this column in the virtual
            ' input; for example "Email" produces "Email_IsValid".
            NewOutputColumn.Name = iColumn.Name + "_IsValid"
            ' The "*Validation" prefix is how RemoveOrCreateOutputColumns finds these columns to
            ' delete, so changing the description at its start keeps the column from being
            ' removed.
            NewOutputColumn.Description = "*Validation for " + iColumn.Name + " column"
            ' Boolean type to match the SetBoolean calls in ProcessInput; length, precision and
            ' scale are not used for DT_BOOL.
            NewOutputColumn.SetDataTypeProperties(DataType.DT_BOOL, Nothing, 0, Nothing, Nothing)

            ' set the custom property to the output column ID
            iColumn.CustomPropertyCollection("ValidatorColumnOutputID").Value = NewOutputColumn.LineageID

        End Sub

        ''' <summary>
        ''' When an upstream path is connected, every non-binary upstream column is selected as
        ''' read-only.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
            ' Resolves the input by ID and hands it to the private worker below.
            OnInputPathAttachedP(ComponentMetaData.InputCollection.GetObjectByID(inputID))
        End Sub


        ''' <summary>
        ''' Walks the virtual input and selects each column through SetUsageType, which also
        ''' attaches the per-column properties.
        ''' </summary>
        Private Sub OnInputPathAttachedP(ByVal input As IDTSInput100)

            Dim vInput As IDTSVirtualInput100 = input.GetVirtualInput

            For Each vColumn As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection

                Select Case True
                    ' DT_IMAGE and DT_BYTES columns are skipped, as in Validate and
                    ' ReinitializeMetaData; Or evaluates both comparisons, which is harmless here.
                    Case vColumn.DataType = DataType.DT_IMAGE Or _
                        vColumn.DataType = DataType.DT_BYTES

                        Continue For
                End Select

                ' Going through this class's SetUsageType means each new column gets RegEx,
                ' RegExName, RegExID and ValidatorColumnOutputID.
                Dim icol As IDTSInputColumn100 = SetUsageType(input.ID, vInput, vColumn.LineageID, DTSUsageType.UT_READONLY)

            Next

        End Sub


#Region " Unused Input and Output Protection "

        'Insert Input
        <System.CLSCompliant(False)> _
        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100

            ' Delegates to SharedMethods.PreventInsertInput instead of the base class, keeping the
            ' single-input shape Validate expects.
            Return SharedMethods.PreventInsertInput(ComponentMetaData)

        End Function

        'Insert Output
        <System.CLSCompliant(False)> _
        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100

            ' Delegates to SharedMethods.PreventInsertOutput instead of the base class, keeping
            ' the single synchronous output.
            Return SharedMethods.PreventInsertOutput(ComponentMetaData)

        End Function

        'Insert Output Column
        <System.CLSCompliant(False)> _
        Public Overrides Function InsertOutputColumnAt(ByVal outputID As Integer, ByVal outputColumnIndex As Integer, ByVal name As String, ByVal description As String) As IDTSOutputColumn100

            ' Delegates to SharedMethods.PreventInsertOutputColumnAt; result columns are created
            ' only by RemoveOrCreateOutputColumns.
            Return SharedMethods.PreventInsertOutputColumnAt(ComponentMetaData)

        End Function

        ''' <summary>
        ''' Overridden with an empty body, so removing an input column triggers no extra work here.
        ''' </summary>
        Public Overrides Sub OnDeletingInputColumn(ByVal inputID As Integer, ByVal inputColumnID As Integer)

        End Sub

        ''' <summary>
        ''' Brings metadata back in line with upstream: it drops stale columns, selects new
        ''' non-binary ones, then rebuilds every result column.
        ''' </summary>
        Public Overrides Sub ReinitializeMetaData()

            If Not ComponentMetaData.AreInputColumnsValid Then
                ' Removes selected columns whose upstream lineage is gone before new ones are
                ' added.
                ComponentMetaData.RemoveInvalidInputColumns()
            End If

            ' Both the virtual input and the real input are needed to find upstream columns that
            ' are not yet selected.
            Dim vInput As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput()
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

            For Each vColumnCurr As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
                Dim isUsed As Boolean = False
                ' Linear search by lineage ID, the same matching Validate uses.
                For Each inputColumn As IDTSInputColumn100 In input.InputColumnCollection
                    If vColumnCurr.LineageID = inputColumn.LineageID Then
                        isUsed = True
                        Exit For
                    End If
                Next

                ' Only unselected columns are processed, so existing patterns on selected columns
                ' are left unchanged.
                If isUsed = False Then

                    Select Case True
                        Case vColumnCurr.DataType = DataType.DT_IMAGE Or _
                            vColumnCurr.DataType = DataType.DT_BYTES

                            ' Binary columns stay unselected, matching what Validate allows.
                            Continue For
                    End Select

                    ' this WILL attach the virtual input column to an input column
                    Dim NewColumn As IDTSInputColumn100 = SetUsageType(input.ID, vInput, vColumnCurr.LineageID, DTSUsageType.UT_READONLY)

                    ' now create the custom properties for regular expression settings
                    If NewColumn.CustomPropertyCollection("RegEx") Is Nothing Then
                        ' Fallback that adds the property only when SetUsageType has not already
                        ' created it.
                        Dim RegExProp As IDTSCustomProperty100 = NewColumn.CustomPropertyCollection.New
                        RegExProp.Name = "RegEx"
                        RegExProp.Description = "The regular expression used to validate the data in this column"
                    End If

                    ' Same fallback for the ID used by the expression editor.
                    If NewColumn.CustomPropertyCollection("RegExID") Is Nothing Then
                        Dim RegExIDProp As IDTSCustomProperty100 = NewColumn.CustomPropertyCollection.New
                        RegExIDProp.Name = "RegExID"
                        RegExIDProp.Description = "Used by the Regular Expression Editor"
                    End If

                    ' now create an output for each Validator column added
                    If NewColumn.CustomPropertyCollection("ValidatorColumnOutputID") Is Nothing Then
                        ' Fallback for the property that links an input column to its result
                        ' column.
                        Dim ValidatorOutputIDProp As IDTSCustomProperty100 = NewColumn.CustomPropertyCollection.New
                        ValidatorOutputIDProp.Name = "ValidatorColumnOutputID"
                        ValidatorOutputIDProp.Description = "Used to track the output column of a input column that " & _
                            "will be validated using a regular expression."
                        ' Marked as holding an ID, as SetUsageType and the version 0 upgrade also
                        ' do.
                        ValidatorOutputIDProp.ContainsID = True
                    End If


                End If
            Next

            ' Result columns are rebuilt only after all new columns and their properties exist,
            ' then the base class finishes the reinitialisation.
            Call RemoveOrCreateOutputColumns()
            MyBase.ReinitializeMetaData()

        End Sub

        ''' <summary>
        ''' Deletes every result column this component created, then creates a fresh one for each
        ''' input column with a non-blank pattern; new lineage IDs are written back into
        ''' ValidatorColumnOutputID each time.
        ''' </summary>
        Private Sub RemoveOrCreateOutputColumns()

            Dim Input1 As IDTSInput100 = ComponentMetaData.InputCollection(0)
            Dim Output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)

            ' IDs are collected first so the collection is not changed while it is being
            ' enumerated.
            Dim aryColumnId As New List(Of Integer)

            ' remove any column where the description is not changed
            For Each outputColumn As IDTSOutputColumn100 In Output.OutputColumnCollection

                ' Result columns are recognised by their description starting with "*Validation";
                ' user-added columns without that prefix are kept.
                If outputColumn.Description.IndexOf("*Validation") = 0 Then
                    aryColumnId.Add(outputColumn.ID)
                End If

            Next

            ' Select Case True with Case True always runs its body; the removal happens
            ' unconditionally.
            Select Case True
                Case True
                    For Each ColumnId As Integer In aryColumnId
                        Output.OutputColumnCollection.RemoveObjectByID(ColumnId)
                    Next

            End Select

            For Each column As IDTSInputColumn100 In Input1.InputColumnCollection
                ' Columns with no RegEx value get no result column.
                If column.CustomPropertyCollection("RegEx").Value IsNot Nothing Then

                    ' Trimmed here, so a pattern of only spaces such as "   " produces no result
                    ' column.
                    Dim strRegEx As String = column.CustomPropertyCollection("RegEx").Value.ToString.Trim()

                    ' if we are doing a regular expression then we need to create a new column...
                    If strRegEx.Length > 0 Then

                        ' Creates the Boolean column and stores its lineage ID on this input
                        ' column.
                        CreateOutputFDataValidation(Output.ID, column)

                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Delegates to SharedMethods.PreventDeleteInput instead of removing the single input.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)

            SharedMethods.PreventDeleteInput(ComponentMetaData)
        End Sub

        ''' <summary>
        ''' Delegates to SharedMethods.PreventDeleteOutput instead of removing the single output.
        ''' </summary>
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)

            SharedMethods.PreventDeleteOutput(ComponentMetaData)
        End Sub

#End Region


#End Region

#Region "Error Logging"

        ''' <summary>
        ''' Wraps FireError with an empty help file and context; the cancel flag it returns is
        ''' discarded.
        ''' </summary>
        Private Sub FireError(ByVal errortypecode As Integer, ByVal errortypecodedesc As String, ByVal errormsg As String)

            Dim b As Boolean
            ComponentMetaData.FireError(errortypecode, errortypecodedesc, errormsg, "", 0, b)

        End Sub

#End Region

    End Class


End Namespace
