' Applies per-column cleansing actions, such as trimming, regex replace or extract, date
' reformatting, proper casing and blank or NULL substitution, to rows of an Integration Services
' data flow buffer. At design time ReinitializeMetaData keeps one "_output" column per input
' column whose OutputAction is NewOutputColumn, and Validate calls PopulateColumnsMetaData(False)
' to check each parameter's column or variable binding. PreExecute calls
' PopulateColumnsMetaData(True), which resolves buffer indexes and has CacheParameterInfo
' precompute regexes, formats and flags for each column. During execution the caller sets
' CurrentBuffer and calls ApplyTransformationToRow once per row. That method stores the current
' column and indexes in shared fields, dispatches on the column's action to an Action_ method, and
' the action writes through GetOutputBufferIndex either in place or to the separate output column.
#Region "Imports"

Imports System.Text
Imports System.Text.RegularExpressions

Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports NetCase
Imports ZENMEFEN.TaskFactory.DataCleansingTransform

#End Region

''' <summary>
''' Every Action_ method reads its inputs from the shared "current" fields below instead of taking
''' arguments. One instance can therefore work on only one row and one column at a time, and those
''' fields must be set before an action runs.
''' </summary>
Public Class DataCleansingComponentBase

    Inherits BasePipelineComponent

#Region " Variables "

    ''' <summary>
    ''' Name of the action parameter that, when it is first in the list, points at the column to
    ''' read the data from. CacheParameterInfo takes it out before numbering para1 to para7, and
    ''' Validate runs the type and truncation check only for it.
    ''' </summary>
    Private Const COL_InputData As String = "InputData"

    ''' <summary>
    ''' ReplaceKnownPlaceHolders turns this exact token into Nothing, and every {SPACE} token into a
    ''' single space.
    ''' </summary>
    Private Const PH_NULL As String = "{NULL}"
    Private Const PH_SPACE As String = "{SPACE}"
    ''' <summary>
    ''' Compared case-insensitively when the bad-date replacement value is cached, and replaced
    ''' there by the current date or time once per PreExecute, not once per row.
    ''' </summary>
    Private Const PH_GETDATE As String = "{GETDATE()}"

    ''' <summary>
    ''' Set only in PreExecute, when the component name ends with "--DEBUG". Nothing shown clears
    ''' it, so once on it stays on for the life of the instance.
    ''' </summary>
    Private _mDebugMode As Boolean
    ''' <summary>
    ''' Holds only input columns with custom properties and a non-zero Action, in input collection
    ''' order. ApplyTransformationToRow processes the columns of each row in this same order.
    ''' </summary>
    Private _mBufferIndexesToProcess As List(Of DataCleansingInputColumn)
    Private _mOutput1 As IDTSOutput100
    Private _mInput1 As IDTSInput100
    Private _mOutputError As IDTSOutput100
    Private _mOutputErrorID As Integer
    Private _mOutput1ID As Integer
    ''' <summary>
    ''' Copied from the current column's OutputBufferColumnIndex. GetOutputBufferIndex uses it only
    ''' when it is above zero.
    ''' </summary>
    Private _mCurrentOutputIndex As Integer
    ''' <summary>
    ''' Remains -1 until PreExecute finds the ErrorDescription column in the buffer, and stays -1 if
    ''' that lookup throws. In that case no error text is written on redirected rows.
    ''' </summary>
    Private _mErrorDescriptionIndex As Integer = -1
    ''' <summary>
    ''' True when PopulateColumnsMetaData found at least one column to process.
    ''' </summary>
    Private _bProcessBufferForTransform As Boolean
    ''' <summary>
    ''' The buffer of the row being processed. The caller must set it through CurrentBuffer before
    ''' ApplyTransformationToRow runs.
    ''' </summary>
    Private _mCurrentBuffer As PipelineBuffer
    Private _mCurrentColIndex As Integer
    ''' <summary>
    ''' Refreshed for each column in ApplyTransformationToRow. It is also read after a failure, by
    ''' the catch block and by DescribeRedirectedErrorCode, to name the failing column and action.
    ''' </summary>
    Private _mCurrentColumn As DataCleansingTransform.DataCleansingInputColumn

    ''' <summary>
    ''' Error code that DescribeRedirectedErrorCode recognises; the template below takes the action
    ''' name, the column name and the exception message, in that order.
    ''' </summary>
    Protected Const TRANSFORM_ERROR As Integer = 1000
    Protected TRANSFORM_ERROR_DESC As String = "{0} Transformation Failed for column {1}. Error Message: {2}"

    ''' <summary>
    ''' Scratch values shared by the blank-conversion actions so they need no locals. They keep the
    ''' last row's values between calls, and each action overwrites them before reading.
    ''' </summary>
    Private valStr As String
    Private bCheckTrim As Boolean
    Private valObj As Object

#End Region

#Region "Properties"

    ''' <summary>
    ''' Exposes the same field that ApplyTransformationToRow overwrites for every column, so a value
    ''' set from outside lasts only until the next column is processed.
    ''' </summary>
    Protected Property CurrentColumn() As DataCleansingTransform.DataCleansingInputColumn
        Get
            Return _mCurrentColumn
        End Get
        Set(ByVal value As DataCleansingTransform.DataCleansingInputColumn)
            _mCurrentColumn = value
        End Set
    End Property

    Protected Property CurrentColIndex() As Integer
        Get
            Return _mCurrentColIndex
        End Get
        Set(ByVal value As Integer)
            _mCurrentColIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Output 0 of the component, which is assigned by PopulateColumnsMetaData.
    ''' </summary>
    Protected Property Output1() As IDTSOutput100
        Get
            Return _mOutput1
        End Get
        Set(ByVal value As IDTSOutput100)
            _mOutput1 = value
        End Set
    End Property

    ''' <summary>
    ''' Input 0, assigned by PopulateColumnsMetaData. PreExecute reads its Buffer, and
    ''' ApplyTransformationToRow reads its ErrorRowDisposition.
    ''' </summary>
    Protected Property Input1() As IDTSInput100
        Get
            Return _mInput1
        End Get
        Set(ByVal value As IDTSInput100)
            _mInput1 = value
        End Set
    End Property

    ''' <summary>
    ''' A value of -1 means the error output has no ErrorDescription column in the input buffer.
    ''' </summary>
    Protected ReadOnly Property ErrorOutputDescriptionIndex() As Integer
        Get
            Return Me._mErrorDescriptionIndex
        End Get
    End Property


    ''' <summary>
    ''' Output 1 of the component, which PopulateColumnsMetaData treats as the error output.
    ''' UpgradeFromVersion1to2 adds its ErrorDescription column.
    ''' </summary>
    Protected Property ErrorOutput() As IDTSOutput100
        Get
            Return _mOutputError
        End Get
        Set(ByVal value As IDTSOutput100)
            _mOutputError = value
        End Set
    End Property

    Protected Property ErrorOutputID() As Integer
        Get
            Return _mOutputErrorID
        End Get
        Set(ByVal value As Integer)
            _mOutputErrorID = value
        End Set
    End Property

    Protected Property Output1ID() As Integer
        Get
            Return _mOutput1ID
        End Get
        Set(ByVal value As Integer)
            _mOutput1ID = value
        End Set
    End Property

    ''' <summary>
    ''' Must point at the current row before ApplyTransformationToRow is called, because every
    ''' action reads and writes through it.
    ''' </summary>
    Protected Property CurrentBuffer() As PipelineBuffer
        Get
            Return _mCurrentBuffer
        End Get
        Set(ByVal value As PipelineBuffer)
            _mCurrentBuffer = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the caller skip buffer work when no input column has an action configured.
    ''' </summary>
    Protected Property ProcessBufferForTransform() As Boolean
        Get
            Return _bProcessBufferForTransform
        End Get
        Set(ByVal value As Boolean)
            _bProcessBufferForTransform = value
        End Set
    End Property

#End Region

