' Implements an SSIS data flow transform that cleans selected input columns in place, row by row.
' ProvideComponentProperties creates one input plus a normal output and an error output, both
' synchronous on that input and in one exclusion group, so rows are directed to one or the other
' rather than copied. GetMetaData turns each input column's Action and ActionParameters custom
' properties into DataCleansingInputColumn objects: Validate calls it without buffer lookups to
' check bindings, and PreExecute calls it with lookups so SetTransformationCache can resolve
' buffer indexes, variable values and compiled regular expressions once per run. ProcessInput then
' calls ProcessActions for each row, which sets the shared fields _pipelineBuffer, _bufferColIndex
' and _dataCleansingInputColumn before each Action_ method reads and writes the buffer, and the
' error path reuses those same fields to name the failing column.
Imports System.Text
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Text.RegularExpressions
Imports System.Web
Imports Microsoft.Win32

Namespace DataCleansingTransform
<DtsPipelineComponent( _
DisplayName:="TF Data Cleansing Transform", _
Description:="The data cleansing transformation can apply various complex data cleansing actions in high performace way to input data.", _
IconResource:="ZENMEFEN.TaskFactory.DataCleansingTransform.ico", _
UITypeName:="ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
CurrentVersion:=1, _
ComponentType:=ComponentType.Transform)> _
<EditorBrowsable(EditorBrowsableState.Never)> _
Partial Public Class DataCleansingTransform
    Inherits BasePipelineComponent

    ''' <summary>
    ''' Turned on in PreExecute only when the component name ends with "--DEBUG"; it then logs the
    ''' proper case reference file path as an information event.
    ''' </summary>
    Private _isDebug As Boolean = False
    ''' <summary>
    ''' Holds one entry per input column whose Action is non-zero, in InputColumnCollection order.
    ''' GetMetaData clears and rebuilds it, and ProcessActions applies the actions in this order for
    ''' every row.
    ''' </summary>
    Private _colObjects As List(Of DataCleansingInputColumn)

    ''' <summary>
    ''' The first output and the first input, captured at the end of GetMetaData; ProcessInput reads
    ''' _input0.ErrorRowDisposition to decide what happens to a row whose action throws.
    ''' </summary>
    Private _output0 As IDTSOutput100
    Private _input0 As IDTSInput100

    ''' <summary>
    ''' ID of the normal output, given to DirectRow for every row that is forwarded rather than
    ''' redirected.
    ''' </summary>
    Private _toOutputRowBuffer As Integer
    Private _needRowProcessing As Boolean     ' If no column needs to be processed no reason to get values.
    ''' <summary>
    ''' The buffer currently being processed, kept in a field because the Action_ methods take no
    ''' arguments and read and write through it.
    ''' </summary>
    Private _pipelineBuffer As PipelineBuffer
    ''' <summary>
    ''' Buffer position of the column whose action is running, set by ProcessActions just before
    ''' each Action_ call; the actions write their result to this position.
    ''' </summary>
    Private _bufferColIndex As Integer
    ''' <summary>
    ''' The column whose action is running. After an exception it still points at the failing
    ''' column, which ProcessInput and DescribeRedirectedErrorCode use for the error row, the
    ''' failure message and the redirect description.
    ''' </summary>
    Private _dataCleansingInputColumn As DataCleansingInputColumn

    ''' <summary>
    ''' Passed as the error code to DirectErrorRow, and the only code DescribeRedirectedErrorCode
    ''' turns into a message.
    ''' </summary>
    Private Const iMaxErrorRowsSent As Integer = 1000
    ''' <summary>
    ''' Placeholders are filled in order with the action name, the column name and the exception
    ''' message.
    ''' </summary>
    Private Const MSG_ERROR_REDIR As String = "{0} Transformation Failed for column {1}. Error Message: {2}"
    ''' <summary>
    ''' Message of the most recent row failure; each failed row overwrites it before the row is
    ''' redirected, ignored or failed.
    ''' </summary>
    Private _strErrorMsg As String

    ''' <summary>
    ''' Scratch values shared by the blank conversion actions and overwritten for every row and
    ''' column they handle.
    ''' </summary>
    Private _sEntireValue As String
    Private _bDoCheckAfterTrim As Boolean
    Private _sToValue As Object

    ''' <summary>
    ''' Name of the optional first parameter that binds the column supplying the input data.
    ''' SetTransformationCache skips past it when numbering p1 to p7, and Validate checks its data
    ''' type and length against the target column.
    ''' </summary>
    Private Const PARAMETER_DEFAULT_INPUTDATA As String = "InputData"
    ''' <summary>
    ''' Placeholder strings recognised by ReplaceKnownPlaceHolders: an exact "{NULL}" maps to
    ''' Nothing and each "{SPACE}" maps to a single space.
    ''' </summary>
    Private Const PARAMETER_DEFAULT_NULL As String = "{NULL}"
    Private Const PARAMETER_DEFAULT_SPACE As String = "{SPACE}"
    ''' <summary>
    ''' Compared without regard to case against the bad date replacement value in
    ''' SetTransformationCache, where it is swapped for the current date or time.
    ''' </summary>
    Private Const PARAMETER_DEFAULT_GETDATE As String = "{GETDATE()}"

    '=========================================================================================
    '   Dts Pipeline Methods functions
    '=========================================================================================
#Region "Dts PipeLine Methods"

    ''' <summary>
    ''' Rebuilds _colObjects from the custom properties of input 0. With getValues False only the
    ''' action and its parsed parameters are loaded, which is what Validate needs. With getValues
    ''' True each column also gets its buffer position and, when it has parameters, a
    ''' TransformationCache, which is only possible at run time once the buffer layout exists.
    ''' </summary>
    Private Sub GetMetaData(ByVal getValues As Boolean)
        If _colObjects Is Nothing Then
            _colObjects = New List(Of DataCleansingInputColumn)
        Else
            _colObjects.Clear()
        End If

        ' The input's buffer ID, used with BufferManager to map lineage IDs to buffer positions;
        ' the lookup is made only when getValues is True.
        Dim bufferID As Integer = ComponentMetaData.InputCollection(0).Buffer

        ' Gets the metadata for all of the input columns that requires action
        For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            ' A column with no custom properties has no action configured and is left out of the
            ' list entirely.
            If inputColumn.CustomPropertyCollection.Count > 0 Then
                Dim l_dccolum As DataCleansingInputColumn
                ' The "Action" and "ActionParameters" properties are read by name, so a column
                ' that has custom properties but lacks either one throws here and ends Validate or
                ' PreExecute with an error.
                Dim action As Enums.DataCleansingActionEnum = CInt(inputColumn.CustomPropertyCollection("Action").Value)
                Dim strParamsXml As String = inputColumn.CustomPropertyCollection("ActionParameters").Value.ToString
                If action = 0 Then ' If Action is none no reason to process, could be set from previous package.
                    Continue For
                End If
                Dim dcAction As Enums.DataCleansingActionEnum
                dcAction = action
                ' The pipeline data type is cast into the component's own data type enum; length,
                ' code page, scale and precision are copied as they stand.
                l_dccolum = New DataCleansingInputColumn(inputColumn.Name, CType(inputColumn.DataType, Enums.DataTypeEnum), inputColumn.Length, inputColumn.CodePage, inputColumn.Scale, inputColumn.Precision)
                l_dccolum.LineageID = inputColumn.LineageID
                l_dccolum.Action = dcAction
                ' Parses the stored XML into ActionParameters, which later drives both the
                ' validation loop and SetTransformationCache.
                l_dccolum.LoadParametersFromXml(strParamsXml)
                If getValues Then
                    ' Buffer positions only exist at run time, so this lookup is made only on the
                    ' PreExecute path.
                    Dim l_Col As Integer = BufferManager.FindColumnByLineageID(bufferID, inputColumn.LineageID)
                    l_dccolum.BufferColumnIndex = l_Col
                    If dcAction <> Enums.DataCleansingActionEnum.NoAction Then
                        If l_dccolum.ActionParameters IsNot Nothing Then
                            If l_dccolum.ActionParameters.Count > 0 Then
                                ' SetTransformationCache reads the first parameter to build the
                                ' cache, so it is only called when at least one parameter was
                                ' parsed; other columns keep Cache unset.
                                SetTransformationCache(l_dccolum)
                            End If
                        End If
                    End If
                End If
                _colObjects.Add(l_dccolum)
            End If
        Next
        ' Stored after the loop so ProcessInput can read the error disposition and output ID
        ' without going back to the metadata for each row.
        _input0 = ComponentMetaData.InputCollection(0)
        _output0 = ComponentMetaData.OutputCollection(0)
        _toOutputRowBuffer = _output0.ID
        _needRowProcessing = _colObjects.Count > 0
    End Sub

    ''' <summary>
    ''' Runs the license check before the Try, so anything it throws is not turned into a
    ''' VS_ISBROKEN status by the handler below. Otherwise the checks run from structural to
    ''' per-parameter, and the first structural failure returns at once.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        Licensing.CheckLicense("IsDataCleansingTransformEnabled")
        Try
            ' A corrupt status from the base class returns immediately, since the checks below
            ' read the input collection and would be meaningless.
            Dim status As DTSValidationStatus = MyBase.Validate()

            If status = DTSValidationStatus.VS_ISCORRUPT Then
                Return status
            End If

            ' Input columns that refer to upstream columns which no longer exist ask the designer
            ' for new metadata rather than reporting an error.
            If Not ComponentMetaData.AreInputColumnsValid Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            If ComponentMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.Count <> ComponentMetaData.InputCollection(0).InputColumnCollection.Count Then
                ' VirtualInput mismatch the InputCollection (some column deleted from input but virtual column not selected that column)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA ' This will trigger ReinitializeMetaData. Default action not fix column between package upgrade.
            End If

            ' The component works on exactly one input; any other count is reported as corrupt.
            If ComponentMetaData.InputCollection.Count <> 1 Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input source needs to be added.", "", 0, False)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            ' The column list is rebuilt on every validation so that later edits are checked.
            GetMetaData(False)          ' Validation metadata only. Needs to set this way because picking the correct colum position during validation is uncertain.

            For Each oDCcolumn As DataCleansingInputColumn In _colObjects
                ' Validate parameters of each column (action). One column could have multiple parameters, example is the proper case transformation action which has 8 parameters
                If oDCcolumn.ActionParameters IsNot Nothing Then
                    For Each p As DataCleansingActionParameter In oDCcolumn.ActionParameters
                        If p.BindingType = Enums.ParameterTypeEnum.Column Then ' If parameter is bound to a column
                            ' The parameter stores both a column name and a lineage ID; an ID of
                            ' -1 means no lineage ID was recorded for the binding.
                            Dim colName As String = p.GetColName()
                            Dim colId As Integer = p.GetColID
                            Dim col As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 = GetInputColumnObjectByLineageId(colId)
                            If col Is Nothing AndAlso colId = -1 Then
                                ' Rename condition start here. If all parameters are not bonded; only (old) input column is bounded to a parameter then the column IndentificationString is the (old) column name which is already used to rename the column.
                                col = GetInputColumnObjectByLineageId(oDCcolumn.LineageID)
                            End If
                            If colId <> -1 AndAlso col Is Nothing Then ' Rename condition end here to check the package developer not change the old column name. !No column name case from input column is interpret by GetInputColumnObjectByLineageId
                                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Parameter [" & p.Name & "] has invalid binding for column [" & colName & "]. Make sure specified column [" & colName & "] exists in the input columns. To fix this error please select a valid column as parameter binding for action [" & oDCcolumn.Action.ToString & "]", "", 0, False)
                                Return DTSValidationStatus.VS_ISBROKEN
                            End If

                            ' Only the InputData parameter is compared against the target column:
                            ' the bound column is passed as the new column and the action's own
                            ' column as the old one.
                            If p.Name = PARAMETER_DEFAULT_INPUTDATA Then
                                ' Example: a bound source of length 50 feeding a target of length
                                ' 20 fires a truncation warning and still returns True, so only
                                ' the errors fired inside ValidateColumnsAndDataType change the
                                ' status here.
                                If Not ValidateColumnsAndDataType(oDCcolumn.Action, oDCcolumn, col.DataType, CType(oDCcolumn.DataType, DataType), col.Length, oDCcolumn.Length, col.Name, oDCcolumn.Name) Then
                                    ' The loop keeps going after a broken parameter so every other
                                    ' binding is still checked and reported in the same validation
                                    ' pass.
                                    status = DTSValidationStatus.VS_ISBROKEN
                                End If
                            End If


                        ElseIf p.BindingType = Enums.ParameterTypeEnum.Variable Then ' If parameter is bound to a variable, check if the variable exists
                            ' A variable binding is valid only if the variable exists in the
                            ' package; its value is read later, once, in SetTransformationCache.
                            If Not VariableDispenser.Contains(p.Value.ToString) Then
                                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Parameter [" & p.Name & "] has invalid binding for variable [" & p.Value.ToString & "]. Make sure specified variable [" & p.Value.ToString & "] exists in the package. To fix this error please select a valid variable as parameter binding for action [" & oDCcolumn.Action.ToString & "]", "", 0, False)
                                Return DTSValidationStatus.VS_ISBROKEN
                            End If
                        End If
                    Next
                End If
            Next

            Return status
        Catch ex As Exception
            ' Any unexpected exception, such as a missing custom property, is reported as an error
            ' event and marks the component broken instead of propagating.
            ComponentMetaData.FireError(0, ComponentMetaData.Name, ex.Message, "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End Try
    End Function

    ''' <summary>
    ''' Returns True when no check applies. Checks run only for DateFormatChange or when the source
    ''' column is longer than a non-zero target length. Each error fires an event and turns the
    ''' result to False; a length mismatch on other actions only warns.
    ''' </summary>
    Private Function ValidateColumnsAndDataType(ByVal actionEnum As Enums.DataCleansingActionEnum, ByVal inputColumnData As DataCleansingInputColumn, _
     ByVal inputColumnDataType As DataType, ByVal inputColumnDataType2 As DataType, _
     ByVal newInputColumnLength As Integer, ByVal oldInputColumnLength As Integer, _
     ByVal newInputColumnName As String, ByVal oldInputColumnName As String) As Boolean
        ' The four flags record whether each side is a real date type and whether its format
        ' parameter carries the "{{DT_DBTIMESTAMP}}" marker. The sides must agree: a date-typed
        ' column needs the marker, and a text column needs a format string.
        Dim inputFormatIsDateTime As Boolean = False
        Dim outputFormatIsDateTime As Boolean = False
        ' valid stays False, so each "status And valid" below makes the result False once any
        ' check fails.
        Dim valid As Boolean = False
        Dim status As Boolean = True

        ' Length zero on the target, as for non-string types, skips the length comparison, while
        ' DateFormatChange is always checked because its format parameters must match the column
        ' types.
        If (newInputColumnLength > oldInputColumnLength AndAlso oldInputColumnLength > 0) OrElse actionEnum = Enums.DataCleansingActionEnum.DateFormatChange Then
            Dim pUIF As DataCleansingActionParameter = Nothing
            Dim pUIT As DataCleansingActionParameter = Nothing
            Dim inputIsDateTime As Boolean = False
            If actionEnum = Enums.DataCleansingActionEnum.DateFormatChange Then
                ' For this action the parameter list is read by position: index 1 holds the input
                ' format and index 2 the output format, after the InputData parameter at index 0.
                pUIF = inputColumnData.ActionParameters(1)
                pUIT = inputColumnData.ActionParameters(2)
                inputIsDateTime = inputColumnDataType = DataType.DT_DBTIMESTAMP OrElse inputColumnDataType = DataType.DT_DBDATE OrElse inputColumnDataType = DataType.DT_DATE
                Dim outputIsDateTime As Boolean = inputColumnDataType2 = DataType.DT_DBTIMESTAMP OrElse inputColumnDataType2 = DataType.DT_DBDATE OrElse inputColumnDataType2 = DataType.DT_DATE

                If pUIF.Value.ToString = "{{DT_DBTIMESTAMP}}" Then
                    inputFormatIsDateTime = True
                End If

                If pUIT.Value.ToString = "{{DT_DBTIMESTAMP}}" Then
                    outputFormatIsDateTime = True
                End If

                ' A blank format cannot be parsed from or formatted to, so both must be filled in.
                If String.IsNullOrEmpty(pUIF.Value.ToString) OrElse String.IsNullOrEmpty(pUIT.Value.ToString) Then
                    Dim msgBoth As String = "Input or output date format can not be blank."
                    componentMetaData.FireError(0, componentMetaData.Name, msgBoth, "", 0, False)
                    status = status And valid
                End If

                ' Example: a DT_DBTIMESTAMP input column with from-format "yyyyMMdd" gives True
                ' against False and fires the input mismatch error.
                If (inputIsDateTime <> inputFormatIsDateTime) Then
                    Dim msgIn As String = "Datatype mismatch between input column [{0}] and input date format parameter [{1}]. Make sure input data format is correct."
                    msgIn = String.Format(msgIn, newInputColumnName, pUIF.Value)
                    componentMetaData.FireError(0, componentMetaData.Name, msgIn, "", 0, False)
                    status = status And valid
                End If

                If (outputIsDateTime <> outputFormatIsDateTime) Then
                    Dim msgOut As String = "Datatype mismatch between output column [{0}] and output date format parameter [{1}]. Make sure output data format is correct."
                    msgOut = String.Format(msgOut, oldInputColumnName, pUIT.Value)
                    componentMetaData.FireError(0, componentMetaData.Name, msgOut, "", 0, False)
                    status = status And valid
                End If

                ' A text output whose format string fits the target length returns True here,
                ' unless errors were fired above.
                If status AndAlso pUIT.Value.ToString <> "{{DT_DBTIMESTAMP}}" AndAlso pUIT.Value.ToString.Length <= oldInputColumnLength Then
                    Return True
                ElseIf Not status Then
                    Return False
                End If

            Else
                ' Non-date actions whose source is longer than the target only warn, so the
                ' package can still run and may truncate values.
                Dim msg As String = "Truncation may occur due to inserting data from data flow column [{0}] with a length of {1} to column [{2}] with a length of {3}."
                msg = String.Format(msg, newInputColumnName, newInputColumnLength, oldInputColumnName, oldInputColumnLength)
                componentMetaData.FireWarning(0, componentMetaData.Name, msg, "", 0)
            End If
        Else
            Return True
        End If
        Return status
    End Function

    ''' <summary>
    ''' Returns Nothing for negative IDs and for any lookup that throws, so callers can test for
    ''' Nothing instead of handling exceptions for unknown lineage IDs.
    ''' </summary>
    Private Function GetInputColumnObjectByLineageId(ByVal lineageId As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100
        Try
            If lineageId < 0 Then
                Return Nothing
            End If

            Return ComponentMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(lineageId)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The single input and two outputs created in ProvideComponentProperties are fixed; these
    ''' overrides report an error and change nothing.
    ''' </summary>
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove input.", "", 0, Nothing)
    End Sub

    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove output.", "", 0, Nothing)
    End Sub

    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input cannot be added.", "", 0, Nothing)
        Return Nothing
    End Function

    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "An output cannot be added.", "", 0, Nothing)
        Return Nothing
    End Function


    '=========================================================================================
    '   Dts Pipeline Methods functions
    '=========================================================================================

    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        ' Reinitialize the metadata 
        ReinitializeMetaData()
    End Sub

    ' The ProvideComponentProperties method is called when the component is first added to the data flow task.
    Public Overrides Sub ProvideComponentProperties()
        ' Clears any existing inputs, outputs and custom properties so the layout below is built
        ' from a known empty state.
        MyBase.RemoveAllInputsOutputsAndCustomProperties()

        ' Set Data Cleansing Transform properties
        ComponentMetaData.UsesDispositions = True

        ' The component uses no connection managers, so any runtime connections are removed.
        Dim runtimeConnectionCollection As IDTSRuntimeConnectionCollection100 = ComponentMetaData.RuntimeConnectionCollection
        runtimeConnectionCollection.RemoveAll()

        ' Add input and outputs
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New
        input.Name = "Data Cleansing Input"
        ' Failing the component is the default for rows whose action throws; the user can change
        ' it to ignore or redirect, and ProcessInput follows whichever is set.
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New
        output.Name = "Data Cleansing Output"
        ' Synchronous output: rows stay in the input buffer and actions change values in place,
        ' with no copy to a separate output buffer.
        output.SynchronousInputID = input.ID
        ' Both outputs share exclusion group 1, which is what lets ProcessInput send each row to
        ' either DirectRow or DirectErrorRow.
        output.ExclusionGroup = 1

        Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.New
        errorOutput.Name = "ErrorOutput"
        ' Marks this output as the error output that DirectErrorRow targets for redirected rows.
        errorOutput.IsErrorOut = True
        errorOutput.SynchronousInputID = input.ID
        errorOutput.ExclusionGroup = 1

        ' Set the component version
        SetComponentVersion()

        ' Set component properties
        ComponentMetaData.Name = "TF Data Cleansing Transform"
        ComponentMetaData.Description = "The Data Cleansing Transform transform allows you to handle some complex transformation."
        ComponentMetaData.ContactInfo = "Data Cleansing Transform; GarbeNix, Inc; Task Factory (c) 2010 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"
    End Sub

    ''' <summary>
    ''' Nothing is added to the base behaviour; the column layout comes from the user's selection of
    ''' input columns.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        ' Call base class
        MyBase.ReinitializeMetaData()
    End Sub

    ''' <summary>
    ''' Support upgrades of the component
    ''' </summary>
    ''' <param name="pipelineVersion">Version to be upgraded to</param>
    ''' <remarks></remarks>
    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
        ' Compares the version stored in the package with the component's current version. Only
        ' the 0 to 1 step has upgrade code; any lower stored version is then stamped with the
        ' current version.
        Dim currentComponentMetaDataVersion As Integer = GetComponentVersion()

        If ComponentMetaData.Version < currentComponentMetaDataVersion Then
            If ComponentMetaData.Version = 0 Then
                ' Version 0 to 1 upgrade
                PerformUpgradeVersion0To1()
            End If
            ' Update the current component version
            ComponentMetaData.Version = currentComponentMetaDataVersion
        End If
    End Sub

    ''' <summary>
    ''' Rewrites each column's ActionParameters so column bindings are stored as "#lineageID|name"
    ''' instead of CDATA sections, and flags the affected properties as containing lineage IDs.
    ''' </summary>
    Private Sub PerformUpgradeVersion0To1()
        ' Up grading column properties to convert to Lineage ID instead of column name
        For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection.Item(0).InputColumnCollection
            Try
                'get the custom property
                Dim inputPropertyCollection As IDTSCustomPropertyCollection100 = inputColumn.CustomPropertyCollection
                Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(inputPropertyCollection, "ActionParameters")
                If customProperty Is Nothing Then Continue For
                ' ContainsID tells the pipeline that the property value holds lineage IDs in "#ID"
                ' form, which is why the rewrite below prefixes each ID with "#".
                customProperty.ContainsID = True
                ' Group 2 captures the digits before "|" and group 3 the column name up to the
                ' next "]". Example: "<![CDATA[12|City]]>" gives ID 12 and name "City", and is
                ' rewritten to "#12|City".
                Dim regEx As New System.Text.RegularExpressions.Regex("<!\[(CDATA\[([0-9]+)\|)(.+?(?=\]))\]\]>", RegexOptions.IgnoreCase)
                Dim m As System.Text.RegularExpressions.MatchCollection = regEx.Matches(customProperty.Value.ToString)
                Dim txtProp As String = customProperty.Value.ToString
                For Each mt As Match In m
                    ' Get the lineage ID from the column name (mt)
                    Dim lineageID As Integer = -1
                    Dim colName As String = mt.Groups(3).Value
                    ' An ID that parses but no longer exists is looked up again by column name. If
                    ' the digits do not fit an Integer, TryParse leaves lineageID at 0 and that
                    ' value is written.
                    If Integer.TryParse(mt.Groups(2).Value, lineageID) Then
                        If Not DoesLineageIdExist(lineageID) Then
                            lineageID = GetLineageIdFromColumnName(colName)
                        End If
                    End If
                    ' Replace changes every occurrence of the matched text, so identical bindings
                    ' repeated in one property are rewritten together.
                    txtProp = txtProp.Replace(mt.Groups(0).Value, ("#" & lineageID & "|" & colName))
                Next
                ' Writing the value back is what saves the upgrade; a failure anywhere for one
                ' column is swallowed by the empty Catch, leaving that column unchanged while the
                ' others are still upgraded.
                customProperty.Value = txtProp
            Catch ex As Exception
            End Try
        Next

        Try
            ' The output columns' OutputLineageID properties are flagged the same way; unlike the
            ' input loop, a failure here aborts the upgrade with an exception.
            For Each pc As IDTSOutputColumn100 In ComponentMetaData.OutputCollection.Item(0).OutputColumnCollection
                Dim customPropertyCollection As IDTSCustomPropertyCollection100 = pc.CustomPropertyCollection
                Dim customProperty As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(customPropertyCollection, "OutputLineageID")
                If customProperty IsNot Nothing Then
                    customProperty.ContainsID = True
                End If
            Next
        Catch ex As Exception
            Throw New System.Exception("Could not upgrade version. Error was " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before ProcessInput because GetMetaData(True) resolves the buffer positions and
    ''' builds the caches that every Action_ method reads.
    ''' </summary>
    Public Overrides Sub PreExecute()
        If ComponentMetaData.Name.EndsWith("--DEBUG") Then
            _isDebug = True
        End If

        If _isDebug Then
            ' Get the net case proper case reference file path
            ComponentMetaData.FireInformation(0, "Net Case Location", Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "ProperCaseRefFile", "NetCase.ref").ToString, "", 0, False)
        End If

        ' Sets the Input column Metadata
        GetMetaData(True)
    End Sub

    ''' <summary>
    ''' Walks every row of the buffer, applies all column actions and forwards the row. A failing
    ''' row is handled according to the input's ErrorRowDisposition: ignored and forwarded,
    ''' redirected to the error output, or raised to fail the component.
    ''' </summary>
    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
        Try
            ' The buffer is kept in a field so the Action_ methods called through ProcessActions
            ' can reach it.
            _pipelineBuffer = buffer
            ' id is given to GetErrorOutputInfo and then used as the output ID for DirectErrorRow.
            Dim id As Integer = -1
            Dim idx As Integer = -1
            While buffer.NextRow()
                Try
                    If _needRowProcessing Then
                        ' Sets all of the datacleansing actions for the row.
                        ProcessActions()
                    End If
                    ' Values were already changed in place, so forwarding the row is all that
                    ' remains.
                    buffer.DirectRow(_toOutputRowBuffer)
                Catch ex As Exception
                    ' Actions run column by column, so columns handled before the failing one keep
                    ' their new values in this row whichever disposition applies.
                    _strErrorMsg = ex.Message
                    GetErrorOutputInfo(id, idx)
                    Select Case _input0.ErrorRowDisposition
                        Case DTSRowDisposition.RD_IgnoreFailure
                            ' The row continues down the normal output with the failing column
                            ' left as the action last wrote it.
                            buffer.DirectRow(_toOutputRowBuffer)
                        Case DTSRowDisposition.RD_RedirectRow
                            ' If the error output is attached, send this row to the error path, along with the error code and which column caused the error. 
                            buffer.DirectErrorRow(id, iMaxErrorRowsSent, _dataCleansingInputColumn.LineageID)
                        ' Fail disposition: the exception names the failing column and action,
                        ' then passes through the outer handler, which wraps it again and stops
                        ' the data flow.
                        Case Else
                            Throw New PipelineComponentHResultException("ProcessInput failed: [Column Name=" & _dataCleansingInputColumn.Name & ", Action=" & _dataCleansingInputColumn.Action.ToString & "]. Error: " & ex.Message, -1)
                    End Select
                End Try
            End While
        Catch ex As Exception
            Throw New System.Exception("ProcessInput failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the error code sent with redirected rows into readable text, built from the column,
    ''' action and message left behind by the most recent row failure; any other code gives an empty
    ''' string.
    ''' </summary>
    Public Overrides Function DescribeRedirectedErrorCode(ByVal iErrorCode As Integer) As String
        If iErrorCode = iMaxErrorRowsSent Then
            Return String.Format(MSG_ERROR_REDIR, _dataCleansingInputColumn.Action.ToString, _dataCleansingInputColumn.Name, _strErrorMsg)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Applies each configured action to the current row, in _colObjects order. An action that
    ''' reads another column through InputDataColumnIndex sees any value an earlier column's action
    ''' already wrote in this row. An action value with no branch here leaves the row untouched.
    ''' </summary>
    Private Sub ProcessActions()
        Dim cur_drow As DataCleansingInputColumn = Nothing
        For Each cur_drow In _colObjects
            ' These two fields are the only way the Action_ methods know which column they are
            ' working on, so they must be set before every call.
            _dataCleansingInputColumn = cur_drow
            _bufferColIndex = cur_drow.BufferColumnIndex
            If cur_drow.Action = Enums.DataCleansingActionEnum.ConvertBlankToNULL Then
                Action_ConvertBlankToNULL()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.ConvertBlankToUserDefinedValue Then
                Action_ConvertBlankToUserDefinedValue()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.ConvertNULLToUserDefinedValue Then
                Action_ConvertNULLToUserDefinedValue()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.DateFormatChange Then
                Action_DateFormatChange()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.ProperCase Then
                Action_ProperCase()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.AlphaNumericAction Then
                Action_AlphaNumericAction()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords Then
                Action_ReplaceSpecifiedCharactersOrWords()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.TrimCharacters Then
                Action_TrimCharacters()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.TrimCharactersFromStart Then
                Action_TrimCharactersFromStart()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.TrimCharactersFromEnd Then
                Action_TrimCharactersFromEnd()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.TrimEx Then
                Action_TrimEx()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.TrimExStart Then
                Action_TrimExStart()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.TrimExEnd Then
                Action_TrimExEnd()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue Then
                Action_ConvertBadDateTimeToSpecifiedValue()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.RegXReplace Then
                Action_RegXReplace()
            ElseIf cur_drow.Action = Enums.DataCleansingActionEnum.RegXExtract Then
                Action_RegXExtract()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Checks that the value parses as a date and leaves it unchanged if it does; when parsing
    ''' throws, the cached replacement text is written instead. An empty cached format uses
    ''' DateTime.Parse with current culture rules, while a non-empty one requires ParseExact to
    ''' match exactly. Example: format "yyyy-MM-dd" and value "abc" make ParseExact throw, so the
    ''' replacement is written.
    ''' </summary>
    Public Sub Action_ConvertBadDateTimeToSpecifiedValue()
        If Not _pipelineBuffer(_bufferColIndex) Is Nothing Then
            If _dataCleansingInputColumn.IsValueCached Then
                Try
                    If _dataCleansingInputColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                        Dim d As DateTime = DateTime.Parse(_pipelineBuffer.GetString(_bufferColIndex), Nothing)
                    Else
                        Dim d As DateTime = DateTime.ParseExact(_pipelineBuffer.GetString(_bufferColIndex), _dataCleansingInputColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat, Nothing)
                    End If
                Catch
                    _pipelineBuffer.SetString(_bufferColIndex, _dataCleansingInputColumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith.ToString)
                End Try
            Else
                ' A column-bound parameter is not supported for this action; the exception is
                ' handled by the row disposition like any other row failure.
                Throw New System.Exception("Action_ConvertBadDateTimeToSpecifiedValue: Reading parameter value from column not implemented.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' NULL values are left alone. An exactly empty string always becomes NULL, while a value of
    ''' only white space becomes NULL only when the trim check is on. Example: "   " becomes NULL
    ''' with the check on and stays "   " with it off.
    ''' </summary>
    Private Sub Action_ConvertBlankToNULL()
        If Not _pipelineBuffer.IsNull(_bufferColIndex) Then
            _sEntireValue = _pipelineBuffer.GetString(_bufferColIndex)
            If _sEntireValue = "" Then
                _pipelineBuffer.SetNull(_bufferColIndex)
            Else
                If _dataCleansingInputColumn.IsValueCached Then
                    If _dataCleansingInputColumn.Cache.ConvertBlankToNULL_DoCheckAfterTrim Then
                        If _sEntireValue.Trim = String.Empty Then
                            _pipelineBuffer.SetNull(_bufferColIndex)
                        End If
                    End If
                Else
                    ' When the flag is bound to a column, it is read from that column's buffer
                    ' position for each row, so it can differ from row to row.
                    If _pipelineBuffer.GetBoolean(_dataCleansingInputColumn.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim.BufferColumnIndex) Then
                        If _sEntireValue.Trim = String.Empty Then
                            _pipelineBuffer.SetNull(_bufferColIndex)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces a non-NULL value that is empty after trimming with the configured value, but only
    ''' when the trim check is on; with the check off nothing is replaced, even an exactly empty
    ''' string. NULL values are left for ConvertNULLToUserDefinedValue.
    ''' </summary>
    Private Sub Action_ConvertBlankToUserDefinedValue()
        If Not _pipelineBuffer.IsNull(_bufferColIndex) Then
            _sEntireValue = _pipelineBuffer.GetString(_bufferColIndex)

            If _dataCleansingInputColumn.IsValueCached Then
                If _dataCleansingInputColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim Then
                    If _sEntireValue.Trim = String.Empty Then
                        _pipelineBuffer.SetString(_bufferColIndex, _dataCleansingInputColumn.Cache.ConvertBlankToUDV_ToValue.ToString)
                    End If
                End If
            Else
                ' When the column as a whole is not cached, each of the two parameters is resolved
                ' on its own, so one may come from a column in this row while the other keeps its
                ' cached value.
                If Not _dataCleansingInputColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.IsValueCached Then
                    _bDoCheckAfterTrim = _pipelineBuffer.GetBoolean(_dataCleansingInputColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.BufferColumnIndex)
                Else
                    _bDoCheckAfterTrim = _dataCleansingInputColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim
                End If
                If Not _dataCleansingInputColumn.Cache.ConvertBlankToUDV_P2_ToValue.IsValueCached Then
                    _sToValue = _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.ConvertBlankToUDV_P2_ToValue.BufferColumnIndex)
                Else
                    _sToValue = _dataCleansingInputColumn.Cache.ConvertBlankToUDV_ToValue
                End If
                If _bDoCheckAfterTrim Then
                    If _sEntireValue.Trim = String.Empty Then
                        _pipelineBuffer.SetString(_bufferColIndex, _sToValue.ToString)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only on NULL values. The replacement is assigned through the buffer indexer, so its
    ''' type must be convertible to the column's data type or the row fails.
    ''' </summary>
    Private Sub Action_ConvertNULLToUserDefinedValue()
        If _pipelineBuffer.IsNull(_bufferColIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer(_bufferColIndex) = _dataCleansingInputColumn.Cache.ConvertNULLToUDV_ToValue
            Else
                ' A column-bound replacement copies the value of the other column in the same row.
                _pipelineBuffer(_bufferColIndex) = _pipelineBuffer(_dataCleansingInputColumn.Cache.ConvertNULLToUDV_P1_ToValue.BufferColumnIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads from the InputData column and writes to this column, with the count limiting
    ''' replacements from position 0, where -1 replaces every match. Example: chars "ab" give the
    ''' pattern "[\x61\x62]", and with replacement "-" and limit 1, "abc" becomes "-bc".
    ''' </summary>
    Private Sub Action_ReplaceSpecifiedCharactersOrWords()
        If Not _pipelineBuffer(_bufferColIndex) Is Nothing Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, _dataCleansingInputColumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj.Replace(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex), _dataCleansingInputColumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue, _dataCleansingInputColumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements, 0))
            Else
                Throw New System.Exception("Action_ReplaceSpecifiedCharactersOrWords: Reading parameter value from column not implemented.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses one of three conversions from the "{{DT_DBTIMESTAMP}}" markers cached for each side:
    ''' text to text, text to date, or date to text. When both sides are marked as dates no branch
    ''' matches and the value is left unchanged. Parse failures throw and follow the row
    ''' disposition.
    ''' </summary>
    Private Sub Action_DateFormatChange()
        If _dataCleansingInputColumn.IsValueCached Then
            If Not _dataCleansingInputColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not _dataCleansingInputColumn.Cache.DateFormatChange_IsInput_DateTime Then
                ' Text to text: NULL stays NULL, and an empty string is copied through unchanged.
                ' Otherwise the text is parsed with the from-format and written back with the
                ' to-format, for example from "yyyyMMdd" to "dd/MM/yyyy".
                If _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
                    _pipelineBuffer.SetNull(_bufferColIndex)
                ElseIf Not String.IsNullOrEmpty(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex)) Then
                    Dim inputDate As String = _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex)
                    Dim outputDate As String = DateTime.ParseExact(inputDate, _dataCleansingInputColumn.Cache.DateFormatChange_FromFormat, Nothing).ToString(_dataCleansingInputColumn.Cache.DateFormatChange_ToFormat)

                    _pipelineBuffer(_bufferColIndex) = outputDate
                Else
                    _pipelineBuffer(_bufferColIndex) = _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex)
                End If
            ElseIf _dataCleansingInputColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not _dataCleansingInputColumn.Cache.DateFormatChange_IsInput_DateTime Then
                ' Text to date: an empty source becomes NULL, and otherwise the parsed DateTime is
                ' stored directly in the date-typed target.
                If Not String.IsNullOrEmpty(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex)) Then
                    Dim inputDate As String = _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex)
                    Dim outputDate As Date = DateTime.ParseExact(inputDate, _dataCleansingInputColumn.Cache.DateFormatChange_FromFormat, Nothing)
                    _pipelineBuffer(_bufferColIndex) = outputDate
                Else
                    _pipelineBuffer.SetNull(_bufferColIndex)
                End If
            ElseIf Not _dataCleansingInputColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso _dataCleansingInputColumn.Cache.DateFormatChange_IsInput_DateTime Then
                ' Date to text: the source DateTime is formatted with the to-format, and NULL
                ' stays NULL.
                If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
                    Dim outputDate As String = _pipelineBuffer.GetDateTime(_dataCleansingInputColumn.Cache.InputDataColumnIndex).ToString(_dataCleansingInputColumn.Cache.DateFormatChange_ToFormat)
                    _pipelineBuffer(_bufferColIndex) = outputDate
                Else
                    _pipelineBuffer.SetNull(_bufferColIndex)
                End If
            End If
        Else
            Throw New System.Exception("Action_DateFormatChange: Reading parameter value from column not implemented.")
        End If
    End Sub

    ''' <summary>
    ''' Maps the stored action name to a character-class pattern returned through regx. The classes
    ''' cover ASCII letters and digits only, so accented letters count as non-alpha. An unknown name
    ''' throws, which happens in PreExecute, before any row is read.
    ''' </summary>
    Private Function GetAlphaNumericActionEnumFromString(ByVal str As String, ByRef regx As String) As AlphaNumericActionEnum
        Select Case str

            Case AlphaNumericActionEnum.ReplaceAlpha.ToString
                regx = "[a-zA-Z]"
                Return AlphaNumericActionEnum.ReplaceAlpha
            Case AlphaNumericActionEnum.ReplaceAlphaNumeric.ToString
                regx = "[a-zA-Z0-9]"
                Return AlphaNumericActionEnum.ReplaceAlphaNumeric
            Case AlphaNumericActionEnum.ReplaceNumeric.ToString
                regx = "[0-9]"
                Return AlphaNumericActionEnum.ReplaceNumeric
            Case AlphaNumericActionEnum.ReplaceNonAlpha.ToString
                regx = "[^A-Za-z]"
                Return AlphaNumericActionEnum.ReplaceNonAlpha
            Case AlphaNumericActionEnum.ReplaceNonAlphaNumeric.ToString
                regx = "[^A-Za-z0-9]"
                Return AlphaNumericActionEnum.ReplaceNonAlphaNumeric
            Case AlphaNumericActionEnum.ReplaceNonNumeric.ToString
                regx = "[^0-9]"
                Return AlphaNumericActionEnum.ReplaceNonNumeric
            Case Else
                Throw New System.Exception("[" & str & "] Action not implemented")
        End Select
    End Function

    ''' <summary>
    ''' Replaces every character matching the cached class with the replacement value. Example:
    ''' ReplaceNonNumeric with "" turns "a1b2" into "12". A NULL source writes NULL to the target.
    ''' </summary>
    Private Sub Action_AlphaNumericAction()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, _dataCleansingInputColumn.Cache.AlphaNumericAction_RegX_Obj.Replace(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex), _dataCleansingInputColumn.Cache.AlphaNumericAction_ReplacementValue))
            Else
                Throw New System.Exception("Action_AlphaNumericAction: Reading parameter value from column not implemented.")
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub
    
    ''' <summary>
    ''' The same scheme as the character and word replacement, but with the user's own pattern; a
    ''' limit of -1 replaces every match, and a NULL source writes NULL.
    ''' </summary>
    Private Sub Action_RegXReplace()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, _dataCleansingInputColumn.Cache.RegXReplace_RegX_Obj.Replace(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex), _dataCleansingInputColumn.Cache.RegXReplace_ReplacementValue, _dataCleansingInputColumn.Cache.RegXReplace_MaximumReplacements, 0))
            Else
                Throw New System.Exception("Action_RegXReplace: Reading parameter value from column not implemented.")
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Writes the extracted text from the InputData column into this column, using the cached
    ''' pattern, placeholder, separator, match limit and no-match value; a NULL source writes NULL.
    ''' </summary>
    Private Sub Action_RegXExtract()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, DoRegXExtact(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex), _dataCleansingInputColumn.Cache.RegXExtract_RegX_Obj, _
                                                                     _dataCleansingInputColumn.Cache.RegXExtract_Extract_Placeholder, _dataCleansingInputColumn.Cache.RegXExtract_Separator, _
                                                                     _dataCleansingInputColumn.Cache.RegXExtract_MaximumMatch, _dataCleansingInputColumn.Cache.RegXExtract_NoMatchValue))
            Else
                Throw New System.Exception("Action_RegXExtract: Reading parameter value from column not implemented.")
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub

    ''' <summary>
    ''' maxmatch -1 collects every match, a value above 1 collects up to that many, and any other
    ''' value, including 0 and 1, takes only the first match. An empty extractPhysical keeps the
    ''' whole match; otherwise Match.Result expands it, so "$1" yields group 1. Example: "\d+" on
    ''' "a1b22c333" with maxmatch 2 and separator "," gives "1,22".
    ''' </summary>
    Private Function DoRegXExtact(ByVal input As String, ByVal reg As Regex, ByVal extractPhysical As String, ByVal separator As String, ByVal maxmatch As Integer, ByVal noMatchValue As String) As String
        Dim outputResult As String = ""
        Dim count As Integer = 0
        Dim comparer As String = String.Empty
        Dim unlimited = (maxmatch = -1)
        Dim retainEntireMatchValue = String.IsNullOrEmpty(extractPhysical)

        If unlimited OrElse maxmatch > 1 Then
            Dim matches As MatchCollection = reg.Matches(input)
            For Each m As Match In matches
                ' The first match starts the result and later ones are appended after the
                ' separator, so no leading or trailing separator is produced.
                If count = 0 Then
                    If retainEntireMatchValue Then
                        comparer = m.Value
                    Else
                        comparer = m.Result(extractPhysical)
                    End If
                Else
                    If retainEntireMatchValue Then
                        comparer = comparer & separator & m.Value
                    Else
                        comparer = comparer & separator & m.Result(extractPhysical)
                    End If
                End If
                count = count + 1
                If Not unlimited AndAlso count >= maxmatch Then
                    Exit For
                End If
            Next
            ' count stays 0 only when nothing matched, and then the configured no-match value is
            ' returned instead of an empty string.
            If count > 0 Then
                outputResult = comparer
            Else
                outputResult = noMatchValue
            End If
        Else
            Dim m As Match = reg.Match(input)
            If m.Success Then
                If retainEntireMatchValue Then
                    outputResult = m.Value
                Else
                    outputResult = m.Result(extractPhysical)
                End If
            Else
                outputResult = noMatchValue
            End If
        End If
        Return outputResult
    End Function

    ''' <summary>
    ''' Builds a pattern that alternates the search words first and then a character class of the
    ''' search characters. Example: words "cat|dog" with no characters give "(cat)|(dog)", and
    ''' adding character "x" gives "(cat)|(dog)|[\x78]".
    ''' </summary>
    Private Function BuildComplexRegxPattern(ByVal sSearchChars As String, ByVal sSearchWords As String, ByVal cDelimiter As Char) As String
        Dim chars As String = ""
        Dim rs As String = ""
        Dim x As String = ""

        Dim a As Char
        Dim c As Integer

        ' Build search char string
        If Not String.IsNullOrEmpty(sSearchChars) Then
            For Each a In sSearchChars.ToCharArray
                c = AscW(a)
                If c > 255 Then
                    chars = chars & "\u" & c.ToString("X4")
                ElseIf a = CType(vbCr, Char) Then
                    chars = chars & "\r"
                ElseIf a = CType(vbLf, Char) Then
                    chars = chars & "\n"
                ElseIf a = CType(vbTab, Char) Then
                    chars = chars & "\t"
                Else
                    chars = chars & "\x" & Asc(a).ToString("X2")
                End If
            Next
            chars = "[" & chars & "]"
        End If

        ' Build search word string
        rs = ""
        If (Not String.IsNullOrEmpty(sSearchWords)) Then
            For Each x In sSearchWords.Split(cDelimiter)
                If Not String.IsNullOrEmpty(x) Then
                    ' A word made of one repeated character becomes a counted repeat, so "---"
                    ' becomes "(-{3})" and "a" becomes "(a{1})". Other words are inserted without
                    ' escaping, so regex metacharacters inside them keep their regex meaning.
                    If x.Replace(Left(x, 1), "") = String.Empty Then
                        rs = rs & "(" & Left(x, 1) & "{" & x.Length & "})|"
                    Else
                        rs = rs & "(" & x & ")|"
                    End If
                End If
            Next
        End If

        ' The trailing "|" is kept when a character class follows, because it then joins the last
        ' word to the class; it is removed only when there are words but no characters.
        If chars = "" AndAlso rs <> "" Then rs = rs.Substring(0, rs.Length - 1)
        chars = rs & chars
        Return chars
    End Function

    ''' <summary>
    ''' Trims any of the cached characters from both ends of the InputData value; a NULL source
    ''' writes NULL. Example: cached characters "*#" turn "**ab#" into "ab".
    ''' </summary>
    Private Sub Action_TrimCharacters()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).Trim(_dataCleansingInputColumn.Cache.TrimAny_Chars))
            Else
                ' A column-bound trim set goes through Convert.ToChar, which accepts only a
                ' one-character string, so that column must hold exactly one character per row.
                _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).Trim(Convert.ToChar(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.TrimAny_P1.BufferColumnIndex))))
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub
    ''' <summary>
    ''' Trims white space from both ends of the InputData value into this column; it takes no
    ''' parameters beyond the input data, and a NULL source writes NULL.
    ''' </summary>
    Private Sub Action_TrimEx()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).Trim)
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub
    ''' <summary>
    ''' Trims white space from the start only; a NULL source writes NULL.
    ''' </summary>
    Private Sub Action_TrimExStart()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).TrimStart)
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Trims white space from the end only; a NULL source writes NULL.
    ''' </summary>
    Private Sub Action_TrimExEnd()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).TrimEnd)
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub
    ''' <summary>
    ''' Like TrimCharacters but only at the start; a column-bound set must again be a single
    ''' character per row.
    ''' </summary>
    Private Sub Action_TrimCharactersFromStart()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).TrimStart(_dataCleansingInputColumn.Cache.TrimAnyStart_Chars))
            Else
                _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).TrimStart(Convert.ToChar(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.TrimAnyStart_P1.BufferColumnIndex))))
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Like TrimCharacters but only at the end; a column-bound set must again be a single character
    ''' per row.
    ''' </summary>
    Private Sub Action_TrimCharactersFromEnd()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            If _dataCleansingInputColumn.IsValueCached Then
                _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).TrimEnd(_dataCleansingInputColumn.Cache.TrimAnyEnd_Chars))
            Else
                _pipelineBuffer.SetString(_bufferColIndex, _pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex).TrimEnd(Convert.ToChar(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.TrimAnyEnd_P1.BufferColumnIndex))))
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Applies proper casing to the InputData value. Simple mode uses StrConv; otherwise the value
    ''' goes through the cached case converter object, which this column reuses for every row by
    ''' overwriting Text_In. A NULL source writes NULL.
    ''' </summary>
    Private Sub Action_ProperCase()
        If Not _pipelineBuffer.IsNull(_dataCleansingInputColumn.Cache.InputDataColumnIndex) Then
            ' If the text style is SimpleProperCase use the simple VB proper case converter.
            If _dataCleansingInputColumn.Cache.ProperCase_UseSimpleProperCase Then
                ' VB's Proper Case is simple it uppercases the first letter and every letter that follows a non-alpha character
                _pipelineBuffer.SetString(_bufferColIndex, StrConv(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex), VbStrConv.ProperCase))
            Else
                ' The text is URL-encoded before conversion and decoded afterwards, so spaces and
                ' special characters pass through the converter as escape sequences and come back
                ' unchanged.
                Dim inputValue As String = HttpUtility.UrlEncode(_pipelineBuffer.GetString(_dataCleansingInputColumn.Cache.InputDataColumnIndex))
                _dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Text_In = inputValue
                _dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Convert()

                ' A non-empty Return_Code means the conversion failed; the known codes are mapped
                ' to readable messages and every code throws, so the row follows the error
                ' disposition.
                If _dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Return_Code <> "" Then
                    Select Case _dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Return_Code
                        Case "R35"
                            Throw New System.Exception("Reference File Not Found")
                        Case "T00"
                            Throw New System.Exception("Case Table Limit: 16,384")
                        Case "L00"
                            Throw New System.Exception("Evaluation Period Expired")
                        Case "L01"
                            Throw New System.Exception("Static Key Validation Failed")
                        ' Select Case with a string range matches any code that sorts between
                        ' "L50" and "L69" inclusive.
                        Case "L50" To "L69"
                            Throw New System.Exception("NetCase.Return_Code: " & _dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Return_Code & vbCrLf & "License Validation Failed")
                        Case Else
                            Throw New System.Exception("NetCase.Return_Code: " & _dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Return_Code)
                    End Select
                Else
                    Dim outputValue As String = HttpUtility.UrlDecode(_dataCleansingInputColumn.Cache.ProperCase_NetCase_Obj.Text_Out)
                    _pipelineBuffer.SetString(_bufferColIndex, outputValue)
                End If
            End If
        Else
            _pipelineBuffer.SetNull(_bufferColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Resolves everything an action needs once per run: which buffer column supplies the input,
    ''' each parameter's variable or literal value, and any compiled Regex. It also sets the
    ''' column's IsValueCached, which is True only when none of the action's parameters is bound to
    ''' a column. Most Action_ methods throw at row time when it is False.
    ''' </summary>
    Private Sub SetTransformationCache(ByVal oDCcolumn As DataCleansingInputColumn)
        oDCcolumn.Cache = New TransformationCache()

        Dim pInputDataColumn As DataCleansingActionParameter = Nothing

        Dim p1 As DataCleansingActionParameter = Nothing
        Dim p2 As DataCleansingActionParameter = Nothing
        Dim p3 As DataCleansingActionParameter = Nothing
        Dim p4 As DataCleansingActionParameter = Nothing
        Dim p5 As DataCleansingActionParameter = Nothing
        Dim p6 As DataCleansingActionParameter = Nothing
        Dim p7 As DataCleansingActionParameter = Nothing

        Dim vInputDataColumn As Object
        Dim v1 As Object
        Dim v2 As Object
        Dim v3 As Object
        Dim v4 As Object
        Dim v5 As Object
        Dim v6 As Object

        ' The first parameter may be the input data column
        Dim pStartIndex As Integer = 0
        ' -1 is what GetColumnPosition returns when the InputData parameter has no lineage ID or
        ' its column is not found; the input then falls back to the action's own column.
        Dim COL_PARAMETER_INDEX As Integer = -1
        If Not oDCcolumn.ActionParameters Is Nothing Then
            If oDCcolumn.ActionParameters.Count > 0 Then
                ' When the first parameter is the InputData binding, the action's own parameters
                ' start at index 1, so p1 is always the first real parameter.
                If oDCcolumn.ActionParameters(0).Name = PARAMETER_DEFAULT_INPUTDATA Then
                    pInputDataColumn = oDCcolumn.ActionParameters(0)
                    pStartIndex = 1
                End If
            End If

            ' Each p is filled only if the list is long enough. Example: three parameters with
            ' InputData first give p1 and p2, and p3 to p7 stay Nothing.
            If oDCcolumn.ActionParameters.Count >= pStartIndex + 1 Then
                p1 = oDCcolumn.ActionParameters(pStartIndex)
                SetPropertyIsValueCached(p1)
            End If

            If oDCcolumn.ActionParameters.Count >= pStartIndex + 2 Then
                p2 = oDCcolumn.ActionParameters(pStartIndex + 1)
                SetPropertyIsValueCached(p2)
            End If

            If oDCcolumn.ActionParameters.Count >= pStartIndex + 3 Then
                p3 = oDCcolumn.ActionParameters(pStartIndex + 2)
                SetPropertyIsValueCached(p3)
            End If

            If oDCcolumn.ActionParameters.Count >= pStartIndex + 4 Then
                p4 = oDCcolumn.ActionParameters(pStartIndex + 3)
                SetPropertyIsValueCached(p4)
            End If

            If oDCcolumn.ActionParameters.Count >= pStartIndex + 5 Then
                p5 = oDCcolumn.ActionParameters(pStartIndex + 4)
                SetPropertyIsValueCached(p5)
            End If

            If oDCcolumn.ActionParameters.Count >= pStartIndex + 6 Then
                p6 = oDCcolumn.ActionParameters(pStartIndex + 5)
                SetPropertyIsValueCached(p6)
            End If

            If oDCcolumn.ActionParameters.Count >= pStartIndex + 7 Then
                p7 = oDCcolumn.ActionParameters(pStartIndex + 6)
                SetPropertyIsValueCached(p7)
            End If
        End If

        If Not pInputDataColumn Is Nothing Then
            ' The input may come from a different column than the one being written, which is how
            ' the actions read one column and write another.
            oDCcolumn.Cache.InputDataColumnIndex = GetColumnPosition(pInputDataColumn)
            If oDCcolumn.Cache.InputDataColumnIndex = COL_PARAMETER_INDEX Then
                oDCcolumn.Cache.InputDataColumnIndex = oDCcolumn.BufferColumnIndex
            End If
        Else
            oDCcolumn.Cache.InputDataColumnIndex = oDCcolumn.BufferColumnIndex
        End If

        ' Each branch evaluates its parameters, caches the values it can and stores the parameter
        ' objects for column-bound lookups. Column-bound parameters evaluate to Nothing, so their
        ' cached values keep the TransformationCache defaults.
        Select Case oDCcolumn.Action
            Case Enums.DataCleansingActionEnum.ProperCase
                ' Proper case reads the IsValueCached of all seven parameters below, so this
                ' action needs seven parameters after the InputData binding.
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)
                v2 = EvaluateParameterValueBasedOnType(p3)
                v3 = EvaluateParameterValueBasedOnType(p4)
                v4 = EvaluateParameterValueBasedOnType(p5)
                v5 = EvaluateParameterValueBasedOnType(p6)
                v6 = EvaluateParameterValueBasedOnType(p7)
                Dim n As NetCase.NetCase = New NetCase.NetCase
                n.Static_Key_Name = "<NETCASE_STATIC_KEY_NAME>"
                n.Static_Key = "<NETCASE_STATIC_KEY>"

                ' The reference file path comes from the registry value ProperCaseRefFile and
                ' falls back to "NetCase.ref" when that value is absent. If the key itself is
                ' missing, GetValue returns Nothing and the same fallback is used.
                n.Reference_File_Path = If(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "ProperCaseRefFile", "NetCase.ref"), "NetCase.ref").ToString
                If Not vInputDataColumn Is Nothing Then
                    n.Text_Style = vInputDataColumn.ToString
                End If
                If Not v1 Is Nothing Then
                    n.Convert_Irish_Surnames = Convert.ToBoolean(v1)
                End If
                If Not v2 Is Nothing Then
                    n.Typographic_Apostrophe = Convert.ToBoolean(v2)
                End If
                If Not v3 Is Nothing Then
                    n.Correct_Common_Misspell = Convert.ToBoolean(v3)
                End If
                If Not v4 Is Nothing Then
                    n.Alphanumeric_Upper = Convert.ToBoolean(v4)
                End If
                If Not v5 Is Nothing Then
                    n.No_Vowels_Upper = Convert.ToBoolean(v5)
                End If
                If Not v6 Is Nothing Then
                    n.Ignore_Mixed_Case = Convert.ToBoolean(v6)
                End If

                oDCcolumn.Cache.ProperCase_NetCase_Obj = n

                ' The simple mode is chosen from p1's raw Value, not from its evaluated value, so
                ' a style supplied through a variable never selects it.
                If p1.Value.ToString = "SimpleProperCase" Then
                    oDCcolumn.Cache.ProperCase_UseSimpleProperCase = True
                Else
                    oDCcolumn.Cache.ProperCase_UseSimpleProperCase = False
                End If

                oDCcolumn.Cache.ProperCase_P1_Style = p1
                oDCcolumn.Cache.ProperCase_P2_Convert_Irish_Surnames = p2
                oDCcolumn.Cache.ProperCase_P3_Typographic_Apostrophe = p3
                oDCcolumn.Cache.ProperCase_P4_Correct_Common_Misspell = p4
                oDCcolumn.Cache.ProperCase_P5_Alphanumeric_Upper = p5
                oDCcolumn.Cache.ProperCase_P6_No_Vowels_Upper = p6
                oDCcolumn.Cache.ProperCase_P7_Ignore_Mixed_Case = p7

                ' The column counts as cached only when all seven parameters are literal or
                ' variable bound.
                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached AndAlso p3.IsValueCached AndAlso p4.IsValueCached AndAlso p5.IsValueCached AndAlso p6.IsValueCached AndAlso p7.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertBlankToNULL
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                If Not vInputDataColumn Is Nothing Then
                    ' The trim check flag must convert to Boolean; a column-bound flag leaves the
                    ' default and is read per row instead.
                    oDCcolumn.Cache.ConvertBlankToNULL_DoCheckAfterTrim = Convert.ToBoolean(vInputDataColumn)
                End If

                oDCcolumn.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim = p1

                oDCcolumn.IsValueCached = p1.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertBlankToUserDefinedValue
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)

                If Not vInputDataColumn Is Nothing Then
                    oDCcolumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim = Convert.ToBoolean(vInputDataColumn)
                End If

                If Not v1 Is Nothing Then
                    ' The replacement value is stored as the object it evaluated to and turned
                    ' into a string only when written.
                    oDCcolumn.Cache.ConvertBlankToUDV_ToValue = v1
                End If

                oDCcolumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim = p1
                oDCcolumn.Cache.ConvertBlankToUDV_P2_ToValue = p2

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertNULLToUserDefinedValue
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                If Not vInputDataColumn Is Nothing Then
                    ' Kept as the evaluated object so ConvertNULLToUserDefinedValue can assign it
                    ' through the buffer indexer with its own type.
                    oDCcolumn.Cache.ConvertNULLToUDV_ToValue = vInputDataColumn
                End If

                oDCcolumn.Cache.ConvertNULLToUDV_P1_ToValue = p1

                oDCcolumn.IsValueCached = p1.IsValueCached

            Case Enums.DataCleansingActionEnum.DateFormatChange
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)

                If Not vInputDataColumn Is Nothing Then
                    oDCcolumn.Cache.DateFormatChange_FromFormat = vInputDataColumn.ToString
                End If
                If Not v1 Is Nothing Then
                    oDCcolumn.Cache.DateFormatChange_ToFormat = v1.ToString
                End If

                oDCcolumn.Cache.DateFormatChange_P1_FromFormat = p1
                oDCcolumn.Cache.DateFormatChange_P2_ToFormat = p2

                ' Set if data needs to be convert to DateTime
                If oDCcolumn.Cache.DateFormatChange_P1_FromFormat.Value.ToString.ToUpper = "{{DT_DBTIMESTAMP}}" Then
                    oDCcolumn.Cache.DateFormatChange_IsInput_DateTime = True
                End If

                ' Set if data needs to be convert to DateTime
                If oDCcolumn.Cache.DateFormatChange_P2_ToFormat.Value.ToString.ToUpper = "{{DT_DBTIMESTAMP}}" Then
                    oDCcolumn.Cache.DateFormatChange_IsOutput_DateTime = True
                End If

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached

            Case Enums.DataCleansingActionEnum.AlphaNumericAction
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)
                Dim regx_pattern As String = ""
                ' The action name must evaluate to a value, because ToString is called on it
                ' directly.
                oDCcolumn.Cache.AlphaNumericAction_Action = GetAlphaNumericActionEnumFromString(vInputDataColumn.ToString, regx_pattern)
                ' The pattern is compiled once here and shared by every row of this column.
                oDCcolumn.Cache.AlphaNumericAction_RegX_Obj = New System.Text.RegularExpressions.Regex(regx_pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                oDCcolumn.Cache.AlphaNumericAction_RegX_Pattern = regx_pattern
                If Not v1 Is Nothing Then
                    oDCcolumn.Cache.AlphaNumericAction_ReplacementValue = v1.ToString
                End If

                oDCcolumn.Cache.AlphaNumericAction_P1_Action = p1
                oDCcolumn.Cache.AlphaNumericAction_P2_ReplacementValue = p2

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached
            Case Enums.DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)
                v2 = EvaluateParameterValueBasedOnType(p3)
                v3 = EvaluateParameterValueBasedOnType(p4)
                v4 = EvaluateParameterValueBasedOnType(p5)

                If Not v2 Is Nothing Then
                    ' Apply escape characters ("\r\n" -> CrLf)
                    oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue = New String(GetEscapedCharArray(v2.ToString))
                End If

                If Not vInputDataColumn Is Nothing AndAlso Not v1 Is Nothing Then
                    ' The pattern is built only when both the characters and the words evaluated
                    ' to values, with words separated by "|".
                    oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern = BuildComplexRegxPattern(vInputDataColumn.ToString, v1.ToString, "|"c)
                End If

                If Not v3 Is Nothing Then
                    ' The Regex object is created only when the ignore-case flag evaluated to a
                    ' value, and this flag alone picks the case-insensitive option.
                    If Convert.ToBoolean(v3) Then
                        oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New System.Text.RegularExpressions.Regex(oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
                    Else
                        oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New System.Text.RegularExpressions.Regex(oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                    End If
                End If
                If Not v4 Is Nothing Then
                    ' -1 is the default limit, which Regex.Replace treats as replacing every
                    ' match.
                    oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = Convert.ToInt32(v4)
                Else
                    oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = -1
                End If

                oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_P1_SearchChars = p1
                oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_P2_SearchWords = p2
                oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_P3_ReplacementValue = p3
                oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_P4_IgnoreCase = p4
                oDCcolumn.Cache.ReplaceSpecifiedCharactersOrWords_P5_MaximumReplacements = p5

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached AndAlso p3.IsValueCached AndAlso p4.IsValueCached AndAlso p5.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimCharacters
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                If Not vInputDataColumn Is Nothing Then
                    ' Escapes in the trim set are decoded first. Example: "\t " gives the two
                    ' characters tab and space.
                    oDCcolumn.Cache.TrimAny_Chars = GetEscapedCharArray(CType(vInputDataColumn, String))
                End If

                oDCcolumn.Cache.TrimAny_P1 = p1

                oDCcolumn.IsValueCached = p1.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimCharactersFromStart
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                If Not vInputDataColumn Is Nothing Then
                    oDCcolumn.Cache.TrimAnyStart_Chars = GetEscapedCharArray(CType(vInputDataColumn, String))
                End If

                oDCcolumn.Cache.TrimAnyStart_P1 = p1

                oDCcolumn.IsValueCached = p1.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimCharactersFromEnd
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                If Not vInputDataColumn Is Nothing Then
                    oDCcolumn.Cache.TrimAnyEnd_Chars = GetEscapedCharArray(CType(vInputDataColumn, String))
                End If

                oDCcolumn.Cache.TrimAnyEnd_P1 = p1

                oDCcolumn.IsValueCached = p1.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)

                If Not vInputDataColumn Is Nothing Then
                    ' An empty format makes the run-time check use DateTime.Parse instead of
                    ' ParseExact.
                    oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = CType(vInputDataColumn, String)
                Else
                    oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty
                End If
                If Not v1 Is Nothing Then
                    oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = v1
                    ' "{GETDATE()}" is swapped for a timestamp taken here, once per run, so every
                    ' bad value gets the same text. With no format that is today's date as
                    ' ToString renders it; with a format it is the current time in that format.
                    If v1.ToString.ToUpper = PARAMETER_DEFAULT_GETDATE.ToUpper Then
                        If oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                            oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Today.ToString
                        Else
                            oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Now.ToString(oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat)
                        End If
                    End If
                End If

                oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_P1_DateFormat = p1
                oDCcolumn.Cache.ConvertBadDateTimeToSpecifiedValue_P2_ReplaceBadDateWith = p2

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached


            Case Enums.DataCleansingActionEnum.RegXReplace
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)
                v2 = EvaluateParameterValueBasedOnType(p3)
                v3 = EvaluateParameterValueBasedOnType(p4)

                If Not vInputDataColumn Is Nothing Then
                    oDCcolumn.Cache.RegXReplace_RegX_Pattern = CType(vInputDataColumn, String)
                End If
                If Not v1 Is Nothing Then
                    ' Escapes in the replacement are decoded, so "\n" in the setting inserts a
                    ' line feed; regex substitutions such as "$1" pass through unchanged.
                    oDCcolumn.Cache.RegXReplace_ReplacementValue = Me.ReplaceEscapeSequence(CStr(v1))
                End If
                If Not v2 Is Nothing Then
                    If Convert.ToBoolean(v2) Then
                        oDCcolumn.Cache.RegXReplace_RegX_Obj = New System.Text.RegularExpressions.Regex(oDCcolumn.Cache.RegXReplace_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
                    Else
                        oDCcolumn.Cache.RegXReplace_RegX_Obj = New System.Text.RegularExpressions.Regex(oDCcolumn.Cache.RegXReplace_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                    End If
                End If
                If Not v3 Is Nothing Then
                    ' -1 when the limit is not set, which replaces every match.
                    oDCcolumn.Cache.RegXReplace_MaximumReplacements = CType(v3, Integer)
                Else
                    oDCcolumn.Cache.RegXReplace_MaximumReplacements = -1
                End If

                oDCcolumn.Cache.RegXReplace_P1_RegX_Pattern = p1
                oDCcolumn.Cache.RegXReplace_P2_ReplacementValue = p2
                oDCcolumn.Cache.RegXReplace_P3_IgnoreCase = p3
                oDCcolumn.Cache.RegXReplace_P4_MaximumReplacements = p4

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached AndAlso p3.IsValueCached AndAlso p4.IsValueCached

            Case Enums.DataCleansingActionEnum.RegXExtract
                vInputDataColumn = EvaluateParameterValueBasedOnType(p1)
                v1 = EvaluateParameterValueBasedOnType(p2)
                v2 = EvaluateParameterValueBasedOnType(p3)
                v3 = EvaluateParameterValueBasedOnType(p4)
                v4 = EvaluateParameterValueBasedOnType(p5)
                v5 = EvaluateParameterValueBasedOnType(p6)

                If Not vInputDataColumn Is Nothing Then
                    oDCcolumn.Cache.RegXExtract_RegX_Pattern = CStr(vInputDataColumn)
                End If

                If Not v1 Is Nothing Then
                    oDCcolumn.Cache.RegXExtract_Extract_Placeholder = CStr(v1)
                End If

                If Not v2 Is Nothing Then
                    If Convert.ToBoolean(v2) Then
                        oDCcolumn.Cache.RegXExtract_RegX_Obj = New System.Text.RegularExpressions.Regex(oDCcolumn.Cache.RegXExtract_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Compiled)
                    Else
                        oDCcolumn.Cache.RegXExtract_RegX_Obj = New System.Text.RegularExpressions.Regex(oDCcolumn.Cache.RegXExtract_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                    End If
                End If

                If Not v3 Is Nothing Then
                    oDCcolumn.Cache.RegXExtract_NoMatchValue = CStr(v3)
                Else
                    ' With no value set, a row with no match gets an empty string.
                    oDCcolumn.Cache.RegXExtract_NoMatchValue = ""
                End If

                ' The separator's escapes are decoded, so "\r\n" in the setting joins matches with
                ' line breaks.
                oDCcolumn.Cache.RegXExtract_Separator = ReplaceEscapeSequence(CStr(v4))
                ' The limit is passed to DoRegXExtact unchanged: -1 means every match, above 1 a
                ' capped list, and 0 or 1 only the first match.
                oDCcolumn.Cache.RegXExtract_MaximumMatch = CInt(v5)

                oDCcolumn.Cache.RegXExtract_P1_RegX_Pattern = p1
                oDCcolumn.Cache.RegXExtract_P2_Extract_Placeholder = p2
                oDCcolumn.Cache.RegXExtract_P3_IgnoreCase = p3
                oDCcolumn.Cache.RegXExtract_P4_NoMatchValue = p4
                oDCcolumn.Cache.RegXExtract_P5_Separator = p5
                oDCcolumn.Cache.RegXExtract_P6_MaximumMatch = p6

                oDCcolumn.IsValueCached = p1.IsValueCached AndAlso p2.IsValueCached AndAlso p3.IsValueCached AndAlso p4.IsValueCached AndAlso p5.IsValueCached AndAlso p6.IsValueCached
        End Select
    End Sub

    Private Function BuildComplexRegxPatternPlaceholder() As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Column-bound parameters can change from row to row and are marked not cached; any other
    ''' binding is treated as fixed for the run. A Nothing parameter is ignored, so missing trailing
    ''' parameters are safe to pass.
    ''' </summary>
    Private Sub SetPropertyIsValueCached(ByVal oDCactionParameter As DataCleansingActionParameter)
        If Not oDCactionParameter Is Nothing Then
            If oDCactionParameter.BindingType = Enums.ParameterTypeEnum.Column Then
                oDCactionParameter.IsValueCached = False
            Else
                oDCactionParameter.IsValueCached = True ' If in use that means value is not changing
            End If
        End If
    End Sub

    ' Replace escape sequences with the proper characters and return them as a character array
    Private Function GetEscapedCharArray(ByVal s As String) As Char()
        ' Example: "\t," becomes a tab followed by a comma.
        s = ReplaceEscapeSequence(s)
        Return s.ToCharArray()
    End Function

    ' Replace escape sequences with the proper characters
    Public Function ReplaceEscapeSequence(ByVal s As String) As String
        ' Each "\\" pair is split out first and becomes a single backslash, so the input \\n stays
        ' a backslash followed by n, and \\0 stays a backslash followed by 0.
        Return String.Join("\", Array.ConvertAll(s.Split(New String() {"\\"}, StringSplitOptions.None), Function(p As String) p.Replace("\t", ControlChars.Tab).Replace("\n", ControlChars.Lf).Replace("\r", ControlChars.Cr).Replace("\'", "'").Replace("\" & ControlChars.Quote, ControlChars.Quote).Replace("\0", ControlChars.NullChar).Replace("\v", ControlChars.VerticalTab)))
    End Function

    ''' <summary>
    ''' Maps placeholder text in user values: exactly "{NULL}" becomes Nothing, every "{SPACE}"
    ''' becomes one space, and Nothing is returned as Nothing. Example: "A{SPACE}B" becomes "A B".
    ''' </summary>
    Public Function ReplaceKnownPlaceHolders(ByVal s As String) As String
        If s IsNot Nothing Then
            If s = PARAMETER_DEFAULT_NULL Then
                Return Nothing
            Else
                Return s.Replace(PARAMETER_DEFAULT_SPACE, " ")
            End If
        Else
            Return s
        End If
    End Function
#End Region


#Region "Helper to get value based on parameter"

    ''' <summary>
    ''' Column-bound parameters return Nothing and only have their buffer position recorded, so the
    ''' caller must read them per row. Variables are read once here, and any other binding returns
    ''' the literal Value.
    ''' </summary>
    Private Function EvaluateParameterValueBasedOnType(ByVal DCactionParameter As DataCleansingActionParameter) As Object
        Select Case DCactionParameter.BindingType
            Case Enums.ParameterTypeEnum.Column
                SetBufferColumnIndex(DCactionParameter)
                Return Nothing
            Case Enums.ParameterTypeEnum.Variable
                Return GetVariableValue(CStr(DCactionParameter.Value))
            Case Else ' Parameter type
                Return (DCactionParameter.Value)
        End Select
    End Function

    ''' <summary>
    ''' Returns the buffer position of the parameter's bound column, or -1 when the parameter has no
    ''' lineage ID or no input column carries it.
    ''' </summary>
    Private Function GetColumnPosition(ByVal DCactionParameter As DataCleansingActionParameter) As Integer
        Dim bufferID As Integer = ComponentMetaData.InputCollection(0).Buffer
        Dim colId As Integer = DCactionParameter.GetColID
        If colId = -1 Then
            Return colId
        End If
        For Each c As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            If c.LineageID = colId Then
                Return BufferManager.FindColumnByLineageID(bufferID, c.LineageID)
            End If
        Next
        Return (-1)
    End Function

    ''' <summary>
    ''' Records the buffer position of the parameter's bound column; when no input column has its
    ''' lineage ID, BufferColumnIndex is left as it was.
    ''' </summary>
    Private Sub SetBufferColumnIndex(ByVal DCactionParameter As DataCleansingActionParameter)
        Dim bufferID As Integer = ComponentMetaData.InputCollection(0).Buffer
        Dim colId As Integer = DCactionParameter.GetColID
        For Each inputColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            If inputColumn.LineageID = colId Then
                DCactionParameter.BufferColumnIndex = BufferManager.FindColumnByLineageID(bufferID, inputColumn.LineageID)
                Exit Sub
            End If
        Next

    End Sub

    ' Returns a variable value
    Private Function GetVariableValue(ByVal varName As String) As Object
        ' Locks the variable for reading, copies its value and unlocks it. The value is taken once
        ' in PreExecute, so changes to the variable during the data flow are not seen by the
        ' actions. A missing variable or failed lock throws.
        If VariableDispenser.Contains(varName) Then
            Dim vars As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables100 = Nothing
            VariableDispenser.LockOneForRead(varName, vars)
            If Not vars Is Nothing Then
                Dim theValue As Object = vars(varName).Value
                vars.Unlock()
                Return theValue
            Else
                Throw New System.Exception(String.Format("Could not retrieve the value for variable '{0}'", varName))
            End If
        Else
            Throw New System.Exception(String.Format("Variable '{0}' does not exist", varName))
        End If
    End Function

#End Region
End Class
End Namespace
