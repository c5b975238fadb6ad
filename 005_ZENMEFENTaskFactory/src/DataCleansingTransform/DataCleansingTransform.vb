' Cleans column values inside a synchronous data-flow transform, applying one configured action
' per input column to each row as it passes through. At design time Validate rebuilds the column
' list from each column's custom properties and checks parameter bindings, data types and lengths.
' At run time PreExecute rebuilds the same list with buffer indexes and a per-column cache of
' parsed parameters, compiled regular expressions and variable values. ProcessInput then walks
' every row, calls ApplyTransformationToRow to run each column's action in list order, and sends
' the row to the main output or the error output. The current buffer, column and exception message
' are instance fields shared by the row loop, the action methods and the error description.
Imports System.Math
Imports System.Data.OleDb
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Security.Cryptography
Imports Garbenix.TaskFactory.Utilities
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports ZENMEFEN.TaskFactory.DataCleansingTransform.Enums
Imports ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingTransform
Imports Microsoft.Win32

Namespace DataCleansingTransform

    ''' <summary>
    ''' Registers the class as a pipeline transform with its display name, icon and editor type. The
    ''' component has one input, one synchronous output and one error output, and refuses any change
    ''' to that layout.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute(DisplayName:="TF Data Cleansing Transform", Description:="The data cleansing transformation can apply various complex data cleansing actions in high performace way to input data.", _
     IconResource:="ZENMEFEN.TaskFactory.DataCleansingTransform.ico", UITypeName:="ZENMEFEN.TaskFactory.DataCleansingTransform.UI.DataCleansingTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
     ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform)> _
    Public Class DataCleansingTransform
        Inherits BasePipelineComponent

#Region "Private and Constant Variables"

        ''' <summary>
        ''' Set in PreExecute when the component name ends with "--DEBUG"; it only controls an extra
        ''' information message.
        ''' </summary>
        Private _mDebugMode As Boolean = False
        ''' <summary>
        ''' Columns that have an action other than None, in input column order. Validate fills it
        ''' without buffer indexes and PreExecute fills it with buffer indexes and caches.
        ''' </summary>
        Private _mBufferIndexesToProcess As List(Of DataCleansingInputColumn)
        Private _output1 As IDTSOutput100
        Private _input1 As IDTSInput100
        ''' <summary>
        ''' Output ID cached in PopulateColumnsMetaData so that DirectRow does not look it up again
        ''' for each row.
        ''' </summary>
        Private _output1ID As Integer
        ''' <summary>
        ''' False when no column has an action, so ProcessInput forwards rows untouched and skips
        ''' the per-row loop over actions.
        ''' </summary>
        Private _bProcessBufferForTransform As Boolean
        ''' <summary>
        ''' Buffer being processed, stored by ProcessInput so that the parameterless action methods
        ''' can reach it.
        ''' </summary>
        Private _mCurrentBuffer As PipelineBuffer
        ''' <summary>
        ''' Buffer index of the column the current action writes to, set before each action runs.
        ''' </summary>
        Private _mCurrentColIndex As Integer
        ''' <summary>
        ''' Column whose action is running. The error handler in ProcessInput and
        ''' DescribeRedirectedErrorCode read it to name the failing column.
        ''' </summary>
        Private _mCurrentColumn As DataCleansingInputColumn

        ' column names
        Private Const ColInputData As String = "InputData"

        ' Hard coded placeholder values for a null value.
        Private Const PH_NULL As String = "{NULL}"
        ''' <summary>
        ''' Placeholder text that ReplaceKnownPlaceHolders turns into a single space.
        ''' </summary>
        Private Const PH_SPACE As String = "{SPACE}"
        ''' <summary>
        ''' A bad-date replacement value equal to this text, in any letter case, is replaced in
        ''' CacheParameterInfo by the current date or time.
        ''' </summary>
        Private Const PH_GETDATE As String = "{GETDATE()}"

#End Region

#Region "Local functions"

        ''' <summary>
        ''' Rebuilds the action list from the input columns' custom properties. With
        ''' bProcesForBuffer False only metadata is read, because BufferManager is available only at
        ''' run time. With True, each column also gets its buffer index and, if it has parameters, a
        ''' filled cache.
        ''' </summary>
        Private Sub PopulateColumnsMetaData(ByVal bProcesForBuffer As Boolean)
            ' The list is reused and cleared rather than replaced, so repeated validations do not
            ' leave old entries behind.
            If Me._mBufferIndexesToProcess Is Nothing Then
                Me._mBufferIndexesToProcess = New List(Of DataCleansingInputColumn)
            Else
                Me._mBufferIndexesToProcess.Clear()
            End If

            ' Buffer ID of the input; FindColumnByLineageID needs it to turn a lineage ID into a
            ' column position in that buffer.
            Dim bufferindex As Integer = Me.ComponentMetaData.InputCollection(0).Buffer

            For Each aColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                ' Check and see if any properties were added
                If aColumn.CustomPropertyCollection.Count > 0 Then
                    ' The Action property holds the enum as an integer, and ActionParameters holds
                    ' the parameter set as XML that LoadParametersFromXml parses.
                    Dim tempAction As DataCleansingActionEnum = CType(CInt(aColumn.CustomPropertyCollection("Action").Value), DataCleansingActionEnum)
                    Dim xmlActionParams As String = aColumn.CustomPropertyCollection("ActionParameters").Value.ToString

                    ' Add the column to the collection of transformations
                    If tempAction <> DataCleansingActionEnum.None Then
                        Dim newTransAction As DataCleansingActionEnum = tempAction
                        ' The column's own type, length, code page, scale and precision travel
                        ' with the entry, so validation can compare them with the column bound as
                        ' input data.
                        Dim newTransColumn As New DataCleansingInputColumn(aColumn.Name, CType(aColumn.DataType, DataTypeEnum), aColumn.Length, aColumn.CodePage, aColumn.Scale, aColumn.Precision)
                        newTransColumn.LineageID = aColumn.LineageID
                        newTransColumn.Action = newTransAction
                        newTransColumn.LoadParametersFromXml(xmlActionParams)

                        ' Run-time pass only. The cache depends on buffer indexes and variable
                        ' values, which exist only during execution.
                        If bProcesForBuffer Then
                            ' Find the index of the column in the buffer
                            Dim bufferColumnIndex As Integer = Me.BufferManager.FindColumnByLineageID(bufferindex, aColumn.LineageID)

                            ' Buffer the index
                            newTransColumn.BufferColumnIndex = bufferColumnIndex

                            ' Cache param info
                            If newTransAction <> DataCleansingActionEnum.None AndAlso _
                                   newTransColumn.ActionParameters IsNot Nothing AndAlso newTransColumn.ActionParameters.Count > 0 Then
                                ' Columns without parameters never get a cache, so any action that
                                ' reads Cache needs at least one parameter to have been loaded.
                                CacheParameterInfo(newTransColumn)
                            End If
                        End If

                        Me._mBufferIndexesToProcess.Add(newTransColumn)
                    End If
                End If
            Next

            Me._input1 = Me.ComponentMetaData.InputCollection(0)
            Me._output1 = Me.ComponentMetaData.OutputCollection(0)
            Me._output1ID = Me._output1.ID

            ' An empty list turns per-row processing off, and rows then go straight to the output.
            Me._bProcessBufferForTransform = Me._mBufferIndexesToProcess.Count > 0
        End Sub

#End Region