#Region "MetaData Functions"

    ''' <summary>
    ''' Rebuilds the list of columns to process from the input metadata. Validate passes False, so
    ''' only names, types, actions and parameters are read. PreExecute passes True, which also
    ''' resolves the input and output buffer indexes and builds each column's parameter cache, so
    ''' actions can run without further metadata lookups.
    ''' </summary>
    Protected Sub PopulateColumnsMetaData(ByVal bProcesForBuffer As Boolean)

        ' The list is cleared rather than appended to, so calling this from both Validate and
        ' PreExecute does not duplicate columns.
        If _mBufferIndexesToProcess Is Nothing Then
            _mBufferIndexesToProcess = New List(Of DataCleansingInputColumn)
        Else
            _mBufferIndexesToProcess.Clear()
        End If

        ' ------------------------------------------------------------------------------------------------
        '  Get the current metadata column indexes for the columns that have custom properties set up.
        '  In theory, all input columns should have those custom properties set. However, if a bulk
        '  load action was cancelled prior to property population, the rest of this routine fails. 
        '  Therefore, we will simply ignore any metadata columns that don't have our custom properties
        '  and we WON'T process those columns when scanning the buffer later on.
        ' ------------------------------------------------------------------------------------------------

        Dim buffer As Integer = Me.ComponentMetaData.InputCollection(0).Buffer

        For Each inputColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection

            If inputColumn.CustomPropertyCollection.Count > 0 Then
                Dim actionField As IDTSCustomProperty100 = inputColumn.CustomPropertyCollection("Action")
                Dim actionParaField As IDTSCustomProperty100 = inputColumn.CustomPropertyCollection("ActionParameters")
                ' The stored action is converted to an integer first, so a value of 0 can be
                ' recognised as "no action" before it is cast to the enum.
                Dim actionInt As Integer = CType(actionField.Value, Integer)

                ' Columns with action 0 are never added to the list, so they are neither validated
                ' nor processed.
                If actionInt = 0 Then Continue For

                Dim actionA As Enums.DataCleansingActionEnum = CType(actionInt, Enums.DataCleansingActionEnum)

                Dim currentInputColumn As DataCleansingTransform.DataCleansingInputColumn = _
                    New DataCleansingTransform.DataCleansingInputColumn(inputColumn.Name, _
                        CType(inputColumn.DataType, Enums.DataTypeEnum), inputColumn.Length, _
                        inputColumn.CodePage, inputColumn.Scale, inputColumn.Precision)

                currentInputColumn.LineageID = inputColumn.LineageID
                currentInputColumn.Action = actionA
                ' The parameters are stored on the input column as an XML string and are
                ' deserialised into ActionParameters here.
                currentInputColumn.LoadParametersFromXml(actionParaField.Value.ToString)

                ' Buffer indexes only exist at execution time, so this block runs only for
                ' PreExecute.
                If bProcesForBuffer Then
                    '-- Default output action: replace the column
                    Dim outputActionA As Enums.OutputActionEnum = Enums.OutputActionEnum.ReplaceColumn
                    Dim outputActionField As IDTSCustomProperty100 = inputColumn.CustomPropertyCollection("OutputAction")

                    If (Not outputActionField Is Nothing) Then
                        outputActionA = CType(outputActionField.Value, Enums.OutputActionEnum)
                    End If

                    currentInputColumn.OutputAction = outputActionA

                    ' Actions address columns by their position in the input buffer, so the
                    ' lineage ID is turned into that position once here instead of once per row.
                    Dim index As Integer = BufferManager.FindColumnByLineageID(buffer, inputColumn.LineageID)

                    currentInputColumn.BufferColumnIndex = index

                    ' Only in this mode does the result go to the "_output" column that
                    ' ReinitializeMetaData linked through OutputLineageID. Otherwise
                    ' OutputBufferColumnIndex is not set here, and GetOutputBufferIndex writes
                    ' back into the input column whenever that index is not above zero.
                    If outputActionA = Enums.OutputActionEnum.NewOutputColumn Then
                        Dim outputLineageIDField As IDTSCustomProperty100 = inputColumn.CustomPropertyCollection("OutputLineageID")
                        Dim outputColumnLineageID As Integer
                        If Not outputLineageIDField Is Nothing Then

                            outputColumnLineageID = Convert.ToInt32(outputLineageIDField.Value)
                            currentInputColumn.OutputBufferColumnIndex = BufferManager.FindColumnByLineageID(buffer, outputColumnLineageID)
                        End If

                    End If

                    ' Only columns that have parameters get a cache. Actions that read Cache need
                    ' CacheParameterInfo to have run for their column.
                    If actionA <> 0 AndAlso Not currentInputColumn.ActionParameters Is Nothing _
                       AndAlso currentInputColumn.ActionParameters.Count > 0 Then
                        CacheParameterInfo(currentInputColumn)
                    End If

                End If

                _mBufferIndexesToProcess.Add(currentInputColumn)

            End If

        Next

        ' Fixed positions are assumed: input 0 is the data input, output 0 the normal output and
        ' output 1 the error output.
        _mInput1 = ComponentMetaData.InputCollection(0)
        _mOutput1 = ComponentMetaData.OutputCollection(0)
        _mOutput1ID = _mOutput1.ID
        _mOutputError = ComponentMetaData.OutputCollection(1)
        _mOutputErrorID = _mOutputError.ID
        _bProcessBufferForTransform = _mBufferIndexesToProcess.Count > 0

    End Sub

    ''' <summary>
    ''' Checks one InputData binding. If the output is shorter than the input it only warns, and it
    ''' returns True. For DateFormatChange it also checks that each format parameter agrees with the
    ''' column type, and returns False after firing errors. Because AndAlso binds tighter than
    ''' OrElse, the outer test reads as (input longer than a positive output length) or
    ''' DateFormatChange. For example, a 50-character input bound to a 20-character output under
    ''' RegXReplace fires the truncation warning and returns True.
    ''' </summary>
    Private Function ValidateTransform_For_DataType_And_Truncation(ByVal action As Enums.DataCleansingActionEnum, ByVal current_column As DataCleansingInputColumn, ByVal in_col_datatype As DataType, ByVal out_col_datatype As DataType, ByVal in_col_length As Integer, ByVal out_col_length As Integer, ByVal in_col_name As String, ByVal out_col_name As String) As Boolean

        Dim msg_0x0001 As String = _
              "Truncation may occur due to inserting data from data flow column [{0}] with a length of {1} to column [{2}] with a length of {3}."

        Dim current_action_param_0 As DataCleansingActionParameter

        Dim current_action_param_1 As DataCleansingActionParameter

        Dim msg_0x0004 As String

        Dim msg_0x0005 As String

        Dim bValidateResult As Boolean

        Dim input_is_date As Boolean

        Dim output_is_date As Boolean

        Dim input_format_is_date As Boolean

        Dim output_format_is_date As Boolean

        Dim errorMessage As Boolean = False
        Dim bValidatePassed As Boolean = True

        If in_col_length > out_col_length AndAlso out_col_length > 0 OrElse (action = Enums.DataCleansingActionEnum.DateFormatChange) Then

            '' Only apply the date check if this is a date format change

            If (action = Enums.DataCleansingActionEnum.DateFormatChange) Then


                ' For DateFormatChange, the items at positions 1 and 2 are taken as the input and
                ' output formats, matching para1 and para2 in CacheParameterInfo when InputData is
                ' first.
                current_action_param_0 = CType(current_column.ActionParameters.Item(1), DataCleansingActionParameter)

                current_action_param_1 = CType(current_column.ActionParameters.Item(2), DataCleansingActionParameter)

                ' DT_DBTIMESTAMP, DT_DBDATE and DT_DATE are all treated as date types on either
                ' side.
                input_is_date = (in_col_datatype = DataType.DT_DBTIMESTAMP OrElse in_col_datatype = DataType.DT_DBDATE OrElse in_col_datatype = DataType.DT_DATE)
                output_is_date = (out_col_datatype = DataType.DT_DBTIMESTAMP OrElse out_col_datatype = DataType.DT_DBDATE OrElse out_col_datatype = DataType.DT_DATE)

                ' The literal "{{DT_DBTIMESTAMP}}" in a format parameter means that side is a real
                ' date value rather than a string pattern. It is matched exactly here.
                If current_action_param_0.Value.ToString = "{{DT_DBTIMESTAMP}}" Then input_format_is_date = True

                If current_action_param_1.Value.ToString = "{{DT_DBTIMESTAMP}}" Then output_format_is_date = True

                If String.IsNullOrEmpty(Convert.ToString(current_action_param_0.Value)) OrElse String.IsNullOrEmpty(Convert.ToString(current_action_param_1.Value)) Then
                    msg_0x0004 = "Input or output date format can not be blank."

                    ComponentMetaData.FireError(0, _
                        ComponentMetaData.Name, msg_0x0004, "", 0, False)

                    ' errorMessage is always False, so this assignment marks validation as failed
                    ' while letting the later checks still fire their own errors.
                    bValidatePassed = bValidatePassed And errorMessage

                End If

                ' Fails when the column type and the format disagree. For example, a
                ' DT_DBTIMESTAMP input column with a text pattern as the input format, or a string
                ' input column with "{{DT_DBTIMESTAMP}}".
                If input_is_date <> input_format_is_date Then

                    msg_0x0005 = "Datatype mismatch between input column [{0}] and input date format parameter [{1}]. Make sure input data format is correct."

                    msg_0x0005 = String.Format(msg_0x0005, in_col_name, current_action_param_0.Value)

                    ComponentMetaData.FireError(0, _
                       ComponentMetaData.Name, msg_0x0005, "", 0, False)

                    bValidatePassed = bValidatePassed And errorMessage
                End If

                If output_is_date <> output_format_is_date Then

                    msg_0x0005 = "Datatype mismatch between output column [{0}] and output date format parameter [{1}]. Make sure output data format is correct."

                    msg_0x0005 = String.Format(msg_0x0005, out_col_name, current_action_param_1.Value)

                    ComponentMetaData.FireError(0, _
                       ComponentMetaData.Name, msg_0x0005, "", 0, False)

                    bValidatePassed = bValidatePassed And errorMessage

                End If

                ' Passes early when the output is a string pattern no longer than the output
                ' column. For example, a 10-character pattern into a 20-character column passes.
                ' Otherwise, if nothing failed, the result is still True at the bottom.
                If bValidatePassed AndAlso current_action_param_1.Value.ToString <> "{{DT_DBTIMESTAMP}}" AndAlso current_action_param_1.Value.ToString.Length <= out_col_length Then

                    bValidateResult = True

                    Return bValidateResult

                End If

                If bValidatePassed = False Then

                    bValidateResult = False

                    Return bValidateResult

                End If


            Else

                ' For any action other than DateFormatChange, a longer input only produces a
                ' warning and never blocks validation.
                msg_0x0001 = String.Format(msg_0x0001, in_col_name, in_col_length, out_col_name, out_col_length)

                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, msg_0x0001, "", 0)

            End If

        Else


            ' No length risk and no date action means there is nothing to check.
            bValidateResult = True

            Return bValidateResult
        End If

        bValidateResult = bValidatePassed


        Return bValidateResult

    End Function

    ''' <summary>
    ''' Returns Nothing both for negative IDs, which mean unbound, and when the lookup throws, so
    ''' Validate can report a missing binding itself.
    ''' </summary>
    Private Function GetInputColumnByLineageID(ByVal LineageID As Integer) As IDTSInputColumn100
        Try
            If (LineageID < 0) Then
                Return Nothing
            End If

            Return Me.ComponentMetaData.InputCollection.Item(0).InputColumnCollection.GetInputColumnByLineageID(LineageID)

        Catch ex As Exception
            'Most likely thrown if the parameter has been deleted from the column, but the configuration still exists in the control file
            'Just return nothing.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inputs and outputs are fixed. Deletion requests are answered with an error instead of
    ''' changing the metadata.
    ''' </summary>
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove input.", "", 0, False)
    End Sub

    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove output.", "", 0, False)
    End Sub

    ''' <summary>
    ''' Adding inputs or outputs is refused the same way, and Nothing is returned to the caller.
    ''' </summary>
    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input cannot be added.", "", 0, False)
        Return Nothing
    End Function

    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
        ComponentMetaData.FireError(0, ComponentMetaData.Name, "An output cannot be added.", "", 0, False)
        Return Nothing
    End Function

    ''' <summary>
    ''' Attaching a new upstream path rebuilds the output columns so they follow the new input
    ''' columns.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        ReinitializeMetaData()
    End Sub


    ''' <summary>
    ''' Applies the requested type, length, precision, scale and code page to the output column
    ''' directly, without comparing them to the source input column.
    ''' </summary>
    Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.GetObjectByID(outputID)
        Dim col As IDTSOutputColumn100 = output.OutputColumnCollection.GetObjectByID(outputColumnID)
        col.SetDataTypeProperties(dataType, length, precision, scale, codePage)
    End Sub

    ''' <summary>
    ''' Two passes. The first creates or removes each input column's "_output" column according to
    ''' its OutputAction, and links the two through custom properties. The second removes output
    ''' columns whose input column no longer has an action or is set to replace in place. The base
    ''' class runs last.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        ' Re-initialisation
        ' Handled in a couple of steps

        ' --------------------------------------------------------------
        '  Append "_output" to Input columns
        ' --------------------------------------------------------------
        For Each inputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection()

            If inputColumn.CustomPropertyCollection.Count > 0 Then

                Dim outputColumnAction As Enums.OutputActionEnum = Enums.OutputActionEnum.ReplaceColumn

                ' A missing or unreadable OutputAction property leaves the default of replacing
                ' the input column in place.
                Try

                    outputColumnAction = DirectCast(inputColumn.CustomPropertyCollection("OutputAction").Value, Enums.OutputActionEnum)

                Catch ex As Exception

                End Try

                If outputColumnAction = Enums.OutputActionEnum.NewOutputColumn Then

                    '' Add output column if it dose not already exist
                    If GetOutputColumnForInputColumn(inputColumn.ID) = Nothing Then

                        Dim outputColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.[New]()

                        outputColumn.Name = inputColumn.Name & "_output"

                        ' Precision and scale are set to 0, so the new column copies only the data
                        ' type, length and code page of the input.
                        outputColumn.SetDataTypeProperties(inputColumn.DataType, inputColumn.Length, 0, 0, inputColumn.CodePage)

                        Dim outputColumnProperty As IDTSCustomProperty100 = outputColumn.CustomPropertyCollection.[New]()

                        outputColumnProperty.Name = "InputColumnName"

                        outputColumnProperty.Value = inputColumn.Name

                        Dim inputColumnProperty As IDTSCustomProperty100 = outputColumn.CustomPropertyCollection.[New]()

                        ' The back-link to the input column is marked ContainsID because it holds
                        ' an object ID.
                        inputColumnProperty.Name = "InputColumnID"

                        inputColumnProperty.Value = inputColumn.ID

                        inputColumnProperty.ContainsID = True

                        ' The forward link on the input column is what PopulateColumnsMetaData
                        ' later uses to find the output buffer index.
                        Dim outputLineageIDprop As IDTSCustomProperty100 = inputColumn.CustomPropertyCollection.[New]()

                        With outputLineageIDprop
                            .Name = "OutputLineageID"
                            .Value = outputColumn.LineageID
                            .ContainsID = True
                        End With
                    Else
                        'We need to make sure the OutputLineageID property exists in the Input column. If not we add it here.
                        Dim outputLinID As IDTSCustomProperty100 = Nothing
                        Try
                            outputLinID = inputColumn.CustomPropertyCollection("OutputLineageID")
                        Catch
                        End Try

                        If outputLinID Is Nothing Then
                            ' The missing link is restored by the naming convention alone. If the
                            ' output column was renamed away from "<input>_output", the exception
                            ' below is thrown.
                            Dim outputcol As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection(inputColumn.Name & "_output")
                            If Not outputcol Is Nothing Then
                                Dim outputLineageIDprop As IDTSCustomProperty100 = inputColumn.CustomPropertyCollection.[New]()
                                With outputLineageIDprop
                                    .Name = "OutputLineageID"
                                    .Value = outputcol.LineageID
                                    .ContainsID = True
                                End With
                            Else
                                Throw New Exception("Could not find column '" & inputColumn.Name & "_output. This is needed to output the data to the correct output column")
                            End If
                        End If

                    End If

                Else 'Remove the output column because the action is to replace columns
                    Dim outputColumnID As Integer = GetOutputColumnForInputColumn(inputColumn.ID)
                    ' 0 means no linked output column exists, so there is nothing to remove.
                    ' Removal errors are ignored.
                    If outputColumnID > 0 Then
                        Try
                            Me.ComponentMetaData.OutputCollection.Item(0).OutputColumnCollection.RemoveObjectByID(outputColumnID)
                        Catch
                        End Try

                    End If
                End If

            End If

        Next

        ' --------------------------------------------------------------
        '  Make sure that the output collection matches the Input 
        '  collection
        ' --------------------------------------------------------------

        'First create a list of possible columns to delete
        Dim outputColumnsToDelete As New List(Of Integer)

        ' Output columns with no readable InputColumnID fail in the outermost Try and are kept. A
        ' column whose input column's Action cannot be read is marked for deletion.
        For Each outputColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection()

            Try
                Dim inputColID As Integer = Convert.ToInt32(outputColumn.CustomPropertyCollection("InputColumnID").Value)
                Try
                    Dim inputColumn As IDTSInputColumn100 = Me.ComponentMetaData.InputCollection.Item(0).InputColumnCollection.GetObjectByID(inputColID)

                    Try
                        If DirectCast(inputColumn.CustomPropertyCollection("Action").Value, Enums.DataCleansingActionEnum) = 0 Then
                            outputColumnsToDelete.Add(outputColumn.ID)
                        End If
                    Catch ex As Exception
                        'Not found or cant find ID anymore. Delete it..
                        outputColumnsToDelete.Add(outputColumn.ID)
                    End Try
                    Try
                        If DirectCast(inputColumn.CustomPropertyCollection("OutputAction").Value, Enums.OutputActionEnum) = Enums.OutputActionEnum.ReplaceColumn Then
                            outputColumnsToDelete.Add(outputColumn.ID)
                        End If
                    Catch ex As Exception

                    End Try

                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

        Next

        ' Columns are removed only after enumeration, so the collection is not changed while it is
        ' being iterated.
        For Each outputID As Integer In outputColumnsToDelete
            Me.ComponentMetaData.OutputCollection.Item(0).OutputColumnCollection.RemoveObjectByID(outputID)
        Next


        MyBase.ReinitializeMetaData()

    End Sub

    ''' <summary>
    ''' The error output gets an ErrorDescription column of DT_WSTR 1024. A lookup by name that
    ''' throws is taken to mean the column is absent. The width matches the 1024-character cut
    ''' applied when ApplyTransformationToRow writes the error text.
    ''' </summary>
    Protected Sub UpgradeFromVersion1to2()
        ' Create a new column called "ErrorDescription"
        ' This column is where errors will be outputed in the event of an error

        Dim errorOutput As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(1)
        Try
            Dim colDescr As IDTSOutputColumn100 = errorOutput.OutputColumnCollection("ErrorDescription")
        Catch
            Dim colDescr As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.[New]()
            colDescr.Name = "ErrorDescription"
            colDescr.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the ID-holding link properties as ContainsID on both sides. A failure on one column is
    ''' ignored. Only a failure outside the per-column Try blocks is rethrown, wrapped with its
    ''' message.
    ''' </summary>
    Protected Sub UpgradeFromVersion0To1()

        ' Mark the InputColumnID and OutputLineageID properties as containing IDs

        Try

            For Each outputColumn As IDTSOutputColumn100 In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection()

                Try
                    If Not outputColumn.CustomPropertyCollection("InputColumnID") Is Nothing Then
                        outputColumn.CustomPropertyCollection("InputColumnID").ContainsID = True
                    End If

                Catch ex As Exception

                End Try
            Next

            For Each inputColumn As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection()

                Try
                    If inputColumn.CustomPropertyCollection.Count > 0 Then
                        If Not inputColumn.CustomPropertyCollection("OutputLineageID") Is Nothing Then
                            inputColumn.CustomPropertyCollection("OutputLineageID").ContainsID = True
                        End If
                    End If
                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception
            Throw New Exception("Could not upgrade version. Error was " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the ID of the first output column whose InputColumnID property equals columnId.
    ''' Output columns without that property are skipped, and 0 is returned when no column matches.
    ''' </summary>
    Private Function GetOutputColumnForInputColumn(ByVal columnId As Integer) As Integer

        For Each outputColumn As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection()

            Try
                Dim inputColID As Integer = Convert.ToInt32(outputColumn.CustomPropertyCollection("InputColumnID").Value)

                If columnId = inputColID Then
                    Return outputColumn.ID
                End If
            Catch ex As Exception

            End Try

        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Only raises the stored version to the current component version. Neither upgrade routine
    ''' above is called from here.
    ''' </summary>
    Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
        Dim CurrentComponentVersion As Integer = GetComponentVersion()

        If Me.ComponentMetaData.Version < CurrentComponentVersion Then
            Me.ComponentMetaData.Version = CurrentComponentVersion
        End If

    End Sub

#End Region

#Region "Prepare and Control Transformation"

#Region "PreExecute"
    ''' <summary>
    ''' Order matters: PopulateColumnsMetaData must run first, because it assigns Input1 and
    ''' ErrorOutput, which the ErrorDescription lookup reads.
    ''' </summary>
    Public Overrides Sub PreExecute()
        If Me.ComponentMetaData.Name.EndsWith("--DEBUG") Then
            _mDebugMode = True
        End If

        'Prepare MetaData Columns
        PopulateColumnsMetaData(True)

        'Find the error desciptions index
        Try
            ' The ErrorDescription column is searched for in the input's buffer. If it is not
            ' found there, the exception is swallowed and the index stays -1.
            _mErrorDescriptionIndex = Me.BufferManager.FindColumnByLineageID(Input1.Buffer, ErrorOutput.OutputColumnCollection.Item("ErrorDescription").LineageID)
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Describe Redirected Error Code"

    ''' <summary>
    ''' Read only by DescribeRedirectedErrorCode. It is set through the property, not by any action
    ''' method shown here.
    ''' </summary>
    Private mCurrentExceptionMessage As String
    Protected Property CurrentExceptionMessage() As String
        Get
            Return mCurrentExceptionMessage
        End Get
        Set(ByVal value As String)
            mCurrentExceptionMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Describes whichever column was processed last. For example, a RegXReplace failure on column
    ''' Name with message "x" reads "RegXReplace Transformation Failed for column Name. Error
    ''' Message: x". Any other code returns an empty string.
    ''' </summary>
    Public Overrides Function DescribeRedirectedErrorCode(ByVal iErrorCode As Integer) As String

        If iErrorCode = TRANSFORM_ERROR Then
            Return String.Format(TRANSFORM_ERROR_DESC, _mCurrentColumn.Action.ToString, _mCurrentColumn.Name, mCurrentExceptionMessage)
        Else
            Return ""
        End If

    End Function

#End Region

#Region "Validate"
    ''' <summary>
    ''' After the base status, the checks run in order: input column validity, every upstream column
    ''' selected, exactly one input, and then each parameter binding of each action column. A
    ''' missing column or variable stops validation at once. A failed InputData type check marks the
    ''' result broken but lets the loop continue.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        Try
            Dim vs As DTSValidationStatus = MyBase.Validate()

            'Check if Column and inputs are in the correct state
            If vs <> DTSValidationStatus.VS_ISCORRUPT Then
                If (Not ComponentMetaData.AreInputColumnsValid) Then
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                ' Every upstream column has to be selected as an input column. Any difference in
                ' count asks for new metadata.
                If Me.ComponentMetaData.InputCollection(0).GetVirtualInput().VirtualInputColumnCollection.Count <> Me.ComponentMetaData.InputCollection(0).InputColumnCollection.Count Then
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
                'Make sure we only have one input
                If Me.ComponentMetaData.InputCollection.Count <> 1 Then
                    'Add error if more than 1 input
                    Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "An input source needs to be added.", "", 0, False)

                    Return DTSValidationStatus.VS_ISCORRUPT
                End If

                ' False is passed because buffer indexes and caches are not available or needed
                ' during validation.
                PopulateColumnsMetaData(False)

                For Each dcic As DataCleansingInputColumn In _mBufferIndexesToProcess

                    If Not dcic.ActionParameters Is Nothing Then

                        For Each actionPara As DataCleansingActionParameter In dcic.ActionParameters

                            If actionPara.BindingType = Enums.ParameterTypeEnum.Column Then
                                Dim columnName As String = actionPara.GetColName
                                Dim columnID As Integer = actionPara.GetColID

                                ' Column parameters store the lineage ID of the bound column. A
                                ' value of -1 means no column is bound.
                                Dim col As IDTSInputColumn100 = GetInputColumnByLineageID(columnID)

                                'if column does not exist in input this could be because either its bound to a new column or if the column was not found on a new data source
                                'before binding to a new datasource we want to look for matching columns based on input column name
                                If col Is Nothing AndAlso columnID = -1 Then
                                    ' Falls back to the column being cleansed as the source of the
                                    ' data.
                                    col = GetInputColumnByLineageID(dcic.LineageID)
                                End If

                                ' An error is raised only when a real lineage ID was given and
                                ' that column is gone. An unbound parameter does not count as a
                                ' broken binding.
                                If columnID <> -1 AndAlso col Is Nothing Then
                                    Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Parameter [" + actionPara.Name + "] has invalid binding for column [" + columnName + "]. Make sure specified column [" + columnName + "] exists in the input columns. To fix this error please select a valid column as parameter binding for action [" + dcic.Action.ToString() + "]", "", 0, False)
                                    Return DTSValidationStatus.VS_ISBROKEN
                                End If

                                If actionPara.Name = COL_InputData Then

                                    ' The bound source column is passed as the input side and the
                                    ' cleansed column as the output side of the length and date
                                    ' checks.
                                    If Not ValidateTransform_For_DataType_And_Truncation(dcic.Action, dcic, col.DataType, CType(dcic.DataType, DataType), col.Length, CType(dcic.Length, Integer), col.Name, dcic.Name) Then
                                        ' The result is set to broken without returning, so later
                                        ' parameters still fire their own errors and warnings.
                                        vs = DTSValidationStatus.VS_ISBROKEN

                                    End If

                                End If

                            ElseIf actionPara.BindingType = Enums.ParameterTypeEnum.Variable Then
                                ' Variables are checked only for existence here. Their values are
                                ' read later, once, in CacheParameterInfo.
                                If Not Me.VariableDispenser.Contains(actionPara.Value.ToString) Then

                                    Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Parameter [" + actionPara.Name + "] has invalid binding for variable [" + actionPara.Value.ToString + "]. Make sure specified variable [" + actionPara.Value.ToString + "] exists in the package. To fix this error please select a valid variable as parameter binding for action [" + dcic.Action.ToString + "]", "", 0, False)

                                    Return DTSValidationStatus.VS_ISBROKEN

                                End If

                            End If

                        Next
                    End If

                Next

            End If

            Return vs
        Catch ex As Exception
            ' Any unexpected exception, including one from a null bound column, is reported as an
            ' error and marks the component broken.
            Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, ex.Message, "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End Try
    End Function

#End Region


#End Region

#Region "Apply Transformation to buffer"

#Region " ApplyTransformationToRow "
    ''' <summary>
    ''' Runs every configured action against the current row of CurrentBuffer, column by column. A
    ''' failure in one column is handled according to the input's ErrorRowDisposition before the
    ''' next column is tried.
    ''' </summary>
    Protected Sub ApplyTransformationToRow()
        Dim bufferIndex As DataCleansingInputColumn = Nothing

        '' Process each column/row
        For Each bufferIndex In _mBufferIndexesToProcess

            '' Get both indexes

            _mCurrentColumn = bufferIndex '' In case for use in catch stage
            ' These two indexes are what the action methods and GetOutputBufferIndex read. They
            ' must be refreshed before each dispatch.
            Me._mCurrentColIndex = bufferIndex.BufferColumnIndex
            Me._mCurrentOutputIndex = bufferIndex.OutputBufferColumnIndex

            ''=====================================================================
            '' Action processing
            ''-------------------------------------------------------------------------------

            Try

                ' An action with no matching Case does nothing, and the row passes through
                ' unchanged for that column.
                Select Case bufferIndex.Action

                    Case Enums.DataCleansingActionEnum.ConvertBlankToNULL

                        Action_ConvertBlankToNULL()

                    Case Enums.DataCleansingActionEnum.ReplaceInvalidXmlCharacters

                        Action_ReplaceInvalidXmlCharacters()

                    Case Enums.DataCleansingActionEnum.ReplaceNonPrintableCharacters

                        Action_ReplaceNonPrintableCharacters()

                    Case Enums.DataCleansingActionEnum.ConvertBlankToUserDefinedValue

                        Action_ConvertBlankToUserDefinedValue()

                    Case Enums.DataCleansingActionEnum.ConvertNULLToUserDefinedValue

                        Action_ConvertNULLToUserDefinedValue()

                    Case Enums.DataCleansingActionEnum.DateFormatChange

                        Action_DateFormatChange()

                    Case Enums.DataCleansingActionEnum.ProperCase

                        Action_ProperCase()

                    Case Enums.DataCleansingActionEnum.AlphaNumericAction

                        Action_AlphaNumericAction()

                    Case Enums.DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords

                        Action_ReplaceSpecifiedCharactersOrWords()

                    Case Enums.DataCleansingActionEnum.TrimCharacters

                        Action_TrimCharacters()

                    Case Enums.DataCleansingActionEnum.TrimCharactersFromStart

                        Action_TrimCharacters_FromStart()

                    Case Enums.DataCleansingActionEnum.TrimCharactersFromEnd

                        Action_TrimCharacters_FromEnd()

                    Case Enums.DataCleansingActionEnum.TrimEx

                        Action_TrimEx()

                    Case Enums.DataCleansingActionEnum.TrimExStart

                        Action_TrimEx_Start()

                    Case Enums.DataCleansingActionEnum.TrimExEnd

                        Action_TrimEx_End()

                    Case Enums.DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue

                        Action_ConvertBadDateTimeToSpecifiedValue()

                    Case Enums.DataCleansingActionEnum.RegXReplace

                        Action_RegXReplace()

                    Case Enums.DataCleansingActionEnum.RegXExtract

                        Action_RegXExtract()

                End Select
            Catch ex As Exception


                ' Ignore logs a warning and moves on to the next column. Redirect writes the
                ' message, cut to 1024 characters, into ErrorDescription and then rethrows so the
                ' caller can redirect the row. Fail rethrows. Any other disposition drops the
                ' exception silently.
                If Input1.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure Then
                    ComponentMetaData.FireWarning(0, ComponentMetaData.Name, String.Format("Column '{0}' threw an error: {1}", _mCurrentColumn.Name, ex.Message), "", 0)
                ElseIf Input1.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then
                    ' Writing needs an index above zero; -1 means no ErrorDescription column was
                    ' found, and in that case only the rethrow happens.
                    If Me._mErrorDescriptionIndex > 0 Then
                        _mCurrentBuffer(Me._mErrorDescriptionIndex) = Left(String.Format("Column '{0}' threw an error: {1}", _mCurrentColumn.Name, ex.Message), 1024)
                    End If
                    Throw
                ElseIf Input1.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent Then
                    Throw
                End If


            End Try

        Next

    End Sub