#Region "Design time"

        ''' <summary>
        ''' Checks the component in a fixed order: license, base validation, column metadata, input
        ''' count, and then each parameter binding of every action column. Binding errors return at
        ''' once. Data-type or truncation failures only mark the result as broken, so every column
        ''' still gets its messages.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            ' check license
            Licensing.CheckLicense("IsDataCleansingTransformEnabled")

            Try
                ' A corrupt base result is returned as it is. Any other base result is carried on
                ' and can be downgraded to VS_ISBROKEN further down.
                Dim result As DTSValidationStatus = MyBase.Validate()
                If result = DTSValidationStatus.VS_ISCORRUPT Then
                    Return result
                End If

                'Return VS_NEEDSNEWMETADATA if external metadata is not valid
                If ComponentMetaData.AreInputColumnsValid = False Then
                    ' Asks the designer to refresh metadata when upstream columns have changed.
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' Validate input/output columns
                If CInt(Me.ComponentMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.Count) <> CInt(Me.ComponentMetaData.InputCollection(0).InputColumnCollection.Count) Then
                    ' Every upstream column must be selected as an input column. Any difference in
                    ' count, for example 10 virtual columns against 9 selected, asks for new
                    ' metadata.
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' Only one input is expected; any other count is reported as corrupt.
                If Me.ComponentMetaData.InputCollection.Count <> 1 Then
                    Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "An input source needs to be added.", "", 0, False)
                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                ' At design time the list is built without buffer indexes, because BufferManager
                ' exists only at run time. It is rebuilt on every validation so that later edits
                ' are checked. PreExecute rebuilds it with buffer indexes.
                PopulateColumnsMetaData(False)

                ' Only columns with an action reach this loop, because PopulateColumnsMetaData
                ' skips the rest.
                For Each transCol As DataCleansingInputColumn In Me._mBufferIndexesToProcess

                    ' Column-bound parameters must point to an existing input column, and
                    ' variable-bound parameters to an existing package variable.
                    If transCol.ActionParameters IsNot Nothing Then
                        ' Validate input columns
                        For Each param As DataCleansingActionParameter In transCol.ActionParameters

                            If param.BindingType = ParameterTypeEnum.Column Then

                                Dim inputColumnName As String = param.GetColName
                                ' An ID of -1 means no column was chosen. The binding then falls
                                ' back to the action's own column, looked up by its lineage ID.
                                Dim inputColumnID As Integer = param.GetColID

                                Dim foundcol As IDTSInputColumn100 = GetInputColumnByLineageID(inputColumnID)
                                ' The fallback applies only to -1; any other ID that is not found
                                ' is a broken binding.
                                If foundcol Is Nothing AndAlso inputColumnID = -1 Then
                                    foundcol = GetInputColumnByLineageID(transCol.LineageID)
                                End If

                                ' A real ID that matches no input column stops validation with an
                                ' error that names the parameter and the column.
                                If inputColumnID <> -1 AndAlso foundcol Is Nothing Then
                                    Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Parameter [" & param.Name & "] has invalid binding for column [" & inputColumnName & "]. Make sure specified column [" & inputColumnName & "] exists in the input columns. To fix this error please select a valid column as parameter binding for action [" & transCol.Action.ToString & "]", "", 0, False)
                                    Return DTSValidationStatus.VS_ISBROKEN
                                End If
                                ' Only the InputData parameter decides which column is read, so
                                ' only it is checked against the target column's type and length.
                                If param.Name = ColInputData Then
                                    If Not ValidateTransform_For_DataType_And_Truncation(transCol.Action, transCol, foundcol.DataType, CType(transCol.DataType, DataType), foundcol.Length, transCol.Length, foundcol.Name, transCol.Name) Then
                                        result = DTSValidationStatus.VS_ISBROKEN
                                    End If
                                End If

                            ElseIf param.BindingType = ParameterTypeEnum.Variable Then
                                ' Validate variable exist in the package or not
                                If Not Me.VariableDispenser.Contains(param.Value.ToString) Then
                                    ' Variable bindings are checked by name against the package's
                                    ' variable dispenser.
                                    Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Parameter [" & param.Name & "] has invalid binding for variable [" & param.Value.ToString & "]. Make sure specified variable [" & param.Value.ToString & "] exists in the package. To fix this error please select a valid variable as parameter binding for action [" & transCol.Action.ToString & "]", "", 0, False)
                                    Return DTSValidationStatus.VS_ISBROKEN
                                End If
                            End If

                        Next

                    End If

                Next

                ' Either the base result or VS_ISBROKEN when a type or truncation check failed.
                Return result
            Catch ex As Exception
                ' Any unexpected exception during validation is reported as an error and marks the
                ' component as broken rather than ending design-time work.
                Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, ex.Message, "", 0, False)
                ' Return Failure
                Return DTSValidationStatus.VS_ISBROKEN
            End Try

        End Function

        ''' <summary>
        ''' Returns False only after firing an error; every path that fires no error returns True.
        ''' Truncation raises a warning but still returns True.
        ''' </summary>
        Private Function ValidateTransform_For_DataType_And_Truncation(ByVal action As DataCleansingActionEnum, ByVal current_column As DataCleansingInputColumn, ByVal in_col_datatype As DataType, ByVal out_col_datatype As DataType, ByVal in_col_length As Integer, ByVal out_col_length As Integer, ByVal in_col_name As String, ByVal out_col_name As String) As Boolean
            ' Always False. Combining it with And turns bIsValuationValid to False once any date
            ' check fails.
            Dim validation_error As Boolean = False
            Dim bIsValuationValid As Boolean = True
            ' And binds tighter than OrElse, so this reads as (input longer than a positive output
            ' length) or (DateFormatChange). Date actions are always checked. Other actions are
            ' checked only for real narrowing: lengths 50 to 20 warn, while an output length of 0,
            ' as for non-string types, is never checked.
            If in_col_length > out_col_length AndAlso out_col_length > 0 OrElse action = DataCleansingActionEnum.DateFormatChange Then
                If action = DataCleansingActionEnum.DateFormatChange Then
                    ' Takes the first positions after InputData as the from-format and to-format,
                    ' which matches the order CacheParameterInfo reads them in.
                    Dim inputDateFormatParams As DataCleansingActionParameter = current_column.ActionParameters(1)
                    Dim outputDateFormatParams As DataCleansingActionParameter = current_column.ActionParameters(2)
                    ' Column types that count as date or time on each side.
                    Dim bInputDataFlowIsDateTime As Boolean = (in_col_datatype = DataType.DT_DBTIMESTAMP Or _
                                                               in_col_datatype = DataType.DT_DBDATE Or in_col_datatype = DataType.DT_DATE)
                    Dim bOutputDataFlowIsDateTime As Boolean = (out_col_datatype = DataType.DT_DBTIMESTAMP Or _
                                                                out_col_datatype = DataType.DT_DBDATE Or out_col_datatype = DataType.DT_DATE)
                    Dim bInputParamIsDateTime, bOutputParamIsDateTime As Boolean
                    ' The text "{{DT_DBTIMESTAMP}}" as a format marks that side as a real date
                    ' value rather than formatted text. Here the match is exact;
                    ' CacheParameterInfo compares in upper case.
                    If inputDateFormatParams.Value.ToString = "{{DT_DBTIMESTAMP}}" Then
                        bInputParamIsDateTime = True
                    End If
                    If outputDateFormatParams.Value.ToString = "{{DT_DBTIMESTAMP}}" Then
                        bOutputParamIsDateTime = True
                    End If
                    ' Both formats are required; an empty one is an error.
                    If String.IsNullOrEmpty(inputDateFormatParams.Value.ToString) OrElse String.IsNullOrEmpty(outputDateFormatParams.Value.ToString) Then
                        Dim error_message As String = "Input or output date format can not be blank."
                        Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, error_message, "", 0, False)
                        bIsValuationValid = bIsValuationValid And validation_error
                    End If
                    ' Each side's column type must agree with its format parameter. For example, a
                    ' DT_WSTR input with "{{DT_DBTIMESTAMP}}" as input format, or a DT_DBTIMESTAMP
                    ' input with a text pattern, is a mismatch.
                    If bInputDataFlowIsDateTime <> bInputParamIsDateTime Then
                        Dim error_message As String = "Datatype mismatch between input column [{0}] and input date format parameter [{1}]. Make sure input data format is correct."
                        error_message = String.Format(error_message, in_col_name, inputDateFormatParams.Value)
                        Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, error_message, "", 0, False)
                        bIsValuationValid = bIsValuationValid And validation_error
                    End If

                    If bOutputDataFlowIsDateTime <> bOutputParamIsDateTime Then
                        Dim error_message As String = "Datatype mismatch between output column [{0}] and output date format parameter [{1}]. Make sure output data format is correct."
                        error_message = String.Format(error_message, out_col_name, outputDateFormatParams.Value)
                        Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, error_message, "", 0, False)
                        bIsValuationValid = bIsValuationValid And validation_error
                    End If

                    ' Validation: Output Date Format string length should be less than output column length.
                    ' Skip validation if output format is "{{DT_DBTIMESTAMP}}" 
                    If bIsValuationValid AndAlso outputDateFormatParams.Value.ToString <> "{{DT_DBTIMESTAMP}}" AndAlso _
                            outputDateFormatParams.Value.ToString.Length <= out_col_length Then
                        ' Valid, and the output pattern fits in the output column, for example
                        ' "yyyy-MM-dd" (10 characters) in a 20-character column.
                        Return (True)
                    Else
                        If bIsValuationValid Then
                            '// All good, so do nothing here...
                        Else
                            ' At least one error has already been fired, so False is returned.
                            Return bIsValuationValid
                        End If
                    End If
                Else
                    ' for normal condition, Throw warning for the truncation...
                    Dim error_message As String = "Truncation may occur due to inserting data from data flow column [{0}] with a length of {1} to column [{2}] with a length of {3}."
                    ' The message names both columns and their lengths so that the designer user
                    ' can widen the output column.
                    error_message = String.Format(error_message, in_col_name, in_col_length, out_col_name, out_col_length)
                    Me.ComponentMetaData.FireWarning(0, Me.ComponentMetaData.Name, error_message, "", 0)
                End If
            Else
                Return (True)
            End If

            Return bIsValuationValid
        End Function

        ''' <summary>
        ''' Returns Nothing for negative IDs and for any ID the collection rejects, so callers can
        ''' test for Nothing instead of catching exceptions.
        ''' </summary>
        Private Function GetInputColumnByLineageID(ByVal LineageID As Integer) As IDTSInputColumn100
            Try
                If LineageID < 0 Then
                    Return Nothing
                End If
                Return Me.ComponentMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(LineageID)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The input layout is fixed by ProvideComponentProperties, so removal is refused with an
        ''' error.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)
            Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Cannot remove input.", "", 0, False)
        End Sub

        ''' <summary>
        ''' Outputs cannot be removed either; removing one would break the main and error output
        ''' pairing.
        ''' </summary>
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Cannot remove output.", "", 0, False)
        End Sub

        ''' <summary>
        ''' Adding inputs or outputs is refused and returns Nothing, keeping the one-input,
        ''' two-output shape.
        ''' </summary>
        Public Overrides Function InsertInput(ByVal insertPlacement As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSInsertPlacement, ByVal inputID As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100
            Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "An input cannot be added.", "", 0, False)
            Return Nothing
        End Function

        Public Overrides Function InsertOutput(ByVal insertPlacement As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSInsertPlacement, ByVal outputID As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100
            Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "An output cannot be added.", "", 0, False)
            Return Nothing
        End Function

        ''' <summary>
        ''' Attaching an upstream path rebuilds metadata through the base class so that the new
        ''' upstream columns become visible.
        ''' </summary>
        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
            MyBase.ReinitializeMetaData()
        End Sub

        ''' <summary>
        ''' Builds the fixed layout: one input that fails the component by default on row errors,
        ''' plus a main output and an error output. Both outputs are synchronous with the input and
        ''' share exclusion group 1, so each row is directed to exactly one of them.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' Turns on error dispositions, so the input's ErrorRowDisposition can be set to ignore
            ' or redirect as well as fail.
            Me.ComponentMetaData.UsesDispositions = True
            Me.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            ' Add Inputs
            Dim inputTransform As IDTSInput100 = Me.ComponentMetaData.InputCollection.New
            inputTransform.Name = "Data Cleansing Input"
            ' Default behaviour for row errors; ProcessInput reads this setting for every failing
            ' row.
            inputTransform.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            ' Add Output
            Dim outputTransform As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.New
            outputTransform.Name = "Data Cleansing Output"
            outputTransform.SynchronousInputID = inputTransform.ID
            ' An exclusion group other than 0 means rows are only delivered when DirectRow or
            ' DirectErrorRow is called, which ProcessInput does for every row.
            outputTransform.ExclusionGroup = 1

            ' Add Error Output
            Dim outputError As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.New
            outputError.Name = "ErrorOutput"
            outputError.IsErrorOut = True
            outputError.SynchronousInputID = inputTransform.ID
            outputError.ExclusionGroup = 1

            ' Stores the current component version; PerformUpgrade compares it with the version
            ' saved in a package.
            Me.SetComponentVersion()

            ' Set the metadata
            With Me.ComponentMetaData
                .Name = "TF Data Cleansing Transform"
                .Description = "The Data Cleansing Transform transform allows you to handle some complex transformation."
                .ContactInfo = "Data Cleansing Transform; Northwind Data Tools, Inc; Task Factory (c) 2010 Northwind Data Tools, Inc; http://www.datatools.example;support@datatools.example"
            End With

        End Sub
        Public Overrides Sub ReinitializeMetaData()
            MyBase.ReinitializeMetaData()
        End Sub

        ''' <summary>
        ''' Brings older saved metadata up to the current component version. Only a package saved at
        ''' version 0 needs a change; for every older package the stored version is then set to the
        ''' current one.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' Change Output of Output "OutputLineageID" custom property ContainsID = true.
            Dim newVersion As Integer = Me.GetComponentVersion()
            If Me.ComponentMetaData.Version < newVersion Then
                If Me.ComponentMetaData.Version = 0 Then
                    UpgradeFromVersion0To1()
                End If
                ' Update the version after upgrade 
                Me.ComponentMetaData.Version = newVersion
            End If

        End Sub

        ''' <summary>
        ''' Marks the OutputLineageID property as holding a lineage ID, so the pipeline keeps its
        ''' value in step with lineage IDs. Any failure is rethrown with the original message
        ''' attached.
        ''' </summary>
        Private Sub UpgradeFromVersion0To1()
            Try
                For Each outputColumn As Wrapper.IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                    If outputColumn.CustomPropertyCollection("OutputLineageID") IsNot Nothing Then
                        outputColumn.CustomPropertyCollection("OutputLineageID").ContainsID = True
                    End If
                Next
            Catch ex As Exception
                Throw New Exception("Could not upgrade version. Error was " & ex.Message)
            End Try
        End Sub


#End Region

#Region "Run time"

        ''' <summary>
        ''' Runs once before rows arrive. It sets debug mode from the component name and then builds
        ''' the action list with buffer indexes and caches, which every ProcessInput call depends
        ''' on.
        ''' </summary>
        Public Overrides Sub PreExecute()
            If Me.ComponentMetaData.Name.EndsWith("--DEBUG") Then
                _mDebugMode = True
            End If

            If _mDebugMode Then
                ' Reports the reference file path for proper casing: the ProperCaseRefFile
                ' registry value, with "NetCase.ref" used when the value or its key is missing.
                Me.ComponentMetaData.FireInformation(0, "Net Case Location", If(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "ProperCaseRefFile", "NetCase.ref"), "NetCase.ref").ToString, "", 0, False)
            End If

            ' Create the index collection for the transformation
            PopulateColumnsMetaData(True)
        End Sub

        ''' <summary>
        ''' Handles each row separately. On success the row goes to the main output. On failure the
        ''' input's error disposition decides: ignore sends the row on with whatever was already
        ''' written to it, redirect sends it to the error output with code 1000 and the failing
        ''' column, and fail throws with the column name and action.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            Try
                ' Stored for the action methods, which take no parameters and read the buffer from
                ' this field.
                Me._mCurrentBuffer = buffer
                ' Set by GetErrorOutputInfo only when a row fails.
                Dim errorOutputId As Integer = -1, errorOutputIndex As Integer = -1
                While buffer.NextRow
                    Try
                        If Me._bProcessBufferForTransform Then
                            ApplyTransformationToRow()
                        End If
                        ' Each row must be directed explicitly, because the outputs belong to an
                        ' exclusion group.
                        buffer.DirectRow(Me._output1ID)
                    Catch ex As Exception
                        ' Log the exception
                        Me._mCurrentExceptionMessage = ex.Message
                        ' The message is kept so that DescribeRedirectedErrorCode can include it
                        ' for redirected rows.
                        GetErrorOutputInfo(errorOutputId, errorOutputIndex)

                        Select Case Me._input1.ErrorRowDisposition
                            Case DTSRowDisposition.RD_IgnoreFailure
                                ' The buffer is edited in place, so changes made by earlier
                                ' columns' actions stay on the row that is passed on.
                                buffer.DirectRow(Me._output1ID)
                                Continue While
                            Case DTSRowDisposition.RD_RedirectRow
                                ' Route the row to the error queue and record the column
                                buffer.DirectErrorRow(errorOutputId, DataCleansingTransform.TransformError, Me._mCurrentColumn.LineageID)
                                Continue While

                            Case Else
                                ' Names the column and action that failed; the outer handler wraps
                                ' this message again.
                                Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException("ProcessInput failed: " & "[Column Name=" & _mCurrentColumn.Name & ", Action=" & _mCurrentColumn.Action.ToString & "]. Error: " & ex.Message, -1)
                        End Select
                    End Try
                End While
            Catch ex As Exception
                ' Any failure, including one thrown by the fail disposition, ends processing with
                ' the message prefixed.
                Throw New System.Exception("ProcessInput failed: " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Error code given to redirected rows; DescribeRedirectedErrorCode knows only this code.
        ''' </summary>
        Private Const TransformError As Integer = 1000
        ''' <summary>
        ''' Filled in with the action name, the column name and the exception message, in that
        ''' order.
        ''' </summary>
        Private Const TransformErrorDesc As String = "{0} Transformation Failed for column {1}. Error Message: {2}"

        ''' <summary>
        ''' Last exception message from ProcessInput; it is overwritten by each later failing row.
        ''' </summary>
        Private _mCurrentExceptionMessage As String

        ''' <summary>
        ''' Describes redirected code 1000 from the current-column and message fields, so it
        ''' reflects the most recent failure at the time it is called. Any other code gives an empty
        ''' string.
        ''' </summary>
        Public Overrides Function DescribeRedirectedErrorCode(ByVal iErrorCode As Integer) As String
            If iErrorCode = TransformError Then
                Return String.Format(TransformErrorDesc, _mCurrentColumn.Action.ToString, _mCurrentColumn.Name, _mCurrentExceptionMessage)
            End If

            Return ""
        End Function

        ''' <summary>
        ''' Runs each column's action on the current row in list order, which is input column order.
        ''' Changes happen in place, so a later action whose InputData is an earlier column sees the
        ''' earlier column's new value.
        ''' </summary>
        Private Sub ApplyTransformationToRow()
            Dim colTrans As DataCleansingInputColumn = Nothing
            ' Process all the transformations
            For Each colTrans In Me._mBufferIndexesToProcess

                ' Save column and column buffer index
                Me._mCurrentColumn = colTrans
                ' The current column and index are set before the action runs, so the error
                ' handler can name the column that failed.
                Me._mCurrentColIndex = colTrans.BufferColumnIndex


                Select Case colTrans.Action
                    Case DataCleansingActionEnum.ConvertBlankToNULL
                        Action_ConvertBlankToNULL()
                    Case DataCleansingActionEnum.ConvertBlankToUserDefinedValue
                        Action_ConvertBlankToUserDefinedValue()
                    Case DataCleansingActionEnum.ConvertNULLToUserDefinedValue
                        Action_ConvertNULLToUserDefinedValue()
                    Case DataCleansingActionEnum.DateFormatChange
                        Action_DateFormatChange()
                    Case DataCleansingActionEnum.ProperCase
                        Action_ProperCase()
                    Case DataCleansingActionEnum.AlphaNumericAction
                        Action_AlphaNumericAction()
                    Case DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords
                        Action_ReplaceSpecifiedCharactersOrWords()
                    Case DataCleansingActionEnum.TrimCharacters
                        Action_TrimCharacters()
                    Case DataCleansingActionEnum.TrimCharactersFromStart
                        Action_TrimCharacters_FromStart()
                    Case DataCleansingActionEnum.TrimCharactersFromEnd
                        Action_TrimCharacters_FromEnd()
                    Case DataCleansingActionEnum.TrimEx
                        Action_TrimEx()
                    Case DataCleansingActionEnum.TrimExStart
                        Action_TrimEx_Start()
                    Case DataCleansingActionEnum.TrimExEnd
                        Action_TrimEx_End()
                    Case DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue
                        Action_ConvertBadDateTimeToSpecifiedValue()
                    Case DataCleansingActionEnum.RegXReplace
                        Action_RegXReplace()
                    Case DataCleansingActionEnum.RegXExtract
                        Action_RegXExtract()
                End Select

            Next

        End Sub

#Region "Process Rows"
        ''' <summary>
        ''' Convert Bad Date Time To Specified Value Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Action_ConvertBadDateTimeToSpecifiedValue()
            ' Tests only whether the value parses. The parsed result is thrown away, and a value
            ' that fails to parse is overwritten with the cached replacement text. The column's
            ' own value is used, not InputDataColumnIndex.
            If Me._mCurrentBuffer(Me._mCurrentColIndex) IsNot Nothing Then
                If Me._mCurrentColumn.IsValueCached Then
                    Try
                        If Me._mCurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                            ' With no format, the value is parsed loosely with the current
                            ' culture. With a format, ParseExact needs the text to match that
                            ' pattern exactly.
                            DateTime.Parse(Me._mCurrentBuffer.GetString(Me._mCurrentColIndex), Nothing)
                        Else
                            DateTime.ParseExact(Me._mCurrentBuffer.GetString(Me._mCurrentColIndex), Me._mCurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat, Nothing)
                        End If
                    Catch ex As Exception
                        Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith.ToString)
                    End Try
                Else
                    Throw New Exception("Action_ConvertBadDateTimeToSpecifiedValue: Reading parameter value from column not implemented.")
                End If
            End If
        End Sub 'Action_ConvertBadDateTimeToSpecifiedValue

        ''' <summary>
        ''' Convert Blank To Null Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_ConvertBlankToNULL()

            ' Null values stay null. A non-null empty string always becomes null, whatever the
            ' trim setting.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

                Me._valStr = Me._mCurrentBuffer.GetString(Me._mCurrentColIndex)

                If Me._valStr = "" Then
                    'Convert to null, do not need to go ahead
                    Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
                    Exit Sub
                End If

                ' With the trim flag on, text that is only whitespace also becomes null, so "   "
                ' turns into NULL and " a " stays as it is.
                If Me._mCurrentColumn.IsValueCached Then
                    If Me._mCurrentColumn.Cache.ConvertBlankToNULL_DoCheckAfterTrim Then
                        If Me._valStr.Trim = String.Empty Then
                            Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
                        End If
                    End If
                Else
                    ' The trim flag is bound to a column, so it is read from that column of the
                    ' current row each time.
                    Dim bDoCheck As Boolean = Me._mCurrentBuffer.GetBoolean(Me._mCurrentColumn.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim.BufferColumnIndex)
                    If bDoCheck Then
                        If Me._valStr.Trim = String.Empty Then
                            Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
                        End If
                    End If
                End If
            End If
        End Sub 'Action_ConvertBlankToNULL

        ''' <summary>
        ''' Scratch fields reused for every row so that values are not declared again on each call.
        ''' </summary>
        Private _valStr As String
        Private _bCheckTrim As Boolean

        ''' <summary>
        ''' Convert Blank To User Defined Value Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_ConvertBlankToUserDefinedValue()

            ' Nulls are left for ConvertNULLToUserDefinedValue to handle. A blank value is
            ' replaced only when the trim flag is true, so with the flag false nothing is
            ' replaced, not even an empty string.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then
                Me._valStr = Me._mCurrentBuffer.GetString(Me._mCurrentColIndex)

                If Me._mCurrentColumn.IsValueCached Then
                    If Me._mCurrentColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim Then
                        If Me._valStr.Trim = String.Empty Then
                            Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentColumn.Cache.ConvertBlankToUDV_ToValue.ToString)
                        End If
                    End If
                Else
                    ' Each of the two parameters is taken on its own from its bound column in the
                    ' current row or from the cached value, so a mix of column and fixed bindings
                    ' works.
                    If Not Me._mCurrentColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.IsValueCached Then
                        Me._bCheckTrim = Me._mCurrentBuffer.GetBoolean(Me._mCurrentColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.BufferColumnIndex)
                    Else
                        Me._bCheckTrim = Me._mCurrentColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim
                    End If

                    If Not Me._mCurrentColumn.Cache.ConvertBlankToUDV_P2_ToValue.IsValueCached Then
                        Me._valObj = Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.ConvertBlankToUDV_P2_ToValue.BufferColumnIndex)
                    Else
                        Me._valObj = Me._mCurrentColumn.Cache.ConvertBlankToUDV_ToValue
                    End If

                    If Me._bCheckTrim Then
                        If Me._valStr.Trim = String.Empty Then
                            Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._valObj.ToString)
                        End If
                    End If
                End If

            End If
        End Sub 'Action_ConvertBlankToUserDefinedValue

        ''' <summary>
        ''' Replacement value for the blank-to-value action, as a cached object or text read from a
        ''' column.
        ''' </summary>
        Private _valObj As Object

        ''' <summary>
        ''' Convert Null To User Defined Value Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_ConvertNULLToUserDefinedValue()
            ' Only null values are replaced. The indexer assignment lets the buffer convert the
            ' value to the column's type.
            If Me._mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer(Me._mCurrentColIndex) = Me._mCurrentColumn.Cache.ConvertNULLToUDV_ToValue
                Else
                    ' Copies the value of the bound column in the same row.
                    Me._mCurrentBuffer(Me._mCurrentColIndex) = Me._mCurrentBuffer(Me._mCurrentColumn.Cache.ConvertNULLToUDV_P1_ToValue.BufferColumnIndex)
                End If
            End If
        End Sub 'Action_ConvertNULLToUserDefinedValue

        ''' <summary>
        ''' Replace Specified Characters Or Words Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_ReplaceSpecifiedCharactersOrWords()
            ' Reads from the InputData column and writes the result to this column. Words and
            ' characters are matched with the pattern from BuildSearchReplaceRegularExpression,
            ' and the count limits replacements from the first position, with -1 meaning no limit.
            If Me._mCurrentBuffer(Me._mCurrentColIndex) IsNot Nothing Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj.Replace(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), Me._mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue, Me._mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements, 0))
                Else
                    Throw New Exception("Action_ReplaceSpecifiedCharactersOrWords: Reading parameter value from column not implemented.")
                End If
            End If
        End Sub 'Action_ReplaceSpecifiedCharactersOrWords

        ''' <summary>
        ''' Date Format Change Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_DateFormatChange()
            ' Three conversions are chosen from the cached date-time flags: text to text, text to
            ' date and date to text. When both sides are marked as dates, none of the branches
            ' runs and the column keeps its value.
            If Me._mCurrentColumn.IsValueCached Then
                If Not Me._mCurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not Me._mCurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                    ' String to string
                    If Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                        Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
                    ElseIf Not String.IsNullOrEmpty(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex)) Then
                        ' Parses with the from-format and formats with the to-format in the
                        ' current culture, so "0930" with "HHmm" to "HH:mm" becomes "09:30". Empty
                        ' text is copied unchanged.
                        Me._mCurrentBuffer(Me._mCurrentColIndex) = DateTime.ParseExact(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), Me._mCurrentColumn.Cache.DateFormatChange_FromFormat, Nothing).ToString(Me._mCurrentColumn.Cache.DateFormatChange_ToFormat)
                    Else
                        Me._mCurrentBuffer(Me._mCurrentColIndex) = Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex)
                    End If
                ElseIf Me._mCurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not Me._mCurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                    ' String to date
                    If Not String.IsNullOrEmpty(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex)) Then
                        ' Empty text gives a null date rather than a parse failure.
                        Me._mCurrentBuffer(Me._mCurrentColIndex) = DateTime.ParseExact(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), Me._mCurrentColumn.Cache.DateFormatChange_FromFormat, Nothing)
                    Else
                        Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
                    End If
                ElseIf Not Me._mCurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Me._mCurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                    ' Date to string
                    If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                        ' Formats the stored date with the to-format; a null date stays null.
                        Me._mCurrentBuffer(Me._mCurrentColIndex) = Me._mCurrentBuffer.GetDateTime(Me._mCurrentColumn.Cache.InputDataColumnIndex).ToString(Me._mCurrentColumn.Cache.DateFormatChange_ToFormat)
                    Else
                        Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
                    End If
                End If
            Else
                Throw New Exception("Action_DateFormatChange: Reading parameter value from column not implemented.")
            End If
        End Sub 'Action_DateFormatChange

        ''' <summary>
        ''' Maps an action name, matched against the enum names, to a one-character class pattern
        ''' returned through sRegX. Each match of the class is later replaced by the replacement
        ''' text, so ReplaceNumeric with "" turns "ab12" into "ab". An unknown name throws.
        ''' </summary>
        Private Function ParseAlphaNumericAction(ByVal sAction As String, ByRef sRegX As String) As AlphaNumericActionEnum
            Select Case sAction
                Case AlphaNumericActionEnum.ReplaceAlpha.ToString
                    sRegX = "[a-zA-z]"
                    Return AlphaNumericActionEnum.ReplaceAlpha
                Case AlphaNumericActionEnum.ReplaceAlphaNumeric.ToString
                    sRegX = "[a-zA-Z0-9]"
                    Return AlphaNumericActionEnum.ReplaceAlphaNumeric
                Case AlphaNumericActionEnum.ReplaceNumeric.ToString
                    sRegX = "[0-9]"
                    Return AlphaNumericActionEnum.ReplaceNumeric
                Case AlphaNumericActionEnum.ReplaceNonAlpha.ToString
                    sRegX = "[^A-Za-z]"
                    Return AlphaNumericActionEnum.ReplaceNonAlpha
                Case AlphaNumericActionEnum.ReplaceNonAlphaNumeric.ToString
                    sRegX = "[^A-Za-z0-9]"
                    Return AlphaNumericActionEnum.ReplaceNonAlphaNumeric
                Case AlphaNumericActionEnum.ReplaceNonNumeric.ToString
                    sRegX = "[^0-9]"
                    Return AlphaNumericActionEnum.ReplaceNonNumeric

                Case Else
                    Throw New System.Exception("[" & sAction & "] Action not implemented")
            End Select
        End Function

        ''' <summary>
        ''' Alpha Numeric Action Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_AlphaNumericAction()

            ' Null input gives null output. Otherwise every match of the compiled class pattern is
            ' replaced, with no limit on the count.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentColumn.Cache.AlphaNumericAction_RegX_Obj.Replace(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), Me._mCurrentColumn.Cache.AlphaNumericAction_ReplacementValue))
                Else

                    Throw New Exception("Action_AlphaNumericAction: Reading parameter value from column not implemented.")

                End If
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)

            End If
        End Sub 'Action_AlphaNumericAction

        ''' <summary>
        ''' RegX Replace Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_RegXReplace()

            ' Same shape as the alphanumeric action, but with a user pattern and a replacement
            ' limit where -1 means no limit. The replacement text already has escape sequences
            ' expanded.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentColumn.Cache.RegXReplace_RegX_Obj.Replace(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), Me._mCurrentColumn.Cache.RegXReplace_ReplacementValue, Me._mCurrentColumn.Cache.RegXReplace_MaximumReplacements, 0))
                Else

                    Throw New Exception("Action_RegXReplace: Reading parameter value from column not implemented.")

                End If
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If
        End Sub 'Action_RegXReplace

        ''' <summary>
        ''' RegX Extract Transform Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_RegXExtract()

            ' Runs ExtractRegXData on the input text and writes the extracted text, or the
            ' no-match value, into this column.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, ExtractRegXData(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), _
                                Me._mCurrentColumn.Cache.RegXExtract_RegX_Obj, _
                                Me._mCurrentColumn.Cache.RegXExtract_Extract_Placeholder, _
                                Me._mCurrentColumn.Cache.RegXExtract_Separator, _
                                Me._mCurrentColumn.Cache.RegXExtract_MaximumMatch, _
                                Me._mCurrentColumn.Cache.RegXExtract_NoMatchValue))
                Else

                    Throw New Exception("Action_RegXExtract: Reading parameter value from column not implemented.")

                End If
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If
        End Sub 'Action_RegXExtract

        ''' <summary>
        ''' Helper function to extract regular expression data from the input string.
        ''' </summary>
        ''' <param name="input">Input string</param>
        ''' <param name="re">Regular expression used to extract data.</param>
        ''' <param name="extractPlaceholder">Extract data placeholder.</param>
        ''' <param name="sap">Separator to be used to separate multiple matches.</param>
        ''' <returns>The processed string.</returns>
        ''' <remarks></remarks>
        Private Function ExtractRegXData(ByVal input As String, ByVal re As System.Text.RegularExpressions.Regex, ByVal extractPlaceholder As String, ByVal sap As String, ByVal maxmatch As Int32, ByVal nonMatchValue As String) As String
            ' maxmatch -1 joins all matches, a value above 1 joins up to that many, and 0 or 1
            ' takes only the first match. Each match adds its whole text, or the placeholder
            ' expanded with Match.Result, for example "$1" for group 1. Input "a1b22c333" with
            ' pattern "\d+", no placeholder, separator "," and maxmatch 2 gives "1,22".
            Dim m As System.Text.RegularExpressions.Match
            Dim ms As System.Text.RegularExpressions.MatchCollection

            Dim i As Int32 = 0
            Dim tmp As String = String.Empty

            Dim bMatchAll As Boolean = (maxmatch = -1)
            Dim bPlaceholderEmpty As Boolean = String.IsNullOrEmpty(extractPlaceholder)

            ' Multi-match path; i counts matches taken, so the separator goes only between items.
            If bMatchAll OrElse maxmatch > 1 Then  ' Find matches.
                ms = re.Matches(input)

                ' Loop through the match objects.
                For Each m In ms
                    If i = 0 Then ' first time.
                        If bPlaceholderEmpty Then
                            ' The whole string is the placeholder if the placeholder string is empty.
                            tmp = m.Value
                        Else
                            tmp = m.Result(extractPlaceholder)
                        End If
                    Else  ' concatenate th output string with separator for the subsequent time.
                        If bPlaceholderEmpty Then
                            tmp = tmp & sap & m.Value
                        Else
                            tmp = tmp & sap & m.Result(extractPlaceholder)
                        End If
                    End If

                    i += 1

                    ' Stops once maxmatch items are joined, unless every match was requested.
                    If Not bMatchAll AndAlso i >= maxmatch Then
                        Exit For ' exist the function when the maximum matches are reached.
                    End If
                Next


                ' No match at all gives the configured no-match value instead of an empty join.
                If i > 0 Then ' there are matches.
                    Return tmp
                Else  ' No match.
                    Return nonMatchValue
                End If

            Else    ' just find the first match.
                ' Make a comparison to see if the input values matches.
                m = re.Match(input)

                ' If it matches returns the value specified at the extractPlaceholder, else return the default "nonMatchValue".
                If m.Success Then
                    If bPlaceholderEmpty Then
                        Return m.Value
                    End If
                    Return m.Result(extractPlaceholder)
                Else
                    Return nonMatchValue
                End If
            End If

        End Function

        ''' <summary>
        ''' Trim Start End Space Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_TrimEx()

            ' Removes whitespace from both ends of the InputData text; null stays null. The
            ' TrimEx_Start and TrimEx_End variants below differ only in which end is trimmed.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).Trim)
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub

        ''' <summary>
        ''' Trim Start Space Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_TrimEx_Start()

            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).TrimStart)
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub

        ''' <summary>
        ''' Trim End Space Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_TrimEx_End()

            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).TrimEnd)
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub

        ''' <summary>
        ''' Trim Specified Characters Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_TrimCharacters()

            ' Removes any of the cached characters from both ends, so with characters "-*" the
            ' value "--a*b**" becomes "a*b". A column-bound set is read per row and converted with
            ' Convert.ToChar, which needs exactly one character.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).Trim(Me._mCurrentColumn.Cache.TrimAny_Chars))
                Else
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).Trim(Convert.ToChar(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.TrimAny_P1.BufferColumnIndex))))
                End If
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub

        ''' <summary>
        ''' Trim Start Specified Characters Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_TrimCharacters_FromStart()

            ' Same as TrimCharacters, but only the start of the text is trimmed.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).TrimStart(Me._mCurrentColumn.Cache.TrimAnyStart_Chars))
                Else
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).TrimStart(Convert.ToChar(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.TrimAnyStart_P1.BufferColumnIndex))))
                End If
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub

        ''' <summary>
        ''' Trim End Specified Characters Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_TrimCharacters_FromEnd()

            ' Same as TrimCharacters, but only the end of the text is trimmed.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then
                If Me._mCurrentColumn.IsValueCached Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).TrimEnd(Me._mCurrentColumn.Cache.TrimAnyEnd_Chars))
                Else
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex).TrimEnd(Convert.ToChar(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.TrimAnyEnd_P1.BufferColumnIndex))))
                End If
            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub

        ''' <summary>
        ''' Proper Case Action
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Action_ProperCase()
            ' Style "SimpleProperCase" uses StrConv, which capitalises the first letter of each
            ' word and lowers the rest. Any other style goes through the cached converter object,
            ' which was configured once per column in CacheParameterInfo.
            If Not Me._mCurrentBuffer.IsNull(Me._mCurrentColumn.Cache.InputDataColumnIndex) Then

                If Me._mCurrentColumn.Cache.ProperCase_UseSimpleProperCase Then
                    Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, StrConv(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex), VbStrConv.ProperCase))
                Else
                    '*********************Netcase*****************************
                    Dim _strdata As String

                    ' The text is URL-encoded before it goes to the converter and URL-decoded when
                    ' it comes back.
                    _strdata = HttpUtility.UrlEncode(Me._mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex))

                    Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Text_In = _strdata
                    Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Convert()

                    ' A non-empty return code means the conversion failed. It is turned into an
                    ' exception, so the row follows the input's error disposition.
                    If Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code <> "" Then
                        Select Case Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code
                            Case "R35"
                                Throw New Exception("Reference File Not Found")
                            Case "T00"
                                Throw New Exception("Case Table Limit: 16,384")
                            Case "L00"
                                Throw New Exception("Evaluation Period Expired")
                            Case "L01"
                                Throw New Exception("Static Key Validation Failed")
                            ' A string range compared as text, so any code that sorts between the
                            ' two bounds, such as "L55", lands here.
                            Case "L50" To "L69"
                                Throw New Exception("NetCase.Return_Code: " & Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code & vbCrLf & "License Validation Failed")
                            Case Else
                                Throw New Exception("NetCase.Return_Code: " & Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code)
                        End Select
                    Else
                        Dim _val As String = HttpUtility.UrlDecode(Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Text_Out)
                        Me._mCurrentBuffer.SetString(Me._mCurrentColIndex, _val)
                    End If

                    '****************************Netcase****************************

                End If

            Else
                Me._mCurrentBuffer.SetNull(Me._mCurrentColIndex)
            End If

        End Sub 'Action_ProperCase