#End Region

#Region " Action Methods Convert Bad Date Time to Specified Value "

    ''' <summary>
    ''' Leaves a value unchanged when it parses as a date and replaces it with the cached value when
    ''' parsing fails. For example, "abc" is replaced, while a valid date string in the expected
    ''' format is kept as it was.
    ''' </summary>
    Public Sub Action_ConvertBadDateTimeToSpecifiedValue()

        Dim dtFound As Date

        ''Nothing replacement neccassary
        If _mCurrentBuffer(_mCurrentColIndex) Is Nothing Then
            Return

        End If

        If _mCurrentColumn.IsValueCached Then

            '' Date check based on format of Date. Or code page/ default parse
            Try
                ' With no format, Parse uses the current culture's rules. With a format,
                ' ParseExact demands that exact pattern in the current culture.
                If _mCurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                    dtFound = DateTime.Parse(_mCurrentBuffer.GetString(_mCurrentColIndex), Nothing)
                Else
                    ' The parsed date in dtFound is never written back; success means keep the
                    ' original text.
                    dtFound = DateTime.ParseExact(_mCurrentBuffer.GetString(_mCurrentColIndex), _
                            _mCurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat,
                            Nothing)
                End If

            Catch

                '' Replace bad date found with specified Value
                _mCurrentBuffer.SetString(GetOutputBufferIndex, _mCurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith.ToString)

            End Try

        Else
            ' Column-bound parameters are not supported for this action, so the exception is
            ' handled by ApplyTransformationToRow's error disposition.
            Throw New Exception("Action_ConvertBadDateTimeToSpecifiedValue: Reading parameter value from column not implemented.")
        End If

        Return

    End Sub

#End Region

#Region " Action Methods Convert Blank to NULL "

    ''' <summary>
    ''' NULL stays NULL, an empty string always becomes NULL, and whitespace-only text becomes NULL
    ''' only when the trim flag is set. For example, "   " with the flag False is left as it is.
    ''' </summary>
    Private Sub Action_ConvertBlankToNULL()
        If Me._mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then
            Exit Sub
        End If

        ' Stored in a shared field, not a local, so the value of the last row remains there after
        ' the call.
        valStr = _mCurrentBuffer.GetString(Me._mCurrentColIndex)
        If valStr = "" Then
            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
            Exit Sub
        End If

        If _mCurrentColumn.IsValueCached Then

            '' Apply action 'ConvertBlankToNULL' directly here
            If _mCurrentColumn.Cache.ConvertBlankToNULL_DoCheckAfterTrim Then
                If valStr.Trim = String.Empty Then
                    _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
                End If
            End If

        Else

            '' Parameter value has to read from column
            '' Problem with parameter value being read from column every time is that if the
            '' parameter has to be read from column then its performance penalty will include
            '' read for parameter plus read for transformation if any. For heavy reads
            '' parameter value should not be read from column.
            '' This kind of need will come up when a customer will pick a column as
            '' paramter binding and set it as NULL. In this case Read-Col-Paramter+
            '' Read Actual Column will incur
            '' If this kind of pattern really comes up then we can look into such cases
            '' else not caching makes it hard to read column values especially w/o knowing
            '' the data type of parameter a transformation is looking for

            If _mCurrentBuffer.GetBoolean(CInt(_mCurrentColumn.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim.BufferColumnIndex)) Then
                If valStr.Trim = String.Empty Then
                    _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
                End If
            End If

        End If

        Return

    End Sub

#End Region

#Region " Action Methods Convert Blank to Specified Value "

    ''' <summary>
    ''' Replaces whitespace-only or empty text with the user value only when the trim flag is set.
    ''' With the flag False, even "" is left unchanged, and NULL input is never replaced.
    ''' </summary>
    Private Sub Action_ConvertBlankToUserDefinedValue()

        If _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then
            Exit Sub
        End If

        valStr = _mCurrentBuffer.GetString(Me._mCurrentColIndex)

        If _mCurrentColumn.IsValueCached Then

            If _mCurrentColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim AndAlso valStr.Trim = String.Empty Then

                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentColumn.Cache.ConvertBlankToUDV_ToValue.ToString)

            End If

        Else

            ''Check do after trim flag
            If Not _mCurrentColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.IsValueCached Then
                ' Each parameter is resolved separately: a column-bound one is read from this
                ' row's buffer, and a cached one comes from the value stored at PreExecute.
                bCheckTrim = _mCurrentBuffer.GetBoolean(CInt(_mCurrentColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.BufferColumnIndex))
            Else
                bCheckTrim = _mCurrentColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim
            End If

            ''Get the value to set if column dose not contain data
            If Not _mCurrentColumn.Cache.ConvertBlankToUDV_P2_ToValue.IsValueCached Then
                ' A column-bound replacement value is read as a string from the same row.
                valObj = CType(_mCurrentBuffer.GetString(CInt(_mCurrentColumn.Cache.ConvertBlankToUDV_P2_ToValue.BufferColumnIndex)), Object)
            Else
                valObj = _mCurrentColumn.Cache.ConvertBlankToUDV_ToValue
            End If

            ''Apply action 'ConvertBlankToUDV' directly here

            If bCheckTrim AndAlso valStr.Trim = String.Empty Then
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, valObj.ToString)
            End If

        End If

    End Sub

#End Region

#Region " GetOutputBufferIndex "
    ''' <summary>
    ''' Returns a value base on what mode of operation is 
    ''' being used.
    ''' </summary>
    ''' <returns>
    ''' Returns the output index if > 0 otherwise returns the _mCurrentColIndex value.
    ''' </returns>
    Private Function GetOutputBufferIndex() As Integer

        ' An output index of 0 is treated the same as "not set", and the result is written back
        ' into the input column.
        If _mCurrentOutputIndex > 0 Then
            Return _mCurrentOutputIndex
        Else
            Return _mCurrentColIndex
        End If

    End Function

#End Region

#Region " Action Methods Convert NULL to Specified Value "

    ''' <summary>
    ''' Acts only on NULL input. A cached value is assigned as stored, and a column-bound value is
    ''' copied from the bound column of the same row through the untyped buffer indexer.
    ''' </summary>
    Private Sub Action_ConvertNULLToUserDefinedValue()


        If _mCurrentBuffer.IsNull(_mCurrentColIndex) Then

            If _mCurrentColumn.IsValueCached Then

                _mCurrentBuffer(GetOutputBufferIndex) = _mCurrentColumn.Cache.ConvertNULLToUDV_ToValue

            Else

                '' Parameter value can come from another column
                _mCurrentBuffer(GetOutputBufferIndex) = _mCurrentBuffer(_mCurrentColumn.Cache.ConvertNULLToUDV_P1_ToValue.BufferColumnIndex)

            End If

        End If

    End Sub

#End Region

#Region " Action Method Replace Specified Characters Or Words"
    ''' <summary>
    ''' The NULL check is made on the column being cleansed, while the text is read from
    ''' InputDataColumnIndex; the two are the same column unless an InputData binding points
    ''' elsewhere. Regex.Replace is called with the cached count, where -1 means all, starting at
    ''' position 0. For example, with pattern "(abc)|([\x2D])" and an empty replacement, "a-abc-b"
    ''' becomes "ab".
    ''' </summary>
    Private Sub Action_ReplaceSpecifiedCharactersOrWords()

        If _mCurrentBuffer(_mCurrentColIndex) Is Nothing Then
            Exit Sub
        End If

        If Me._mCurrentColumn.IsValueCached Then

            Select Case _mCurrentColumn.DataType

                Case Enums.DataTypeEnum.DT_TEXT, Enums.DataTypeEnum.DT_NTEXT

                    ' Text and ntext columns are blobs and cannot take SetString. The result
                    ' is encoded as UTF-16 for ntext and with Encoding.Default, the system ANSI
                    ' code page, for text, and written as blob bytes.
                    Dim bytes() As Byte = If(_mCurrentColumn.DataType = Enums.DataTypeEnum.DT_NTEXT, Encoding.Unicode, Encoding.Default).GetBytes(Me._mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj.Replace(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), Me._mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue, _mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements, 0))

                    ' The old blob data is cleared first so the new bytes replace it instead of
                    ' being appended.
                    _mCurrentBuffer.ResetBlobData(Me.GetOutputBufferIndex)
                    _mCurrentBuffer.AddBlobData(Me.GetOutputBufferIndex, bytes)

                Case Else

                    _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, Me._mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj.Replace(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), _mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue, _mCurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements, 0))

            End Select

        Else

            ' Column-bound parameters are not supported here.
            Throw New Exception("Action_ReplaceSpecifiedCharactersOrWords: Reading parameter value from column not implemented.")

        End If

    End Sub

#End Region

#Region " Action Method Replace Invalid XML Characters "
    ''' <summary>
    ''' Deletes characters that XML cannot hold: unpaired high or low surrogates, control characters
    ''' other than tab, line feed and carriage return, the range 0x7F to 0x9F, the byte order mark,
    ''' and U+FFFE and U+FFFF. For example, "a" followed by U+0001 and then "b" becomes "ab".
    ''' </summary>
    Private Sub Action_ReplaceInvalidXmlCharacters()


        If _mCurrentBuffer(_mCurrentColIndex) Is Nothing Then
            Exit Sub
        End If

        Dim regex As Regex = New Regex("(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F\uFEFF\uFFFE\uFFFF]", RegexOptions.Compiled)

        _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _
           regex.Replace(_mCurrentBuffer.GetString(Me._mCurrentColIndex), String.Empty))

    End Sub

#End Region

#Region " Action Method Replace Non Printable Characters "
    ''' <summary>
    ''' Deletes every code point from 0 to 31 and from 127 to 255. Tabs, line breaks and accented
    ''' Latin-1 letters such as é are removed too, while characters above 255 are kept.
    ''' </summary>
    Private Sub Action_ReplaceNonPrintableCharacters()

        If _mCurrentBuffer(_mCurrentColIndex) Is Nothing Then
            Exit Sub
        End If

        Dim regex As Regex = New Regex("[\x00-\x1f]|[\x7f-\xff]", RegexOptions.Compiled)

        _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _
             regex.Replace(_mCurrentBuffer.GetString(Me._mCurrentColIndex), String.Empty))

    End Sub

#End Region

#Region " Action Method DateFormatChange "
    ''' <summary>
    ''' Picks one of three modes from the flags cached at PreExecute: string to string, string to
    ''' date, or date to string. When both sides are dates no branch matches and nothing is written.
    ''' Parsing uses ParseExact with the current culture, and a text that does not fit the format
    ''' throws to ApplyTransformationToRow.
    ''' </summary>
    Private Sub Action_DateFormatChange()

        If _mCurrentColumn.IsValueCached Then
            If Not Me._mCurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not _mCurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                ' An empty input string is copied through unchanged, not parsed.
                If Not String.IsNullOrEmpty(_mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex)) Then
                    _mCurrentBuffer(Me.GetOutputBufferIndex) = DateTime.ParseExact(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), _mCurrentColumn.Cache.DateFormatChange_FromFormat, Nothing).ToString(_mCurrentColumn.Cache.DateFormatChange_ToFormat)
                Else
                    _mCurrentBuffer(Me.GetOutputBufferIndex) = _mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex)
                End If


            ElseIf _mCurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not _mCurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                ' String to date: the parsed DateTime is stored directly in the output cell, and
                ' an empty string becomes NULL.
                If Not String.IsNullOrEmpty(_mCurrentBuffer.GetString(Me._mCurrentColumn.Cache.InputDataColumnIndex)) Then
                    _mCurrentBuffer(Me.GetOutputBufferIndex) = DateTime.ParseExact(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), _mCurrentColumn.Cache.DateFormatChange_FromFormat, Nothing)
                Else
                    _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
                End If


            ElseIf Not _mCurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso _
                _mCurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then

                ' Date to string: the date is formatted with the target pattern, and NULL stays
                ' NULL.
                If Not _mCurrentBuffer.IsNull(_mCurrentColumn.Cache.InputDataColumnIndex) Then
                    _mCurrentBuffer(Me.GetOutputBufferIndex) = _mCurrentBuffer.GetDateTime(_mCurrentColumn.Cache.InputDataColumnIndex).ToString(_mCurrentColumn.Cache.DateFormatChange_ToFormat)
                Else
                    _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
                End If


            End If


        Else
            Throw New Exception("Action_DateFormatChange: Reading parameter value from column not implemented.")
        End If

    End Sub

#End Region