#End Region

#Region "Pre-Processing Functions"

        ''' <summary>
        ''' Fills the column's cache once, before any row. It sets the buffer index of the InputData
        ''' column, takes up to seven further parameters in order, converts fixed and variable
        ''' values into ready-to-use settings, and sets col.IsValueCached to True only when none of
        ''' the action's parameters is bound to a column.
        ''' </summary>
        Private Sub CacheParameterInfo(ByVal col As DataCleansingInputColumn)
            Dim i As Integer = 0
            col.Cache = New TransformationCache
            Dim InputDataParameter As DataCleansingActionParameter = Nothing
            Dim para01 As DataCleansingActionParameter = Nothing
            Dim para02 As DataCleansingActionParameter = Nothing
            Dim para03 As DataCleansingActionParameter = Nothing
            Dim para04 As DataCleansingActionParameter = Nothing
            Dim para05 As DataCleansingActionParameter = Nothing
            Dim para06 As DataCleansingActionParameter = Nothing
            Dim para07 As DataCleansingActionParameter = Nothing


            If col.ActionParameters IsNot Nothing Then
                ' An InputData parameter is only recognised at position 0. When present it shifts
                ' the rest by one: [InputData, A, B] gives para01 = A and para02 = B, while [A, B]
                ' gives para01 = A.
                If col.ActionParameters.Count > 0 AndAlso col.ActionParameters.Item(0).Name = ColInputData Then
                    InputDataParameter = col.ActionParameters.Item(0)
                    i = 1
                End If


                ' Each slot is filled only when the list is long enough, so unused slots stay
                ' Nothing.
                If col.ActionParameters.Count >= i + 1 Then
                    para01 = col.ActionParameters.Item(i)
                    SetParaCachingFlag(para01)
                End If

                If col.ActionParameters.Count >= i + 2 Then
                    para02 = col.ActionParameters.Item(i + 1)
                    SetParaCachingFlag(para02)
                End If

                If col.ActionParameters.Count >= i + 3 Then
                    ' Cache value for parameters
                    para03 = col.ActionParameters.Item(i + 2)
                    SetParaCachingFlag(para03)
                End If

                If col.ActionParameters.Count >= i + 4 Then
                    para04 = col.ActionParameters.Item(i + 3)
                    SetParaCachingFlag(para04)
                End If

                If col.ActionParameters.Count >= i + 5 Then
                    ' Cache value for parameters
                    para05 = col.ActionParameters.Item(i + 4)
                    SetParaCachingFlag(para05)
                End If

                If col.ActionParameters.Count >= i + 6 Then
                    ' Cache value for parameters
                    para06 = col.ActionParameters.Item(i + 5)
                    SetParaCachingFlag(para06)
                End If

                If col.ActionParameters.Count >= i + 7 Then
                    ' Cache value for parameters
                    para07 = col.ActionParameters.Item(i + 6)
                    SetParaCachingFlag(para07)
                End If

            End If

            ' Without an InputData binding, or with one set to -1, the action reads its own
            ' column.
            If InputDataParameter IsNot Nothing Then
                col.Cache.InputDataColumnIndex = GetInputDataColumnBufferIndex(InputDataParameter)
                If col.Cache.InputDataColumnIndex = -1 Then
                    col.Cache.InputDataColumnIndex = col.BufferColumnIndex
                End If
            Else
                col.Cache.InputDataColumnIndex = col.BufferColumnIndex
            End If

            ' GetValue returns Nothing for column-bound parameters, so each setting below is
            ' applied only for fixed and variable bindings. Column-bound settings keep their
            ' defaults and are read per row where the action supports it.
            Dim value01, value02, value03, value04, value05, value06, value07 As Object
            Select Case col.Action
                Case DataCleansingActionEnum.ProperCase

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)
                    value03 = GetValue(para03)
                    value04 = GetValue(para04)
                    value05 = GetValue(para05)
                    value06 = GetValue(para06)
                    value07 = GetValue(para07)

                    '*****************Netcase*************************
                    Dim _NetCase As New NetCase.NetCase()

                    _NetCase.Static_Key_Name = "<NETCASE_LICENSE_NAME>"
                    _NetCase.Static_Key = "<NETCASE_LICENSE_KEY>"
                    ' The reference file path comes from the same registry value that debug mode
                    ' reports, with the same default file name.
                    _NetCase.Reference_File_Path = If(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "ProperCaseRefFile", "NetCase.ref"), "NetCase.ref").ToString

                    If value01 IsNot Nothing Then
                        _NetCase.Text_Style = value01.ToString
                    End If

                    If value02 IsNot Nothing Then
                        _NetCase.Convert_Irish_Surnames = Convert.ToBoolean(value02)
                    End If

                    If value03 IsNot Nothing Then
                        _NetCase.Typographic_Apostrophe = Convert.ToBoolean(value03)
                    End If

                    If value04 IsNot Nothing Then
                        _NetCase.Correct_Common_Misspell = Convert.ToBoolean(value04)
                    End If

                    If value05 IsNot Nothing Then
                        _NetCase.Alphanumeric_Upper = Convert.ToBoolean(value05)
                    End If

                    If value06 IsNot Nothing Then
                        _NetCase.No_Vowels_Upper = Convert.ToBoolean(value06)
                    End If

                    If value07 IsNot Nothing Then
                        _NetCase.Ignore_Mixed_Case = Convert.ToBoolean(value07)
                    End If

                    col.Cache.ProperCase_NetCase_Obj = _NetCase
                    '*****************Netcase*************************

                    If para01.Value.ToString = "SimpleProperCase" Then col.Cache.ProperCase_UseSimpleProperCase = True
                    ' Picks the StrConv path or the converter path that Action_ProperCase checks
                    ' for each row.
                    If para01.Value.ToString <> "SimpleProperCase" Then col.Cache.ProperCase_UseSimpleProperCase = False

                    col.Cache.ProperCase_P1_Style = para01
                    col.Cache.ProperCase_P2_Convert_Irish_Surnames = para02
                    col.Cache.ProperCase_P3_Typographic_Apostrophe = para03
                    col.Cache.ProperCase_P4_Correct_Common_Misspell = para04
                    col.Cache.ProperCase_P5_Alphanumeric_Upper = para05
                    col.Cache.ProperCase_P6_No_Vowels_Upper = para06
                    col.Cache.ProperCase_P7_Ignore_Mixed_Case = para07

                    ' True only when all seven parameters are fixed or variable-bound.
                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached AndAlso _
                            para03.IsValueCached AndAlso para04.IsValueCached AndAlso _
                            para05.IsValueCached AndAlso para06.IsValueCached AndAlso _
                            para07.IsValueCached

                Case DataCleansingActionEnum.ConvertBlankToNULL

                    value01 = GetValue(para01)

                    If value01 IsNot Nothing Then
                        col.Cache.ConvertBlankToNULL_DoCheckAfterTrim = Convert.ToBoolean(value01)
                    End If

                    col.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim = para01

                    col.IsValueCached = para01.IsValueCached

                Case DataCleansingActionEnum.ConvertBlankToUserDefinedValue

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)

                    If value01 IsNot Nothing Then
                        col.Cache.ConvertBlankToUDV_DoCheckAfterTrim = Convert.ToBoolean(value01)
                    End If

                    If value02 IsNot Nothing Then
                        col.Cache.ConvertBlankToUDV_ToValue = value02
                    End If

                    col.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim = para01

                    col.Cache.ConvertBlankToUDV_P2_ToValue = para02

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached

                Case DataCleansingActionEnum.ConvertNULLToUserDefinedValue

                    value01 = GetValue(para01)

                    If value01 IsNot Nothing Then
                        col.Cache.ConvertNULLToUDV_ToValue = value01
                    End If

                    col.Cache.ConvertNULLToUDV_P1_ToValue = para01

                    col.IsValueCached = para01.IsValueCached

                Case DataCleansingActionEnum.DateFormatChange

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)

                    If value01 IsNot Nothing Then
                        col.Cache.DateFormatChange_FromFormat = value01.ToString
                    End If

                    If value02 IsNot Nothing Then
                        col.Cache.DateFormatChange_ToFormat = value02.ToString
                    End If

                    col.Cache.DateFormatChange_P1_FromFormat = para01

                    col.Cache.DateFormatChange_P2_ToFormat = para02

                    ' The marker is compared in upper case here, so any letter case of
                    ' "{{DT_DBTIMESTAMP}}" selects a date-time side.
                    If col.Cache.DateFormatChange_P1_FromFormat.Value.ToString.ToUpper = "{{DT_DBTIMESTAMP}}" Then
                        col.Cache.DateFormatChange_IsInput_DateTime = True
                    End If

                    If col.Cache.DateFormatChange_P2_ToFormat.Value.ToString.ToUpper = "{{DT_DBTIMESTAMP}}" Then
                        col.Cache.DateFormatChange_IsOutput_DateTime = True
                    End If

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached

                Case DataCleansingActionEnum.AlphaNumericAction

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)
                    Dim sRegX As String = ""
                    ' The action name parameter picks the pattern, and the regular expression is
                    ' compiled once per column, not once per row.
                    col.Cache.AlphaNumericAction_Action = ParseAlphaNumericAction(value01.ToString, sRegX)
                    col.Cache.AlphaNumericAction_RegX_Obj = New System.Text.RegularExpressions.Regex(sRegX, System.Text.RegularExpressions.RegexOptions.Compiled)
                    col.Cache.AlphaNumericAction_RegX_Pattern = sRegX

                    If value02 IsNot Nothing Then
                        col.Cache.AlphaNumericAction_ReplacementValue = value02.ToString
                    End If

                    col.Cache.AlphaNumericAction_P1_Action = para01

                    col.Cache.AlphaNumericAction_P2_ReplacementValue = para02

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached

                Case DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)
                    value03 = GetValue(para03)
                    value04 = GetValue(para04)
                    value05 = GetValue(para05)

                    If value03 IsNot Nothing Then
                        ' Escape sequences in the replacement are expanded, so "\t" becomes a real
                        ' tab.
                        col.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue = New String(GetCharArrayForTrim(value03.ToString))
                    End If

                    If value01 IsNot Nothing AndAlso value02 IsNot Nothing Then
                        ' Builds one alternation from the character set and the "|"-separated word
                        ' list; both values are needed for a pattern to be built.
                        col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern = BuildSearchReplaceRegularExpression(value01.ToString, value02.ToString, "|"c)
                    End If

                    If value04 IsNot Nothing Then
                        ' The regular expression object is built only when the ignore-case value
                        ' is available, and case-insensitive matching is applied only when that
                        ' value is true.
                        If Convert.ToBoolean(value04) Then
                            col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New System.Text.RegularExpressions.Regex(col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        Else
                            col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New System.Text.RegularExpressions.Regex(col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                        End If
                    End If

                    If value05 IsNot Nothing Then
                        col.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = Convert.ToInt32(value05)
                    Else
                        ' No limit given means replace every match, because Regex.Replace treats
                        ' -1 as unlimited.
                        col.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = -1
                    End If

                    col.Cache.ReplaceSpecifiedCharactersOrWords_P1_SearchChars = para01

                    col.Cache.ReplaceSpecifiedCharactersOrWords_P2_SearchWords = para02

                    col.Cache.ReplaceSpecifiedCharactersOrWords_P3_ReplacementValue = para03

                    col.Cache.ReplaceSpecifiedCharactersOrWords_P4_IgnoreCase = para04

                    col.Cache.ReplaceSpecifiedCharactersOrWords_P5_MaximumReplacements = para05

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached AndAlso _
                            para03.IsValueCached AndAlso para04.IsValueCached AndAlso _
                            para05.IsValueCached

                Case DataCleansingActionEnum.TrimCharacters

                    value01 = GetValue(para01)

                    If value01 IsNot Nothing Then
                        ' Escape sequences are expanded before splitting into characters, so "\t "
                        ' gives a tab and a space.
                        col.Cache.TrimAny_Chars = GetCharArrayForTrim(CStr(value01))
                    End If

                    col.Cache.TrimAny_P1 = para01

                    col.IsValueCached = para01.IsValueCached

                Case DataCleansingActionEnum.TrimCharactersFromStart

                    value01 = GetValue(para01)

                    If value01 IsNot Nothing Then
                        col.Cache.TrimAnyStart_Chars = GetCharArrayForTrim(CStr(value01))
                    End If

                    col.Cache.TrimAnyStart_P1 = para01

                    col.IsValueCached = para01.IsValueCached

                Case DataCleansingActionEnum.TrimCharactersFromEnd

                    value01 = GetValue(para01)

                    If value01 IsNot Nothing Then
                        col.Cache.TrimAnyEnd_Chars = GetCharArrayForTrim(CStr(value01))
                    End If

                    col.Cache.TrimAnyEnd_P1 = para01

                    col.IsValueCached = para01.IsValueCached

                Case DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)

                    If value01 IsNot Nothing Then
                        col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = CStr(value01)
                    Else
                        col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty
                    End If

                    If value02 IsNot Nothing Then
                        col.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = value02
                        ' "{GETDATE()}" is resolved once here: today's date in default form, or
                        ' the current time in the configured format. Every bad value in the run
                        ' then gets the same text.
                        If value02.ToString.ToUpper = PH_GETDATE.ToUpper Then
                            If col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                                col.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Today.ToString
                            Else
                                col.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Now.ToString(col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat)
                            End If
                        End If
                    End If

                    col.Cache.ConvertBadDateTimeToSpecifiedValue_P1_DateFormat = para01

                    col.Cache.ConvertBadDateTimeToSpecifiedValue_P2_ReplaceBadDateWith = para02

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached

                Case DataCleansingActionEnum.RegXExtract

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)
                    value03 = GetValue(para03)
                    value04 = GetValue(para04)
                    value05 = GetValue(para05)
                    value06 = GetValue(para06)

                    If value01 IsNot Nothing Then
                        col.Cache.RegXExtract_RegX_Pattern = CStr(value01)
                    End If

                    If value02 IsNot Nothing Then
                        col.Cache.RegXExtract_Extract_Placeholder = CStr(value02)
                    End If

                    If value03 IsNot Nothing Then
                        If Convert.ToBoolean(value03) Then
                            col.Cache.RegXExtract_RegX_Obj = New Regex(col.Cache.RegXExtract_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        Else
                            col.Cache.RegXExtract_RegX_Obj = New Regex(col.Cache.RegXExtract_RegX_Pattern, RegexOptions.Compiled)
                        End If
                    End If

                    If value04 IsNot Nothing Then
                        col.Cache.RegXExtract_NoMatchValue = CStr(value04)
                    Else
                        ' A missing no-match value becomes an empty string, so rows without a
                        ' match get empty text, not null.
                        col.Cache.RegXExtract_NoMatchValue = ""
                    End If

                    ' Escape sequences in the separator are expanded, so "\n" joins matches with
                    ' line feeds.
                    col.Cache.RegXExtract_Separator = ReplaceEscapeSequence(CStr(value05))

                    ' Passed to ExtractRegXData, where -1 means all matches and values of 1 or
                    ' less mean the first match only.
                    col.Cache.RegXExtract_MaximumMatch = CInt(value06)

                    col.Cache.RegXExtract_P1_RegX_Pattern = para01

                    col.Cache.RegXExtract_P2_Extract_Placeholder = para02

                    col.Cache.RegXExtract_P3_IgnoreCase = para03

                    col.Cache.RegXExtract_P4_NoMatchValue = para04

                    col.Cache.RegXExtract_P5_Separator = para05

                    col.Cache.RegXExtract_P6_MaximumMatch = para06

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached AndAlso _
                            para03.IsValueCached AndAlso para04.IsValueCached AndAlso _
                            para05.IsValueCached AndAlso para06.IsValueCached

                Case DataCleansingActionEnum.RegXReplace

                    value01 = GetValue(para01)
                    value02 = GetValue(para02)
                    value03 = GetValue(para03)
                    value04 = GetValue(para04)

                    If value01 IsNot Nothing Then
                        col.Cache.RegXReplace_RegX_Pattern = CStr(value01)
                    End If

                    If value02 IsNot Nothing Then
                        ' The replacement keeps regex substitution syntax such as "$1", and
                        ' backslash escapes are expanded first.
                        col.Cache.RegXReplace_ReplacementValue = ReplaceEscapeSequence(CStr(value02))
                    End If

                    If value03 IsNot Nothing Then
                        If Convert.ToBoolean(value03) Then
                            col.Cache.RegXReplace_RegX_Obj = New System.Text.RegularExpressions.Regex(col.Cache.RegXReplace_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                        Else
                            col.Cache.RegXReplace_RegX_Obj = New System.Text.RegularExpressions.Regex(col.Cache.RegXReplace_RegX_Pattern, System.Text.RegularExpressions.RegexOptions.Compiled)
                        End If
                    End If

                    If value04 IsNot Nothing Then
                        ' -1 when missing, which Regex.Replace reads as no limit.
                        col.Cache.RegXReplace_MaximumReplacements = CInt(value04)
                    Else
                        col.Cache.RegXReplace_MaximumReplacements = -1
                    End If

                    col.Cache.RegXReplace_P1_RegX_Pattern = para01

                    col.Cache.RegXReplace_P2_ReplacementValue = para02

                    col.Cache.RegXReplace_P3_IgnoreCase = para03

                    col.Cache.RegXReplace_P4_MaximumReplacements = para04

                    col.IsValueCached = para01.IsValueCached AndAlso para02.IsValueCached AndAlso para03.IsValueCached AndAlso para04.IsValueCached

                Case Else

            End Select

        End Sub

        Private Function BuildSearchReplaceRegularExpression(ByVal searchCharacters As String, ByVal searchWords As String, ByVal wordSeperator As Char) As String

            Dim sResult As String = ""
            Dim sReg2 As String = ""
            Dim sChars As String = ""

            If Not String.IsNullOrEmpty(searchCharacters) Then
                For Each ch As Char In searchCharacters.ToCharArray
                    Dim iVal As Integer = AscW(ch)
                    If iVal > 255 Then
                        sResult &= "\u" & iVal.ToString("X4")
                    ElseIf ch = vbCr Then
                        sResult &= "\r"
                    ElseIf ch = vbLf Then
                        sResult &= "\n"
                    ElseIf ch = vbTab Then
                        sResult &= "\t"
                    Else
                        sResult &= "\x" & Asc(ch).ToString("X2")
                    End If
                Next
                sChars = "[" & sResult & "]"
            End If


            sReg2 = ""
            If Not String.IsNullOrEmpty(searchWords) Then
                For Each word As String In searchWords.Split(wordSeperator)
                    If Not String.IsNullOrEmpty(word) Then
                        If (word.Replace(Left(word, 1), "") = String.Empty) Then
                            sReg2 &= "(" & Left(word, 1) & "{" & word.Length & "})|"
                        Else
                            sReg2 &= "(" & word & ")|"
                        End If
                    End If
                Next
            End If


            ' With no character class, the trailing "|" of the last word is removed so that the
            ' pattern does not end in an empty alternative.
            If sChars = "" AndAlso sReg2 <> "" Then sReg2 = sReg2.Substring(0, sReg2.Length - 1)
            Return sReg2 & sChars

        End Function

        ''' <summary>
        ''' Column-bound parameters must be read per row; variable and fixed ones are read once into
        ''' the cache. A Nothing parameter is skipped.
        ''' </summary>
        Private Sub SetParaCachingFlag(ByVal p As DataCleansingActionParameter)
            If p IsNot Nothing Then
                If p.BindingType = ParameterTypeEnum.Column Then
                    p.IsValueCached = False
                Else
                    p.IsValueCached = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Expands escape sequences and splits the result into characters, used for trim sets and
        ''' replacement text.
        ''' </summary>
        Private Function GetCharArrayForTrim(ByVal s As String) As Char()
            s = ReplaceEscapeSequence(s)
            Return s.ToCharArray

        End Function

        Public Function ReplaceEscapeSequence(ByVal s As String) As String
            ' Turns two-character escape text into the real character, so the four characters
            ' "a\tb" become "a", tab, "b". Each "\\" pair is split out first and becomes a single
            ' backslash, so "\\n" stays a backslash followed by n.
            Return String.Join("\", Array.ConvertAll(s.Split(New String() {"\\"}, StringSplitOptions.None), Function(p As String) p.Replace("\t", vbTab).Replace("\n", vbLf).Replace("\r", vbCr).Replace("\'", "'").Replace("\""", """").Replace("\0", Chr(0)).Replace("\v", vbVerticalTab)))
        End Function
        ''' <summary>
        ''' Exact "{NULL}" becomes Nothing, and each "{SPACE}" becomes a single space; Nothing is
        ''' returned unchanged.
        ''' </summary>
        Public Function ReplaceKnownPlaceHolders(ByVal s As String) As String
            If Not s Is Nothing Then
                If s = PH_NULL Then Return Nothing
                Return s.Replace(PH_SPACE, " ")
            Else
                Return s
            End If
        End Function

        ''' <summary>
        ''' For column bindings, stores the buffer index on the parameter and returns Nothing. For
        ''' variables, it reads the variable's value now, once at PreExecute. For any other binding,
        ''' it returns the stored value.
        ''' </summary>
        Private Function GetValue(ByVal para As DataCleansingActionParameter) As Object
            Select Case para.BindingType
                Case ParameterTypeEnum.Column
                    Me.SetColumnBufferIndex(para)       ' cache column buffer index
                    Return Nothing
                Case ParameterTypeEnum.Variable
                    Return Me.GetVariableValue(CStr(para.Value)) ' cache static value
                Case Else
                    Return para.Value
            End Select
        End Function

        ''' <summary>
        ''' Returns the buffer index of the InputData column, or -1 when no column was chosen or the
        ''' lineage ID matches no input column; the caller then uses the action's own column.
        ''' </summary>
        Private Function GetInputDataColumnBufferIndex(ByVal para As DataCleansingActionParameter) As Integer
            Dim productionBufferIndex As Integer = Me.ComponentMetaData.InputCollection(0).Buffer
            Dim inputID As Integer = para.GetColID
            If inputID = -1 Then
                ' If column ID is -1 then it is not set so use default input column ID.
                Return inputID
            End If
            For Each aColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                If aColumn.LineageID = inputID Then
                    Return Me.BufferManager.FindColumnByLineageID(productionBufferIndex, aColumn.LineageID)
                End If
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Stores the buffer position of the bound column on the parameter; if no column matches,
        ''' BufferColumnIndex is left unchanged.
        ''' </summary>
        Private Sub SetColumnBufferIndex(ByVal para As DataCleansingActionParameter)
            Dim productionBufferIndex As Integer = Me.ComponentMetaData.InputCollection(0).Buffer
            Dim inputID As Integer = para.GetColID
            For Each aColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                If aColumn.LineageID = inputID Then
                    para.BufferColumnIndex = Me.BufferManager.FindColumnByLineageID(productionBufferIndex, aColumn.LineageID)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads a package variable under a read lock and releases it straight away. A missing
        ''' variable, or a lock that returns no collection, throws with the variable name.
        ''' </summary>
        Private Function GetVariableValue(ByVal variableName As String) As Object
            'Check the variable name exists in the package.
            If Me.VariableDispenser.Contains(variableName) Then
                Dim vars As IDTSVariables100 = Nothing
                'Lock the variable for read
                Me.VariableDispenser.LockOneForRead(variableName, vars)

                If vars IsNot Nothing Then
                    'get the value from variable
                    Dim varValue As Object = vars.Item(variableName).Value
                    'unlock the variable after considered.
                    vars.Unlock()
                    Return varValue
                Else
                    Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", variableName))
                End If
            Else
                Throw New Exception(String.Format("Variable '{0}' does not exist", variableName))
            End If
        End Function
#End Region

#End Region

    End Class
End Namespace