#Region " Action Method AlphaNumericAction "

    ''' <summary>
    ''' Maps an action name to its enum value and returns the matching ASCII pattern through sRegX.
    ''' Only unaccented letters and the digits 0 to 9 count, so "[^A-Za-z]" also matches accented
    ''' letters. An unknown name throws while the cache is built in PreExecute.
    ''' </summary>
    Private Function ParseAlphaNumericAction(ByVal sAction As String, ByRef sRegX As String) As AlphaNumericActionEnum
        Select Case sAction
            Case AlphaNumericActionEnum.ReplaceAlpha.ToString
                ParseAlphaNumericAction = AlphaNumericActionEnum.ReplaceAlpha
                sRegX = "[a-zA-Z]"
            Case AlphaNumericActionEnum.ReplaceAlphaNumeric.ToString
                ParseAlphaNumericAction = AlphaNumericActionEnum.ReplaceAlphaNumeric
                sRegX = "[a-zA-Z0-9]"
            Case AlphaNumericActionEnum.ReplaceNumeric.ToString
                ParseAlphaNumericAction = AlphaNumericActionEnum.ReplaceNumeric
                sRegX = "[0-9]"
            Case AlphaNumericActionEnum.ReplaceNonAlpha.ToString
                ParseAlphaNumericAction = AlphaNumericActionEnum.ReplaceNonAlpha
                sRegX = "[^A-Za-z]"
            Case AlphaNumericActionEnum.ReplaceNonAlphaNumeric.ToString
                ParseAlphaNumericAction = AlphaNumericActionEnum.ReplaceNonAlphaNumeric
                sRegX = "[^A-Za-z0-9]"
            Case AlphaNumericActionEnum.ReplaceNonNumeric.ToString
                ParseAlphaNumericAction = AlphaNumericActionEnum.ReplaceNonNumeric
                sRegX = "[^0-9]"
            Case Else
                Throw New Exception("[" & sAction & "] Action not implemented")
        End Select
    End Function

    ''' <summary>
    ''' NULL input gives NULL output. Otherwise every match of the cached pattern is replaced. For
    ''' example, ReplaceNonNumeric with an empty replacement turns "A1-2" into "12".
    ''' </summary>
    Private Sub Action_AlphaNumericAction()

        If Not _mCurrentBuffer.IsNull(_mCurrentColumn.Cache.InputDataColumnIndex) Then

            If _mCurrentColumn.IsValueCached Then
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _
                    _mCurrentColumn.Cache.AlphaNumericAction_RegX_Obj.Replace(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), _mCurrentColumn.Cache.AlphaNumericAction_ReplacementValue))
            Else
                Throw New Exception("Action_AlphaNumericAction: Reading parameter value from column not implemented.")
            End If

        Else
            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
        End If


    End Sub

#End Region

#Region " Action Method RegXReplace "

    ''' <summary>
    ''' Same NULL handling as above. The cached maximum is passed as the count, where -1 means
    ''' replace every match.
    ''' </summary>
    Private Sub Action_RegXReplace()

        If Not _mCurrentBuffer.IsNull(_mCurrentColumn.Cache.InputDataColumnIndex) Then

            If _mCurrentColumn.IsValueCached Then

                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _
                        _mCurrentColumn.Cache.RegXReplace_RegX_Obj.Replace(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), _
                          _mCurrentColumn.Cache.RegXReplace_ReplacementValue, _mCurrentColumn.Cache.RegXReplace_MaximumReplacements, 0))

            Else
                Throw New Exception("Action_RegXReplace: Reading parameter value from column not implemented.")
            End If

        Else
            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
        End If


    End Sub

#End Region

#Region " Action Method Regular Expression Extract "


    Private Sub Action_RegXExtract()

        If Not _mCurrentBuffer.IsNull(_mCurrentColumn.Cache.InputDataColumnIndex) Then

            If _mCurrentColumn.IsValueCached Then

                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _
             ExtractRegXData(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.InputDataColumnIndex), _
                             _mCurrentColumn.Cache.RegXExtract_RegX_Obj, _
                             _mCurrentColumn.Cache.RegXExtract_Extract_Placeholder, _
                             _mCurrentColumn.Cache.RegXExtract_Separator, _
                             _mCurrentColumn.Cache.RegXExtract_MaximumMatch, _
                             _mCurrentColumn.Cache.RegXExtract_NoMatchValue))

            Else
                Throw New Exception("Action_RegXExtract: Reading parameter value from column not implemented.")
            End If

        Else
            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
        End If


    End Sub

    ''' <summary>
    ''' A maxmatch of -1 or above 1 collects matches joined by sap, up to maxmatch; 0 or 1 takes
    ''' only the first match. With pattern "\d+", input "a12b3c45" and separator ",": maxmatch 2
    ''' gives "12,3", -1 gives "12,3,45", and 0 or 1 gives "12". A non-empty placeholder such as
    ''' "$1" is expanded by Match.Result instead of using the whole match.
    ''' </summary>
    Private Function ExtractRegXData(ByVal input As String, _
                                       ByVal re As Regex, _
                                       ByVal extractPlaceholder As String, _
                                       ByVal sap As String, _
                                       ByVal maxmatch As Int32, _
                                       ByVal NonMatchValue As String) As String

        Dim cnt As Int32 = 0
        Dim output As String = String.Empty
        Dim maxMatchNotSpecified As Boolean = (maxmatch = -1)
        Dim extractPlaceholderIsEmpty As Boolean = String.IsNullOrEmpty(extractPlaceholder)

        'Check if we just want the first match
        If maxMatchNotSpecified OrElse maxmatch > 1 Then

            Dim mc As MatchCollection = re.Matches(input)
            Dim m As Match


            For Each m In mc

                If cnt = 0 Then

                    If extractPlaceholderIsEmpty Then
                        output = m.Value
                    Else
                        output = m.Result(extractPlaceholder)
                    End If

                Else

                    If extractPlaceholderIsEmpty Then
                        output = output & sap & m.Value
                    Else
                        output = output & sap & m.Result(extractPlaceholder)
                    End If
                End If

                cnt = cnt + 1

                ' Stops as soon as the requested number of matches has been joined.
                If Not maxMatchNotSpecified AndAlso cnt >= maxmatch Then
                    Exit For
                End If

            Next

            ' With no matches at all, the caller's no-match value is returned instead of an empty
            ' string.
            If cnt > 0 Then
                ExtractRegXData = output
            Else
                ExtractRegXData = NonMatchValue
            End If

        Else

            Dim m As Match = re.Match(input)

            If m.Success Then
                ExtractRegXData = If(extractPlaceholderIsEmpty, m.Value, m.Result(extractPlaceholder))
            Else
                ExtractRegXData = NonMatchValue
            End If

        End If

    End Function

#End Region

#Region " Action Method TrimEx "

    ''' <summary>
    ''' String.Trim removes Unicode whitespace from both ends. NULL stays NULL, and no parameters
    ''' are involved.
    ''' </summary>
    Private Sub Action_TrimEx()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).Trim)

        Else

            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)

        End If

    End Sub

    Private Sub Action_TrimEx_Start()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).TrimStart)

        Else

            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)

        End If

    End Sub

    Private Sub Action_TrimEx_End()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).TrimEnd)

        Else

            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)

        End If

    End Sub

#End Region

#Region " Action Method TrimCharacters "
    ''' <summary>
    ''' The cached array lists the characters to strip from both ends. A column-bound parameter is
    ''' read from this row, and Convert.ToChar accepts only a string of exactly one character.
    ''' </summary>
    Private Sub Action_TrimCharacters()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            If Me._mCurrentColumn.IsValueCached Then

                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).Trim(_mCurrentColumn.Cache.TrimAny_Chars))

            Else

                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).Trim(Convert.ToChar(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.TrimAny_P1.BufferColumnIndex))))

            End If

        Else

            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)

        End If

    End Sub

#End Region

#Region " Action Method Trim Characters From Start and End"
    ''' <summary>
    ''' Same as Action_TrimCharacters but strips only leading characters.
    ''' </summary>
    Private Sub Action_TrimCharacters_FromStart()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            If Me._mCurrentColumn.IsValueCached Then
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).TrimStart(_mCurrentColumn.Cache.TrimAnyStart_Chars))
            Else
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).TrimStart(Convert.ToChar(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.TrimAnyStart_P1.BufferColumnIndex))))
            End If

        Else
            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
        End If

    End Sub

    ''' <summary>
    ''' Same as Action_TrimCharacters but strips only trailing characters.
    ''' </summary>
    Private Sub Action_TrimCharacters_FromEnd()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            If Me._mCurrentColumn.IsValueCached Then
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).TrimEnd(_mCurrentColumn.Cache.TrimAnyEnd_Chars))
            Else
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, _mCurrentBuffer.GetString(Me._mCurrentColIndex).TrimEnd(Convert.ToChar(_mCurrentBuffer.GetString(_mCurrentColumn.Cache.TrimAnyEnd_P1.BufferColumnIndex))))
            End If

        Else
            _mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)
        End If


    End Sub

#End Region

#Region " Action Method ProperCase "

    ''' <summary>
    ''' The "SimpleProperCase" style uses StrConv, which capitalises the first letter of each word
    ''' and lowercases the rest, so "jOHN smith" becomes "John Smith". Other styles run the casing
    ''' object cached for the column, which is reused for every row through its Text_In, Convert and
    ''' Text_Out members.
    ''' </summary>
    Private Sub Action_ProperCase()

        If Not _mCurrentBuffer.IsNull(Me._mCurrentColIndex) Then

            If _mCurrentColumn.Cache.ProperCase_UseSimpleProperCase Then
                _mCurrentBuffer.SetString(Me.GetOutputBufferIndex, StrConv(_mCurrentBuffer.GetString(Me._mCurrentColIndex), vbProperCase))
            Else
                Dim strOriginal As String = _mCurrentBuffer.GetString(Me._mCurrentColIndex)

                '' Cache Info has already been cached
                Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Text_In = strOriginal

                '' Properly case 
                Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Convert()

                ' Any non-empty return code throws. The Case list only chooses a clearer message,
                ' and codes not listed fall through to the generic exception below.
                If Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code <> "" Then

                    Select Case Me._mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code

                        Case "R35" : Throw New Exception("Reference File Not Found")
                        Case "T00" : Throw New Exception("Case Table Limit: 16,384")
                        Case "L00" : Throw New Exception("Evaluation Period Expired")
                        Case "L01" : Throw New Exception("Static Key Validation Failed")
                        ' This range compares strings, so codes from "L50" through "L69" in string
                        ' order take this message.
                        Case "L50" To "L69"
                            Throw New Exception("NetCase.Return_Code: " & _
                                _mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code & vbCrLf & _
                                "License Validation Failed")

                    End Select

                    Throw New Exception("NetCase.Return_Code: " & _
                        _mCurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code)

                End If

                ' The library output is URL-decoded before it is written to the buffer.
                Dim strProper As String = _
                    System.Web.HttpUtility.UrlDecode(_mCurrentColumn.Cache.ProperCase_NetCase_Obj.Text_Out)

                ' Set proper case value back on the buffer
                Me._mCurrentBuffer.SetString(GetOutputBufferIndex(), strProper)

            End If

        Else

            '' Set output as Null
            Me._mCurrentBuffer.SetNull(Me.GetOutputBufferIndex)

        End If

    End Sub

#End Region

#Region " CacheParameterInfo "

    ''' <summary>
    ''' Builds the per-column cache that the actions read: resolved literal and variable values,
    ''' compiled regexes, formats and flags. It also keeps each raw parameter so a column-bound one
    ''' can be read per row. IsValueCached on the column is True only when none of the action's
    ''' parameters is bound to a column.
    ''' </summary>
    Private Sub CacheParameterInfo(ByVal col As DataCleansingInputColumn)

        col.Cache = New TransformationCache()

        Dim inputDataPara As DataCleansingActionParameter = Nothing
        Dim para1 As DataCleansingActionParameter = Nothing
        Dim para2 As DataCleansingActionParameter = Nothing
        Dim para3 As DataCleansingActionParameter = Nothing
        Dim para4 As DataCleansingActionParameter = Nothing
        Dim para5 As DataCleansingActionParameter = Nothing
        Dim para6 As DataCleansingActionParameter = Nothing
        Dim para7 As DataCleansingActionParameter = Nothing
        Dim value1, value2, value3, value4, value5, value6, value7 As Object
        Dim paraOffset As Integer = 0

        If Not col.ActionParameters Is Nothing Then

            ' A leading InputData parameter is set aside and shifts numbering by one. For example,
            ' [InputData, FromFormat, ToFormat] gives para1 = FromFormat and para2 = ToFormat.
            ' Slots past the end of the list stay Nothing.
            If col.ActionParameters.Count > 0 AndAlso col.ActionParameters(0).Name = COL_InputData Then
                inputDataPara = col.ActionParameters(0)
                paraOffset = 1
            End If

            If col.ActionParameters.Count >= paraOffset + 1 Then
                para1 = col.ActionParameters(paraOffset)
                SetParaCachingFlag(para1)
            End If

            If col.ActionParameters.Count >= paraOffset + 2 Then
                para2 = col.ActionParameters(paraOffset + 1)
                SetParaCachingFlag(para2)
            End If

            If col.ActionParameters.Count >= paraOffset + 3 Then
                para3 = col.ActionParameters(paraOffset + 2)
                SetParaCachingFlag(para3)
            End If

            If col.ActionParameters.Count >= paraOffset + 4 Then
                para4 = col.ActionParameters(paraOffset + 3)
                SetParaCachingFlag(para4)
            End If

            If col.ActionParameters.Count >= paraOffset + 5 Then
                para5 = col.ActionParameters(paraOffset + 4)
                SetParaCachingFlag(para5)
            End If

            If col.ActionParameters.Count >= paraOffset + 6 Then
                para6 = col.ActionParameters(paraOffset + 5)
                SetParaCachingFlag(para6)
            End If

            If col.ActionParameters.Count >= paraOffset + 7 Then
                para7 = col.ActionParameters(paraOffset + 6)
                SetParaCachingFlag(para7)
            End If

        End If

        ' Without an InputData binding, or when it cannot be resolved (-1), actions read from the
        ' column being cleansed.
        If Not inputDataPara Is Nothing Then
            col.Cache.InputDataColumnIndex = GetInputDataColumnBufferIndex(inputDataPara)
            If col.Cache.InputDataColumnIndex = -1 Then
                col.Cache.InputDataColumnIndex = col.BufferColumnIndex
            End If
        Else
            col.Cache.InputDataColumnIndex = col.BufferColumnIndex
        End If

        Select Case col.Action

            Case Enums.DataCleansingActionEnum.ProperCase

                ' GetValue dereferences its argument, so this action needs all seven parameters to
                ' be present. A column-bound one yields Nothing and leaves the matching option
                ' unset.
                value1 = GetValue(para1)
                value2 = GetValue(para2)
                value3 = GetValue(para3)
                value4 = GetValue(para4)
                value5 = GetValue(para5)
                value6 = GetValue(para6)
                value7 = GetValue(para7)

                Dim netCaseObj As NetCase.NetCase = New NetCase.NetCase()
                netCaseObj.Static_Key_Name = "<NETCASE_STATIC_KEY_NAME>"
                netCaseObj.Static_Key = "<NETCASE_STATIC_KEY>"
                ' Registry.GetValue returns Nothing when the key is missing and the default when
                ' the value is missing, so the path falls back to "NetCase.ref" in both cases.
                netCaseObj.Reference_File_Path = If(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\GarbeNix\Task Factory", "ProperCaseRefFile", "NetCase.ref"), "NetCase.ref").ToString()

                If Not value1 Is Nothing Then
                    netCaseObj.Text_Style = value1.ToString()
                End If

                If Not value2 Is Nothing Then
                    ' A single parameter switches all four Irish surname options together.
                    netCaseObj.Convert_Irish_Surnames = Convert.ToBoolean(value2)
                    netCaseObj.Convert_Irish_Surnames2 = Convert.ToBoolean(value2)
                    netCaseObj.Convert_Irish_Surnames3 = Convert.ToBoolean(value2)
                    netCaseObj.Convert_Irish_Surnames4 = Convert.ToBoolean(value2)
                End If

                If Not value3 Is Nothing Then
                    netCaseObj.Typographic_Apostrophe = Convert.ToBoolean(value3)
                End If

                If Not value4 Is Nothing Then
                    netCaseObj.Correct_Common_Misspell = Convert.ToBoolean(value4)
                End If

                If Not value5 Is Nothing Then
                    netCaseObj.Alphanumeric_Upper = Convert.ToBoolean(value5)
                End If

                If Not value6 Is Nothing Then
                    netCaseObj.No_Vowels_Upper = Convert.ToBoolean(value6)
                End If

                If Not value7 Is Nothing Then
                    netCaseObj.Ignore_Mixed_Case = Convert.ToBoolean(value7)
                End If

                col.Cache.ProperCase_NetCase_Obj = netCaseObj

                ' Checked on the raw parameter value, so this choice is made even when para1 is
                ' bound to a variable.
                If para1.Value.ToString() = "SimpleProperCase" Then
                    col.Cache.ProperCase_UseSimpleProperCase = True
                Else
                    col.Cache.ProperCase_UseSimpleProperCase = False
                End If

                col.Cache.ProperCase_P1_Style = para1
                col.Cache.ProperCase_P2_Convert_Irish_Surnames = para2
                col.Cache.ProperCase_P3_Typographic_Apostrophe = para3
                col.Cache.ProperCase_P4_Correct_Common_Misspell = para4
                col.Cache.ProperCase_P5_Alphanumeric_Upper = para5
                col.Cache.ProperCase_P6_No_Vowels_Upper = para6
                col.Cache.ProperCase_P7_Ignore_Mixed_Case = para7

                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached AndAlso para3.IsValueCached AndAlso para4.IsValueCached AndAlso para5.IsValueCached AndAlso para6.IsValueCached AndAlso para7.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertBlankToNULL

                ' Per-action pattern: a resolved value goes into the cache, the raw parameter is
                ' kept for per-row reads, and IsValueCached decides which path the action takes.
                value1 = GetValue(para1)

                If Not value1 Is Nothing Then
                    col.Cache.ConvertBlankToNULL_DoCheckAfterTrim = Convert.ToBoolean(value1)
                End If

                col.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim = para1
                col.IsValueCached = para1.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertBlankToUserDefinedValue

                value1 = GetValue(para1)
                value2 = GetValue(para2)

                If Not value1 Is Nothing Then
                    col.Cache.ConvertBlankToUDV_DoCheckAfterTrim = Convert.ToBoolean(value1)
                End If

                If Not value2 Is Nothing Then
                    col.Cache.ConvertBlankToUDV_ToValue = value2
                End If

                col.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim = para1
                col.Cache.ConvertBlankToUDV_P2_ToValue = para2
                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertNULLToUserDefinedValue

                value1 = GetValue(para1)

                If Not value1 Is Nothing Then
                    col.Cache.ConvertNULLToUDV_ToValue = value1
                End If

                col.Cache.ConvertNULLToUDV_P1_ToValue = para1
                col.IsValueCached = para1.IsValueCached

            Case Enums.DataCleansingActionEnum.DateFormatChange

                value1 = GetValue(para1)
                value2 = GetValue(para2)

                If Not value1 Is Nothing Then
                    col.Cache.DateFormatChange_FromFormat = value1.ToString()
                End If

                If Not value2 Is Nothing Then
                    col.Cache.DateFormatChange_ToFormat = value2.ToString()
                End If

                col.Cache.DateFormatChange_P1_FromFormat = para1
                col.Cache.DateFormatChange_P2_ToFormat = para2

                ' Compared in upper case, so "{{dt_dbtimestamp}}" also marks that side as a date.
                If col.Cache.DateFormatChange_P1_FromFormat.Value.ToString().ToUpper() = "{{DT_DBTIMESTAMP}}" Then
                    col.Cache.DateFormatChange_IsInput_DateTime = True
                End If

                If col.Cache.DateFormatChange_P2_ToFormat.Value.ToString().ToUpper() = "{{DT_DBTIMESTAMP}}" Then
                    col.Cache.DateFormatChange_IsOutput_DateTime = True
                End If

                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached

            Case Enums.DataCleansingActionEnum.AlphaNumericAction

                value1 = GetValue(para1)
                value2 = GetValue(para2)

                Dim regXPattern As String = ""
                ' value1 is dereferenced directly, so the action name must be a literal or a
                ' variable, not a column binding.
                col.Cache.AlphaNumericAction_Action = ParseAlphaNumericAction(value1.ToString(), regXPattern)
                col.Cache.AlphaNumericAction_RegX_Obj = New Regex(regXPattern, RegexOptions.Compiled)
                col.Cache.AlphaNumericAction_RegX_Pattern = regXPattern

                If Not value2 Is Nothing Then
                    col.Cache.AlphaNumericAction_ReplacementValue = value2.ToString()
                End If

                col.Cache.AlphaNumericAction_P1_Action = para1
                col.Cache.AlphaNumericAction_P2_ReplacementValue = para2
                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached

            Case Enums.DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords

                value1 = GetValue(para1)
                value2 = GetValue(para2)
                value3 = GetValue(para3)
                value4 = GetValue(para4)
                value5 = GetValue(para5)

                If Not value3 Is Nothing Then
                    ' Escape sequences in the replacement become real characters; for example,
                    ' "\n" becomes a line feed.
                    col.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue = New String(GetCharArrayForTrim(value3.ToString()))
                End If

                If Not value1 Is Nothing AndAlso Not value2 Is Nothing Then
                    ' Search characters and "|"-separated search words are merged into one pattern
                    ' by BuildSearchReplaceRegularExpression.
                    col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern = BuildSearchReplaceRegularExpression(value1.ToString(), value2.ToString(), "|"c)
                End If

                If Not value4 Is Nothing Then
                    ' The regex is compiled only once the ignore-case parameter resolves, and gets
                    ' IgnoreCase when that parameter is True.
                    If Convert.ToBoolean(value4) Then
                        col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New Regex(col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    Else
                        col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New Regex(col.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, RegexOptions.Compiled)
                    End If
                End If

                If Not value5 Is Nothing Then
                    col.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = Convert.ToInt32(value5)
                Else
                    ' -1 tells Regex.Replace to replace every match.
                    col.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = -1
                End If

                col.Cache.ReplaceSpecifiedCharactersOrWords_P1_SearchChars = para1
                col.Cache.ReplaceSpecifiedCharactersOrWords_P2_SearchWords = para2
                col.Cache.ReplaceSpecifiedCharactersOrWords_P3_ReplacementValue = para3
                col.Cache.ReplaceSpecifiedCharactersOrWords_P4_IgnoreCase = para4
                col.Cache.ReplaceSpecifiedCharactersOrWords_P5_MaximumReplacements = para5
                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached AndAlso para3.IsValueCached AndAlso para4.IsValueCached AndAlso para5.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimCharacters

                value1 = GetValue(para1)

                If Not value1 Is Nothing Then
                    ' The value must convert to a single character, which is then passed through
                    ' escape replacement into a one-element array.
                    col.Cache.TrimAny_Chars = GetCharArrayForTrim(CStr(Convert.ToChar(value1)))
                End If

                col.Cache.TrimAny_P1 = para1
                col.IsValueCached = para1.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimCharactersFromStart

                value1 = GetValue(para1)

                If Not value1 Is Nothing Then
                    col.Cache.TrimAnyStart_Chars = GetCharArrayForTrim(CStr(Convert.ToChar(value1)))
                End If

                col.Cache.TrimAnyStart_P1 = para1
                col.IsValueCached = para1.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimCharactersFromEnd

                value1 = GetValue(para1)

                If Not value1 Is Nothing Then
                    col.Cache.TrimAnyEnd_Chars = GetCharArrayForTrim(CStr(Convert.ToChar(value1)))
                End If

                col.Cache.TrimAnyEnd_P1 = para1
                col.IsValueCached = para1.IsValueCached

            Case Enums.DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue

                value1 = GetValue(para1)
                value2 = GetValue(para2)

                If Not value1 Is Nothing Then
                    col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = value1.ToString()
                Else
                    col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty
                End If

                If Not value2 Is Nothing Then
                    col.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = value2

                    ' {GETDATE()} is resolved once here. With no format it becomes Today in the
                    ' current culture's default text, so the time is midnight; with a format it
                    ' becomes Now in that format.
                    If value2.ToString().ToUpper() = PH_GETDATE.ToUpper() Then
                        If col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                            col.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Today.ToString()
                        Else
                            col.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Now.ToString(col.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat)
                        End If
                    End If
                End If

                col.Cache.ConvertBadDateTimeToSpecifiedValue_P1_DateFormat = para1
                col.Cache.ConvertBadDateTimeToSpecifiedValue_P2_ReplaceBadDateWith = para2
                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached

            Case Enums.DataCleansingActionEnum.RegXReplace

                value1 = GetValue(para1)
                value2 = GetValue(para2)
                value3 = GetValue(para3)
                value4 = GetValue(para4)

                If Not value1 Is Nothing Then
                    col.Cache.RegXReplace_RegX_Pattern = value1.ToString()
                End If

                If Not value2 Is Nothing Then
                    ' Escape sequences such as "\t" in the replacement are turned into real
                    ' characters before use.
                    col.Cache.RegXReplace_ReplacementValue = ReplaceEscapeSequence(value2.ToString())
                End If

                If Not value3 Is Nothing Then
                    If Convert.ToBoolean(value3) Then
                        col.Cache.RegXReplace_RegX_Obj = New Regex(col.Cache.RegXReplace_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    Else
                        col.Cache.RegXReplace_RegX_Obj = New Regex(col.Cache.RegXReplace_RegX_Pattern, RegexOptions.Compiled)
                    End If
                End If

                If Not value4 Is Nothing Then
                    col.Cache.RegXReplace_MaximumReplacements = Convert.ToInt32(value4)
                Else
                    col.Cache.RegXReplace_MaximumReplacements = -1
                End If

                col.Cache.RegXReplace_P1_RegX_Pattern = para1
                col.Cache.RegXReplace_P2_ReplacementValue = para2
                col.Cache.RegXReplace_P3_IgnoreCase = para3
                col.Cache.RegXReplace_P4_MaximumReplacements = para4
                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached AndAlso para3.IsValueCached AndAlso para4.IsValueCached

            Case Enums.DataCleansingActionEnum.RegXExtract

                value1 = GetValue(para1)
                value2 = GetValue(para2)
                value3 = GetValue(para3)
                value4 = GetValue(para4)
                value5 = GetValue(para5)
                value6 = GetValue(para6)

                If Not value1 Is Nothing Then
                    col.Cache.RegXExtract_RegX_Pattern = value1.ToString()
                End If

                If Not value2 Is Nothing Then
                    col.Cache.RegXExtract_Extract_Placeholder = value2.ToString()
                End If

                If Not value3 Is Nothing Then
                    If Convert.ToBoolean(value3) Then
                        col.Cache.RegXExtract_RegX_Obj = New Regex(col.Cache.RegXExtract_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    Else
                        col.Cache.RegXExtract_RegX_Obj = New Regex(col.Cache.RegXExtract_RegX_Pattern, RegexOptions.Compiled)
                    End If
                End If

                If Not value4 Is Nothing Then
                    col.Cache.RegXExtract_NoMatchValue = value4.ToString()
                Else
                    col.Cache.RegXExtract_NoMatchValue = ""
                End If

                ' value5 is dereferenced directly, so the separator must resolve to a value.
                ' Convert.ToInt32 of Nothing gives 0, which makes ExtractRegXData take only the
                ' first match.
                col.Cache.RegXExtract_Separator = ReplaceEscapeSequence(value5.ToString())
                col.Cache.RegXExtract_MaximumMatch = Convert.ToInt32(value6)

                col.Cache.RegXExtract_P1_RegX_Pattern = para1
                col.Cache.RegXExtract_P2_Extract_Placeholder = para2
                col.Cache.RegXExtract_P3_IgnoreCase = para3
                col.Cache.RegXExtract_P4_NoMatchValue = para4
                col.Cache.RegXExtract_P5_Separator = para5
                col.Cache.RegXExtract_P6_MaximumMatch = para6
                col.IsValueCached = para1.IsValueCached AndAlso para2.IsValueCached AndAlso para3.IsValueCached AndAlso para4.IsValueCached AndAlso para5.IsValueCached AndAlso para6.IsValueCached

            Case Enums.DataCleansingActionEnum.TrimEx

                '' No parameters to cache

        End Select

    End Sub

#End Region

#Region " RegEx related functions "

    ''' <summary>
    ''' Builds a character class from hex escapes of each character after escape replacement, except
    ''' CR, LF and tab, which get "\r", "\n" and "\t". For example, "a," becomes "[\x61\x2C]".
    ''' </summary>
    Private Function GetSearchReplaceRegX(ByVal sSearchChars As String) As String

        Dim sRegX As String = ""

        sSearchChars = New String(GetCharArrayForTrim(sSearchChars))
        For Each c As Char In sSearchChars.ToCharArray
            If c = vbCr Then
                sRegX &= "\r"
            ElseIf c = vbLf Then
                sRegX &= "\n"
            ElseIf c = vbTab Then
                sRegX &= "\t"
            Else
                sRegX &= "\x" & Asc(c).ToString("X")
            End If
        Next

        Return "[" & sRegX & "]"

    End Function

    ' This function constructs the regular expression pattern used by the
    ' ReplaceSpecifiedCharactersOrWords action. It builds a character class
    ' from the search characters and an alternation from the search words.
    ' Can also handle search words only. 
    Private Function BuildSearchReplaceRegularExpression(ByVal searchCharacters As String, ByVal searchWords As String, ByVal WordSeperator As Char) As String

        Dim searchersChars As String = ""
        Dim searchWordOrPhrases As String = ""

        Dim searchPattern As String = ""
        Dim innerSearchCharsExpr As String = ""

        ' Characters that have a regex meaning inside or outside a class. They are escaped with a
        ' backslash; all other characters are written as hex escapes.
        Dim s As String = "()\.*$^{}[]|+?"

        ' Process the list of searchChars.
        If Not String.IsNullOrEmpty(searchCharacters) Then

            ' Set up the regex for the search characters.
            For Each c As Char In searchCharacters.ToCharArray()

                Select Case Convert.ToInt32(c)

                    Case Is > 255
                        ' Encode the character as a Unicode
                        ' escape sequence.
                        searchersChars = searchersChars & "\u" & _
                            Convert.ToInt32(c).ToString("X4")

                    Case 13
                        ' Encode the carriage return as "\r".
                        searchersChars = searchersChars & "\r"

                    Case 10
                        ' Encode the linefeed as "\n".
                        searchersChars = searchersChars & "\n"

                    Case 9
                        ' Encode the tab as "\t".
                        searchersChars = searchersChars & "\t"

                    Case Else
                        If s.Contains(c) Then
                            'escape character using \
                            searchersChars = searchersChars & "\" & c
                        Else
                            ' For all other characters, 
                            ' encode as hexadecimal.
                            searchersChars = searchersChars & _
                                 "\x" & Asc(c).ToString("X")
                        End If

                End Select

            Next

            ' Search characters are chosen from one bracketed class. For example, "-." becomes
            ' "([\x2D\.])".
            innerSearchCharsExpr = "([" & searchersChars & "])"

        End If

        searchWordOrPhrases = ""

        If Not String.IsNullOrEmpty(searchWords) Then

            ' Empty entries, such as the one between two separators in "a||b", are skipped. Words
            ' are inserted as written, so regex metacharacters inside a word keep their regex
            ' meaning.
            For Each Word As String In searchWords.Split(WordSeperator)
                If Not String.IsNullOrEmpty(Word) Then

                    If searchWordOrPhrases.Length > 0 Then
                        searchWordOrPhrases = searchWordOrPhrases & "|"
                    End If

                    ' A word made of one repeated character becomes a counted repeat. For example,
                    ' "zz" becomes "(z{2})". With search characters "-.", the words "abc|zz" give
                    ' "(abc)|(z{2})|([\x2D\.])".
                    If Word.Replace(Microsoft.VisualBasic.Left(Word, 1), "") = String.Empty Then 'Only one unique character exists in word. wrap in {x}
                        searchWordOrPhrases = searchWordOrPhrases & "(" & Microsoft.VisualBasic.Left(Word, 1) & "{" & Word.Length & "})"
                    Else 'just wrap in ()
                        searchWordOrPhrases = searchWordOrPhrases & "(" & Word & ")"
                    End If

                End If
            Next

        End If

        If searchWordOrPhrases.Length > 0 Then

            If innerSearchCharsExpr.Length > 0 Then
                ' Search for char OR word. Place the words
                ' to search for first in the alternation.
                ' This sets priority for a match.

                searchPattern = searchWordOrPhrases & "|" & innerSearchCharsExpr

            Else
                ' Search for only words
                searchPattern = searchWordOrPhrases

            End If

        Else
            ' Search for chars only
            searchPattern = innerSearchCharsExpr

        End If

        ' Return the regex search pattern.
        Return searchPattern

    End Function


#End Region

#Region " Helper Pattern Matching Methods "

    ''' <summary>
    ''' This helper method sets the IsValueCached Flag in the
    ''' passed object based on information available during PreExecute Stage.
    ''' It is called from CacheParameterInfo during PreExecute stage
    ''' </summary>
    ''' <param name="p">An Instance of DataCleansingActionParameter which
    ''' contains information about the Parameter.</param>
    Private Sub SetParaCachingFlag(ByVal p As DataCleansingActionParameter)

        If p Is Nothing Then Exit Sub

        ' Only a column binding needs a per-row read. A variable is treated as cached because
        ' GetValue reads it once during PreExecute, so later changes to the variable are not seen
        ' during execution.
        If p.BindingType = Enums.ParameterTypeEnum.Column Then
            p.IsValueCached = False
        Else
            p.IsValueCached = True
        End If

    End Sub

    ''' <summary>
    ''' Used for trim and replacement values so escape sequences become real characters before
    ''' conversion to an array.
    ''' </summary>
    Private Function GetCharArrayForTrim(ByVal s As String) As Char()

        s = ReplaceEscapeSequence(s)

        Return s.ToCharArray

    End Function

    Public Function ReplaceEscapeSequence(ByVal s As String) As String

        ' Replacements run in sequence, so "\\t" becomes a backslash followed by a tab, because
        ' "\t" is replaced before "\\". "\0" becomes a NUL character and "\v" a vertical tab.
        Return s.Replace("\t", vbTab).Replace("\n", vbLf).Replace("\r", vbCr).Replace("\'", "'").Replace("\\", "\").Replace("\""", Chr(34)).Replace("\0", Chr(0)).Replace("\v", vbVerticalTab)

    End Function

    ''' <summary>
    ''' Only the whole string "{NULL}" becomes Nothing. Every "{SPACE}" inside other text becomes a
    ''' space, so "a{SPACE}b" becomes "a b". Matching is case-sensitive, and Nothing is returned as
    ''' it came in.
    ''' </summary>
    Public Function ReplaceKnownPlaceHolders(ByVal s As String) As String
        If Not (s Is Nothing) Then
            If s = PH_NULL Then
                Return Nothing
            Else
                Return s.Replace(PH_SPACE, " ")
            End If
        Else
            Return s
        End If
    End Function

#End Region

#Region " Private function GetValue "

    ''' <summary>
    ''' Parameter can be a value/enum/column/variable. This method returns
    ''' the literal value or the current value of a variable right away. For a
    ''' parameter bound to a column the buffer column index is assigned and
    ''' Nothing is returned.
    ''' </summary>
    Private Function GetValue(ByVal para As DataCleansingActionParameter) As Object

        Select Case para.BindingType

            Case Enums.ParameterTypeEnum.Column

                SetColumnBufferIndex(para) '' We will be reading value from BufferIndex

                Return Nothing '' Nothing

            Case Enums.ParameterTypeEnum.Variable

                ' The variable's value is taken at this moment and stored in the cache; it is not
                ' read again per row.
                Return GetVariableValue(para.Value.ToString) '' Get current value from variable

            Case Else

                ' Literal and enum parameters return their stored value unchanged.
                Return para.Value            '' Type conversion happens as part of Parameter Obj

        End Select

    End Function

#End Region

#Region " Private function GetInputDataColumnBufferIndex "
    ''' <summary>
    ''' Returns the buffer index of the column whose lineage ID the parameter holds. It returns -1
    ''' both when the parameter is unbound and when no input column has that lineage ID.
    ''' </summary>
    Private Function GetInputDataColumnBufferIndex(ByVal para As DataCleansingActionParameter) As Integer

        Dim buffer As Integer = Me.ComponentMetaData.InputCollection.Item(0).Buffer
        Dim LineageID As Integer = para.GetColID

        If LineageID = -1 Then
            Return LineageID
        End If

        For Each col As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection.Item(0).InputColumnCollection

            If col.LineageID = LineageID Then

                Return Me.BufferManager.FindColumnByLineageID(buffer, col.LineageID)

            End If

        Next

        Return -1

    End Function

#End Region

#Region " Private Sub SetColumnBufferIndex "

    ''' <summary>
    ''' Stores the buffer index on the parameter for per-row reads. If no input column has the
    ''' parameter's lineage ID, BufferColumnIndex is left as it was.
    ''' </summary>
    Private Sub SetColumnBufferIndex(ByVal para As DataCleansingActionParameter)

        Dim buffer As Integer = Me.ComponentMetaData.InputCollection.Item(0).Buffer
        Dim LineageID As Integer = para.GetColID

        For Each col As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection.Item(0).InputColumnCollection

            If col.LineageID = LineageID Then

                para.BufferColumnIndex = Me.BufferManager.FindColumnByLineageID(buffer, col.LineageID)
                Exit For

            End If

        Next

    End Sub

#End Region

#Region " Private GetVariableValue "

    ''' <summary>
    ''' Reads a package variable under a read lock and releases the lock right after the read. A
    ''' missing variable, or a lock that returns no collection, raises an exception naming the
    ''' variable.
    ''' </summary>
    Private Function GetVariableValue(ByVal variableName As String) As Object

        If Me.VariableDispenser.Contains(variableName) Then
            Dim vars As IDTSVariables100 = Nothing
            Me.VariableDispenser.LockOneForRead(variableName, vars)
            If Not (vars Is Nothing) Then
                Dim val As Object = vars.Item(variableName).Value
                vars.Unlock()
                Return val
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
