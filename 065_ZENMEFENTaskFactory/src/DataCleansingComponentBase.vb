Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Text.RegularExpressions
Imports System.Web
Imports Microsoft.Win32
Imports ZENMEFEN.TaskFactory.DataCleansingTransform
Imports Enums

''' <summary>
''' Base pipeline component that applies one cleansing action to each selected input column, row by
''' row. Results go either back into the input column or into a paired "_output" column. Failing
''' rows follow the input's error disposition, with output 1 as the error output carrying an
''' ErrorDescription column.
''' </summary>
Public Class DataCleansingComponentBase
    Inherits BasePipelineComponent
#Region "Member Variables"
    Private m_bDebugMode As Boolean
    Private m_listInputColumns As List(Of DataCleansingInputColumn)
    Private m_output1 As IDTSOutput100
    Private m_input1 As IDTSInput100
    Private m_outputError As IDTSOutput100
    Private m_ErrorOutputID As Integer
    Private m_Output1ID As Integer
    Private OutputBufferColumnIndex As Integer
    Private m_ErrorOutputDescriptionIndex As Integer = -1 'For V1.1
    Private m_ProcessBufferForTransform As Boolean 'For V1.1.2.0
    Private m_CurrentBuffer As PipelineBuffer 'For V1.1
#End Region

#Region "Current Column / Buffer column - non buffer specific variables"
    ''' <summary>
    ''' The column last handled by ApplyTransformationToRow. DescribeRedirectedErrorCode reads it to
    ''' name the failing column.
    ''' </summary>
    Private m_CurrentColumn As DataCleansingInputColumn
    ''' <summary>
    ''' Current facing column
    ''' </summary>
    Protected Property CurrentColumn As DataCleansingInputColumn
        Get
            Return m_CurrentColumn
        End Get
        Set(value As DataCleansingInputColumn)
            m_CurrentColumn = value
        End Set
    End Property
    Private m_CurrentColIndex As Integer 'This is the index of the current column wer are working on within the buffer as a whole
    ''' <summary>
    ''' Buffer column index. The index of the current column we are working with within the buffer
    ''' </summary>
    Protected Property CurrentColIndex As Integer
        Get
            Return m_CurrentColIndex
        End Get
        Set(value As Integer)
            m_CurrentColIndex = value
        End Set
    End Property

#End Region

    Protected Const TRANSFORM_ERROR As Integer = 1000 'SSIS Native column start at -1. We need to offset by 1000 for new error codes
    ''' <summary>
    ''' Error description for redirect row methodology
    ''' </summary>
    ''' <remarks>[0] Action name
    '''     [1] Column name
    '''     [2] Error description</remarks>
    Protected TRANSFORM_ERROR_DESC As String = "{0} Transformation Failed for column {1}. Error Message: {2}"

    ''' <summary>
    ''' Scratch values reused on every row by the blank-handling actions.
    ''' </summary>
    Private m_sValue As String
    Private m_bCheckBlankAfterTrim As Boolean
    Private m_oToValue As Object

    ''' <summary>
    ''' Placeholders recognised by ReplaceKnownPlaceHolders.
    ''' </summary>
    Private Const PLACEHOLDER_OBJECT_NULL As String = "{NULL}"
    Private Const PLACEHOLDER_OBJECT_SPACE As String = "{SPACE}"
    ''' <summary>
    ''' Token that a bad-date replacement value may use to mean the current date.
    ''' </summary>
    Private Const TOKENDateNow As String = "{GETDATE()}"

    ''' <summary>
    ''' Output One
    ''' </summary>
    Protected Property Output1() As IDTSOutput100
        Get
            Return m_output1
        End Get
        Set(ByVal value As IDTSOutput100)
            m_output1 = value
        End Set
    End Property

    ''' <summary>
    ''' Input One
    ''' </summary>
    Protected Property Input1() As IDTSInput100
        Get
            Return m_input1
        End Get
        Set(ByVal value As IDTSInput100)
            m_input1 = value
        End Set
    End Property

    ''' <summary>
    ''' Buffer index of the error description column from the error redirect output
    ''' </summary>
    ''' <value>Returns the output column index for error description. -1 if not found.</value>
    Protected ReadOnly Property ErrorOutputDescriptionIndex() As Integer
        Get
            Return m_ErrorOutputDescriptionIndex
        End Get
    End Property

    ''' <summary>
    ''' Error Output
    ''' </summary>
    Protected Property ErrorOutput() As IDTSOutput100
        Get
            Return m_outputError
        End Get
        Set(ByVal value As IDTSOutput100)
            m_outputError = value
        End Set
    End Property

    ''' <summary>
    ''' Error Output ID
    ''' </summary>
    ''' Populated from PO.ComponentMetaData.OutputCollection( index ).ID;
    Protected Property ErrorOutputID() As Integer
        Get
            Return m_ErrorOutputID
        End Get
        Set(ByVal value As Integer)
            m_ErrorOutputID = value
        End Set
    End Property

    ''' <summary>
    ''' Output ID
    ''' </summary>
    ''' Populated from PO.ComponentMetaData.OutputCollection( index ).ID;
    Protected Property Output1ID() As Integer
        Get
            Return m_Output1ID
        End Get
        Set(ByVal value As Integer)
            m_Output1ID = value
        End Set
    End Property

#Region "Process Buffer variables For V1.1.2.0"
    ''' <summary>
    ''' When performing an error redirect, the error text flow is non existent. 
    ''' There for if we fire a warning or an error nested in a process input methodlogy line standard error outputs, 
    ''' we leave orphaned errors messages that could not be matched with a row definition. This is very annoying when debugging.
    ''' The process buffer methodology will always preform the transformation on buffer level regardless if errors occur or not.
    ''' </summary>
    ''' <para>Managed Property!</para>
    Protected Property CurrentBuffer() As PipelineBuffer
        Get
            ' Action methods read and write only this buffer, so it must hold the row being
            ' processed before ApplyTransformationToRow runs.
            Return m_CurrentBuffer
        End Get
        Set(ByVal value As PipelineBuffer)
            m_CurrentBuffer = value
        End Set
    End Property


    ''' <summary>
    ''' When processing errors using a scale out approach with the package master pattern, If we are perfomring and error redirect
    ''' methodology, the error column information is no longer does and orphaned messages that cant be matched to a row definition occur.
    ''' To provide a work around without allowing the user be force to a specific error dispostion, we can force the compoenent to process
    ''' at a buffer level regardless of the error disposition selected.
    ''' </summary>
    ''' <para>Managed Property!</para>
    Protected Property ProcessBufferForTransform() As Boolean
        Get
            Return m_ProcessBufferForTransform
        End Get
        Set(ByVal value As Boolean)
            m_ProcessBufferForTransform = value
        End Set
    End Property

#End Region

#Region "Metadata functions"
    ''' <summary>
    ''' Populates the internal metadata collection with relevant user data in the metadata. This function does not validate the component
    ''' </summary>
    ''' <param name="bProcesForBuffer">If set to True, the column(s) are set with buffer information to process transformation</param>
    Protected Sub PopulateColumnsMetaData(ByVal bProcesForBuffer As Boolean)
        'This method populates the member level list of input columns with data we might persist in the package
        If m_listInputColumns Is Nothing Then
            m_listInputColumns = New List(Of DataCleansingInputColumn)
        Else
            m_listInputColumns.Clear()
        End If

        ' Only columns with custom properties and an action other than NoAction enter the list.
        ' Buffer indexes and caches are resolved only when bProcesForBuffer is True, which is the
        ' call made from PreExecute.
        Dim iBuffer As Integer = Me.ComponentMetaData.InputCollection(0).Buffer

        For Each oIC As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
            If oIC.CustomPropertyCollection.Count > 0 Then
                Dim pActionCP As IDTSCustomProperty100 = oIC.CustomPropertyCollection("Action")
                Dim pParamCP As IDTSCustomProperty100 = oIC.CustomPropertyCollection("ActionParameters")
                If CInt(pActionCP.Value) <> DataCleansingActionEnum.NoAction Then 'This section expects a 0 action type to be a no action request and hence these must not appear in our list of columns to work with
                    Dim eAction As DataCleansingActionEnum
                    eAction = CInt(pActionCP.Value)
                    Dim oInCol As New DataCleansingInputColumn(oIC.Name, oIC.DataType, oIC.Length, oIC.CodePage, oIC.Scale, oIC.Precision)
                    oInCol.LineageID = oIC.LineageID
                    oInCol.Action = eAction
                    oInCol.LoadParametersFromXml(pParamCP.Value.ToString)

                    If bProcesForBuffer Then
                        Dim eOutputAction As OutputActionEnum = OutputActionEnum.ReplaceColumn
                        Dim pOutputAction As IDTSCustomProperty100 = oIC.CustomPropertyCollection("OutputAction")
                        ' A column without an OutputAction property defaults to ReplaceColumn.
                        If pOutputAction IsNot Nothing Then eOutputAction = pOutputAction.Value

                        oInCol.OutputAction = eOutputAction

                        Dim iInputColIndex As Integer = Me.BufferManager.FindColumnByLineageID(iBuffer, oIC.LineageID)
                        oInCol.BufferColumnIndex = iInputColIndex 'Hook up the buffer column to the column class
                        If eOutputAction = OutputActionEnum.NewOutputColumn Then
                            'set up the output column index to save the output into
                            'Find idex of new output column
                            Dim pOuputColLineage As IDTSCustomProperty100 = oIC.CustomPropertyCollection("OutputLineageID")
                            If pOuputColLineage IsNot Nothing Then
                                ' When the OutputLineageID property is absent, no output buffer
                                ' index is assigned here, and results go back into the input
                                ' column.
                                oInCol.OutputBufferColumnIndex = Me.BufferManager.FindColumnByLineageID(iBuffer, Convert.ToInt32(pOuputColLineage.Value))
                            End If
                        End If

                        If eAction <> DataCleansingActionEnum.NoAction Then
                            If oInCol.ActionParameters IsNot Nothing Then
                                If oInCol.ActionParameters.Count > 0 Then
                                    ' Caches are built only for columns that have parameters. An
                                    ' action with none gets no Cache object from this call.
                                    SetupCachedObjects(oInCol)
                                End If
                            End If
                        End If
                    End If
                    m_listInputColumns.Add(oInCol)
                End If
            End If
        Next

        m_input1 = Me.ComponentMetaData.InputCollection(0)
        m_output1 = Me.ComponentMetaData.OutputCollection(0)
        m_Output1ID = m_output1.ID

        ' Output 1 is taken as the error output and output 0 as the data output.
        ' ReinitializeMetaData and the upgrade methods rely on the same positions.
        Dim osErrRedir As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(1)
        m_outputError = osErrRedir
        m_ErrorOutputID = m_outputError.ID

        ' True whenever at least one column carries an action.
        m_ProcessBufferForTransform = m_listInputColumns.Count > 0

    End Sub

    Private Function ValidateDateWithReplacementDateTimeDataFlowParam(eAction As DataCleansingActionEnum, oDataFlowCol As DataCleansingInputColumn, InputCol_Datatype As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, DestCol_Datatype As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType,
                                                                               InputCol_Maxlength As Integer, DestCol_Maxlength As Integer, InputColName As String, DestColName As String) As Boolean

        Dim bValid As Boolean = True

        ' Checks run only for DateFormatChange, or when the input is longer than the destination.
        ' A destination length of 0, as reported for fixed-size types, skips the truncation
        ' warning. Example: a 50-character input into a 20-character destination gives a warning,
        ' not an error.
        If (InputCol_Maxlength > DestCol_Maxlength AndAlso DestCol_Maxlength > 0) OrElse _
            eAction = DataCleansingActionEnum.DateFormatChange Then
            If eAction = DataCleansingActionEnum.DateFormatChange Then
                'Check date formats against the column datatypes
                Dim pInDateParam As ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingActionParameter = oDataFlowCol.ActionParameters(1)
                ' Indexes 1 and 2 expect InputData at index 0, so they hold P1 (the from format)
                ' and P2 (the to format), as cached in SetupCachedObjects.
                Dim pOutDateParam As ZENMEFEN.TaskFactory.DataCleansingTransform.DataCleansingActionParameter = oDataFlowCol.ActionParameters(2)

                Dim bInDataIsDateTime As Boolean = (InputCol_Datatype = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBTIMESTAMP OrElse _
                InputCol_Datatype = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE OrElse _
                InputCol_Datatype = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE)
                Dim bCurrentOutputDatatypeIsDateTIme As Boolean = (DestCol_Datatype = DataType.DT_DBTIMESTAMP OrElse _
                 DestCol_Datatype = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DBDATE OrElse _
                   DestCol_Datatype = Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_DATE)
                Dim bInParamIsDateTime As Boolean = False
                Dim bOutParamIsDateTime As Boolean = False

                ' "{{DT_DBTIMESTAMP}}" as a format marks that side as a real datetime column
                ' rather than formatted text. It must agree with the column's type, or an error is
                ' fired below.
                If pInDateParam.Value.ToString = "{{DT_DBTIMESTAMP}}" Then bInParamIsDateTime = True

                If pOutDateParam.Value.ToString = "{{DT_DBTIMESTAMP}}" Then bOutParamIsDateTime = True

                If String.IsNullOrEmpty(Convert.ToString(pInDateParam.Value)) OrElse
                    String.IsNullOrEmpty(Convert.ToString(pOutDateParam.Value)) Then
                    Dim sDescLen As String = "Input or output date format can not be blank."
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, sDescLen, "", 0, False)
                    bValid = bValid And False

                End If


                If bInDataIsDateTime <> bInParamIsDateTime Then
                    Dim sDesc As String = $"Datatype mismatch between input column [{InputColName}] and input date format parameter [{pInDateParam.Value}]. {"Make sure input data format is correct."}"
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, sDesc, "", 0, False)
                    bValid = bValid And False
                End If

                If bCurrentOutputDatatypeIsDateTIme <> bOutParamIsDateTime Then
                    Dim sDesc As String = $"Datatype mismatch between output column [{DestColName}] and output date format parameter [{pOutDateParam.Value}]. Make sure output data format is correct."
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, sDesc, "", 0, False)
                    bValid = bValid And False
                End If

                'A formatted output that fits into the destination column length passes
                If bValid AndAlso pOutDateParam.Value.ToString <> "{{DT_DBTIMESTAMP}}" Then
                    If pOutDateParam.Value.ToString.Length <= DestCol_Maxlength Then Return True
                End If
                If bValid = False Then Return False

            Else
                Dim sDesc As String = $"Truncation may occur due to inserting data from data flow column [{InputColName}] with a length of {InputCol_Maxlength} to column [{DestColName}] with a length of {DestCol_Maxlength}."
                ComponentMetaData.FireWarning(0, ComponentMetaData.Name, sDesc, "", 0)

            End If

        Else
            Return True
        End If
        Return bValid
    End Function


    ''' <summary>
    ''' Negative IDs, such as the -1 self binding, and failed lookups both return Nothing.
    ''' </summary>
    Private Function GetComponentMetadataColumnUsingLineageID(ByVal iLineageID As Integer) As IDTSInputColumn100
        Try
            If iLineageID < 0 Then Return Nothing
            Dim oInputColumn As IDTSInputColumn100 = ComponentMetaData.InputCollection(0).InputColumnCollection.GetInputColumnByLineageID(iLineageID)

            Return oInputColumn
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Deletes an input
    ''' </summary>
    ''' <param name="inputID">Input ID to delete</param>
    ''' <remarks>Instructs the component to delete an input and release all resources associated with the input using IDTSComponentMetaData100::ReleaseInputColumns.</remarks>
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        ' The component's shape is fixed at one input, a data output and an error output. Every
        ' structural change is refused with an error.
        Me.ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove input.", "", 0, False)
    End Sub

    ''' <summary>
    ''' Deletes Output
    ''' </summary>
    ''' <param name="outputID">The output ID to delete</param>
    ''' <remarks>Instructs the component to delete the output including the columns collection, custom properties and so forth. All column and property resources should be freed when VerifyPostExecute(false) is called</remarks>
    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        Me.ComponentMetaData.FireError(0, ComponentMetaData.Name, "Cannot remove output.", "", 0, False)
    End Sub

    ''' <summary>
    ''' Inserts an input
    ''' </summary>
    ''' <param name="insertPlacement">Indicates the relative position of the new input object</param>
    ''' <param name="inputID">ID of the input to insert before or after.</param>
    ''' <returns>Always returns Nothing, as inputs cannot be added.</returns>
    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
        Me.ComponentMetaData.FireError(0, ComponentMetaData.Name, "An input cannot be added.", "", 0, False)
        Return Nothing
    End Function

    ''' <summary>
    ''' Inserts an output
    ''' </summary>
    ''' <param name="insertPlacement">Indicates the relative position of the new input to insert</param>
    ''' <param name="outputID">ID of the new output to insert an object before or after</param>
    ''' <returns>Always returns Nothing, as outputs cannot be added.</returns>
    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
        Me.ComponentMetaData.FireError(0, ComponentMetaData.Name, "An output cannot be added.", "", 0, False)
        Return Nothing
    End Function

#End Region


    ''' <summary>
    ''' This method is called when a path is attached to an input or output
    ''' </summary>
    ''' <param name="inputID">ID of the input on which a path is attached</param>
    ''' <value>If you need to override this method, call the base class method at some point to allow normal processing</value>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        MyBase.OnInputPathAttached(inputID)
        ' Attaching a path rebuilds the paired output columns so they reflect the new input.
        ReinitializeMetaData()
    End Sub

    ''' <summary>
    ''' Overrides the base behaviour setting the data type properties on the output column to match the buffer created for it
    ''' </summary>
    Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer,
                                                           ByVal dataType As DataType, ByVal length As Integer, ByVal precision As Integer,
                                                           ByVal scale As Integer, ByVal codePage As Integer)

        ' The requested type is applied to the output column as given, without further checks.
        Dim oui As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.GetObjectByID(outputID)
        Dim ouc As IDTSOutputColumn100 = oui.OutputColumnCollection.GetObjectByID(outputColumnID)
        ouc.SetDataTypeProperties(dataType, length, precision, scale, codePage)
    End Sub

    ''' <summary>
    ''' When Integration services detects that metadata has been modified by the user it will reinitialize it, rather than undoing user changes.
    ''' This method allows the base class to deal with metadata appropriately.
    ''' </summary>
    ''' <remarks>When a user modifies the metadata of the component and has already created links with other components in the data flow, the design should automatically update the downstream components 
    ''' In the case of a derived column component, the added column (or removed) will be reflected in the downstream components automatically after the update.		
    ''' A common scenario is when an input or error flow already has available metadata for the output and the user then modifies the output with the advanced editor.
    ''' </remarks>
    Public Overrides Sub ReinitializeMetaData()
        'Loop through the input columns collection for all columns with custom properties.
        'Check if we already have a matching output column pair.

        For Each ic As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
            ' Only input columns that carry custom properties are considered.
            If ic.CustomPropertyCollection.Count > 0 Then

                Dim eOutputAction As OutputActionEnum = OutputActionEnum.ReplaceColumn

                Try
                    ' A missing OutputAction property throws here and is treated as ReplaceColumn.
                    eOutputAction = CType(ic.CustomPropertyCollection("OutputAction").Value, OutputActionEnum)
                Catch ex As Exception

                End Try

                If eOutputAction = OutputActionEnum.NewOutputColumn Then
                    'No output column exists for this. We need to add it

                    If GetOutputColumnIDByInputColumnID(ic.ID) = 0 Then

                        Dim oOutputCol As IDTSOutputColumn100

                        oOutputCol = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New
                        ' The output column is named after its input, for example "City" gets
                        ' "City_output". Type, length and code page are copied; precision and
                        ' scale are set to 0.
                        oOutputCol.Name = ic.[Name] & "_output"
                        oOutputCol.SetDataTypeProperties(ic.DataType, ic.Length, 0, 0, ic.CodePage)
                        Dim cpnInputName As IDTSCustomProperty100 = oOutputCol.CustomPropertyCollection.[New]()
                        cpnInputName.Name = "InputColumnName"
                        cpnInputName.Value = ic.[Name]

                        Dim cpnInputID As IDTSCustomProperty100 = oOutputCol.CustomPropertyCollection.[New]()
                        cpnInputID.Name = "InputColumnID"
                        cpnInputID.Value = ic.ID
                        ' ContainsID marks the property as holding an ID, so it is remapped when
                        ' IDs change, for example on copy and paste.
                        cpnInputID.ContainsID = True

                        ' The input column records the output's lineage ID so that PreExecute can
                        ' find the output buffer index.
                        Dim cpnOutputLineageWall As IDTSCustomProperty100 = ic.CustomPropertyCollection.[New]()
                        cpnOutputLineageWall.Name = "OutputLineageID"
                        cpnOutputLineageWall.Value = oOutputCol.LineageID
                        cpnOutputLineageWall.ContainsID = True

                    Else

                        Dim pOutputLineageWall As IDTSCustomProperty100 = Nothing

                        Try
                            pOutputLineageWall = ic.CustomPropertyCollection("OutputLineageID")
                        Catch ex As Exception

                        End Try

                        If pOutputLineageWall Is Nothing Then 'check if output column is missing lineage ID wall
                            Dim oOutputCol As IDTSOutputColumn100
                            ' A paired output column that lacks the lineage link is found by the
                            ' "_output" naming convention.
                            oOutputCol = ComponentMetaData.OutputCollection(0).OutputColumnCollection(ic.[Name] + "_output")
                            If oOutputCol IsNot Nothing Then
                                Dim cpnOutputLineageWall As IDTSCustomProperty100 = ic.CustomPropertyCollection.[New]()
                                cpnOutputLineageWall.Name = "OutputLineageID"
                                cpnOutputLineageWall.Value = oOutputCol.LineageID
                                cpnOutputLineageWall.ContainsID = True
                            Else
                                Throw New Exception("Could not find column '" & ic.Name & "_output. This is needed to output the data to the correct output column")
                            End If

                        End If

                    End If

                Else 'Output column is in-place. Populate with default data
                    Dim iOutputColumnID As Integer = GetOutputColumnIDByInputColumnID(ic.ID)

                    If (iOutputColumnID > 0) Then
                        Try
                            ' Switching a column back to ReplaceColumn removes its paired output
                            ' column.
                            ComponentMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(iOutputColumnID)  ' Delete the matching output column.
                        Catch ex As Exception
                            ' Do Nothing
                        End Try
                    End If
                End If
            End If

        Next

        'Now we loop through our output collection and delete any orphaned colums. This might include replaces
        Dim listOfOrphandColIDs As New List(Of Integer)

        ' Output columns are collected for removal when their input column now has NoAction, no
        ' Action property, or ReplaceColumn. Output columns without InputColumnID, or whose input
        ' column is gone, are kept, because those lookups throw and are swallowed.
        For Each oc As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
            Dim iInputColID As Integer
            Try
                iInputColID = Convert.ToInt32(oc.CustomPropertyCollection("InputColumnID").Value)
                'Now find a valid input column
                Dim iic As IDTSInputColumn100
                Try
                    iic = ComponentMetaData.InputCollection(0).InputColumnCollection.GetObjectByID(iInputColID)
                    Try
                        If CType(iic.CustomPropertyCollection("Action").Value, DataCleansingActionEnum) = DataCleansingActionEnum.NoAction Then
                            listOfOrphandColIDs.Add(oc.ID)
                        End If
                    Catch ex As Exception
                        listOfOrphandColIDs.Add(oc.ID)
                    End Try

                    Try
                        If CType(iic.CustomPropertyCollection("OutputAction").Value, OutputActionEnum) = OutputActionEnum.ReplaceColumn Then
                            listOfOrphandColIDs.Add(oc.ID)
                        End If
                    Catch ex As Exception
                        'Do nothing
                    End Try

                Catch
                    'do nothign
                End Try
            Catch
                'Do nothing
            End Try
        Next

        ' Removal happens after the loop so the collection is not changed while it is being
        ' enumerated.
        For Each iColID As Integer In listOfOrphandColIDs
            ComponentMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(iColID)  ' Delete the matching output column.
        Next

        ' The base is called last so it sees the corrected output columns.
        MyBase.ReinitializeMetaData()

    End Sub

    ''' <summary>
    ''' Performs the upgrade from version 1 to version 2
    ''' </summary>
    Protected Sub UpgradeFromVersion1to2()
        'Add Error Description output column
        'Get Error Output
        Dim oOutPut As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(1)
        Try
            ' The indexer throws when the name is not found, so the Catch block is where the
            ' column gets created. An existing column is left as it is.
            Dim oError As IDTSOutputColumn100 = oOutPut.OutputColumnCollection("ErrorDescription")
            'Yes. The method throws and exception if not found
        Catch ex As Exception
            Dim oError As IDTSOutputColumn100 = oOutPut.OutputColumnCollection.New
            oError.Name = "ErrorDescription"
            ' The 1024-character length matches the truncation in ApplyTransformationToRow.
            oError.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Peforms the component upgrade from version 0 to version 1
    ''' </summary>
    Protected Sub UpgradeFromVersion0To1()
        'We will loop though our output component collection and set the input ID property to use lineage ID not index
        Try
            For Each oc As IDTSOutputColumn100 In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
                Try
                    If oc.CustomPropertyCollection("InputColumnID") IsNot Nothing Then
                        ' Marks stored IDs so they are remapped along with the package.
                        oc.CustomPropertyCollection("InputColumnID").ContainsID = True
                    End If
                Catch ex As Exception

                End Try

            Next

            For Each ic As IDTSInputColumn100 In Me.ComponentMetaData.InputCollection(0).InputColumnCollection
                Try
                    If ic.CustomPropertyCollection.Count > 0 Then
                        If ic.CustomPropertyCollection("OutputLineageID") IsNot Nothing Then
                            ic.CustomPropertyCollection("OutputLineageID").ContainsID = True
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
            Throw New Exception("Could not upgrade version. Error was " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Returns 0 when no output column is paired with the input column. Output columns without
    ''' InputColumnID are skipped.
    ''' </summary>
    Private Function GetOutputColumnIDByInputColumnID(ByVal iInputColumnID As Integer) As Integer

        For Each oOutputCol As IDTSOutputColumn100 In Me.ComponentMetaData.OutputCollection(0).OutputColumnCollection
            Try
                Dim iColID As Integer = Convert.ToInt32(oOutputCol.CustomPropertyCollection("InputColumnID").Value)

                If iInputColumnID = iColID Then Return oOutputCol.ID
            Catch ex As Exception
                'Do nothing
            End Try

        Next

        Return 0
    End Function

    ''' <summary>
    ''' Not all tasks can be peformed at design time when the component is first dropped. Some tasks can only be performed at runtime. 
    ''' This function will run at the start of the runtime proccess
    ''' </summary>
    Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
        ' The stored version is only ever raised to the component's version, never lowered.
        Dim iVersion As Integer = GetComponentVersion()

        If Me.ComponentMetaData.Version < iVersion Then

            Me.ComponentMetaData.Version = iVersion
        End If
    End Sub

    ''' <summary>
    ''' Perform and tasks and setup required to run.
    ''' </summary>
    Public Overrides Sub PreExecute()
        ' Debug mode is chosen by giving the component a name ending in "--DEBUG".
        If Me.ComponentMetaData.Name.EndsWith("--DEBUG") Then
            m_bDebugMode = True
        End If

        ' Run-time load: resolves buffer indexes and builds the caches, so variable values are
        ' captured at this point.
        PopulateColumnsMetaData(True)

        'For version 1, pull some column indexes
        Try
            ' If the error output has no ErrorDescription column, the index stays -1 and
            ' redirected rows get no description text.
            m_ErrorOutputDescriptionIndex = BufferManager.FindColumnByLineageID(Input1.Buffer, ErrorOutput.OutputColumnCollection("ErrorDescription").LineageID)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' The message inserted into the TRANSFORM_ERROR description.
    ''' </summary>
    Protected Property CurrentExceptionMessage As String

    ''' <summary>
    ''' Allows the component to load custom messages based on the last column error text for the row and the code from the redirect row disposition
    ''' </summary>
    ''' <param name="iErrorCode">This is the error code returned from the redirect row mechanism of the component</param>
    ''' <returns>Returns the description of the error mapped to the code. Or an empty string</returns>
    Public Overrides Function DescribeRedirectedErrorCode(ByVal iErrorCode As Integer) As String
        ' The description names the column handled last and CurrentExceptionMessage; any other
        ' code gives "". Example: "RegXReplace Transformation Failed for column Name. Error
        ' Message: ...".
        If iErrorCode = TRANSFORM_ERROR Then
            Return String.Format(TRANSFORM_ERROR_DESC, m_CurrentColumn.Action.ToString, m_CurrentColumn.Name, CurrentExceptionMessage)
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Overrides the default behaviour to ensure that column metadata is laoded
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function Validate() As DTSValidationStatus
        Try
            Dim eBaseAcutumValidation As DTSValidationStatus = MyBase.Validate()

            ' A corrupt result from the base is returned at once. Any other base result is kept
            ' and returned at the end unless a worse status is found.
            If eBaseAcutumValidation = DTSValidationStatus.VS_ISCORRUPT Then
                Return eBaseAcutumValidation
            End If

            If Me.ComponentMetaData.AreInputColumnsValid = False Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' Every upstream column must be selected as an input column. If the virtual input
            ' count and the input column count differ, the component reports that it needs new
            ' metadata.
            If Me.ComponentMetaData.InputCollection(0).GetVirtualInput.VirtualInputColumnCollection.Count <> Me.ComponentMetaData.InputCollection(0).InputColumnCollection.Count Then
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            'Need 1 input
            If Me.ComponentMetaData.InputCollection.Count <> 1 Then
                Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "An input source needs to be added.", "", 0, False)
                Return DTSValidationStatus.VS_ISCORRUPT
            End If

            ' This is a design-time load without buffer indexes or caches, rebuilt on every
            ' validation so that later edits are checked. PreExecute rebuilds the list with both.
            PopulateColumnsMetaData(False)

            'Validate input columns and parameters
            For Each oCol As DataCleansingInputColumn In m_listInputColumns
                If oCol.ActionParameters IsNot Nothing Then
                    For Each oParam As DataCleansingActionParameter In oCol.ActionParameters
                        If oParam.BindingType = ParameterTypeEnum.Column Then

                            Dim sColName As String = oParam.GetColName()
                            Dim iColID As Integer = oParam.GetColID()
                            Dim oParameterColumn As IDTSInputColumn100 = GetComponentMetadataColumnUsingLineageID(iColID)

                            'Version 1.1
                            If oParameterColumn Is Nothing AndAlso iColID = -1 Then
                                ' A column binding ID of -1 means the parameter refers to the
                                ' action's own column, so that column's lineage ID is used
                                ' instead.
                                oParameterColumn = GetComponentMetadataColumnUsingLineageID(oCol.LineageID)
                            End If
                            'END 1.1

                            'Need 1 column
                            'Version 1.1 if a parameter is a column from the input collection. It must fill in the binding information in the cutsom proprty collection with -1. This is to indicate its from a column.
                            'otherwise the ID field in the custom property collection will be zero (from an import with no value set to the column id property: default 0)
                            If iColID <> -1 AndAlso oParameterColumn Is Nothing Then
                                ' An ID other than -1 that matches no input column is a broken
                                ' binding, for example an ID of 0 left by an import that never set
                                ' it.
                                Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Parameter [" & oParam.Name & "] has invalid binding for column [" & sColName & "]. " & _
                                                               "Make sure specified column [" & sColName & "] exists in the input columns. " & _
                                                               "To fix this error please select a valid column as parameter binding for action [" & oCol.Action.ToString & "]", "", 0, False)

                                Return DTSValidationStatus.VS_ISBROKEN
                            End If

                            'Version 1.1.1  
                            'We will check for  that haven't been work around already that could not find a column. If no workaround was done and we have the right metadata
                            'version time to flag an error [ these are primary date replacement logic functions in these][requires datatype lengths]
                            If oParam.Name = DataFlowUsageName Then
                                ' For the InputData parameter, the bound column is treated as the
                                ' source and the action column as the destination when date
                                ' formats and lengths are checked.
                                If ValidateDateWithReplacementDateTimeDataFlowParam(oCol.Action, oCol, oParameterColumn.DataType, CType(oCol.DataType, Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType), oParameterColumn.Length, oCol.Length, oParameterColumn.Name, oCol.Name) = False Then
                                    eBaseAcutumValidation = DTSValidationStatus.VS_ISBROKEN
                                End If
                            End If

                        ElseIf oParam.BindingType = ParameterTypeEnum.Variable Then
                            ' Variables are checked here by name only. Their values are read once,
                            ' when the caches are built in PreExecute, not per row.
                            If Not VariableDispenser.Contains(oParam.Value.ToString) Then
                                Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, "Parameter [" & oParam.Name & "] has invalid binding for variable [" & oParam.Value.ToString & "]. " & _
                                                               "Make sure specified variable [" & oParam.Value.ToString & "] exists in the package. " & _
                                                               "To fix this error please select a valid variable as parameter binding for action [" & oCol.Action.ToString & "]", "", 0, False)
                                Return DTSValidationStatus.VS_ISBROKEN
                            End If
                        End If
                    Next
                End If
            Next

            Return eBaseAcutumValidation
        Catch ex As Exception
            ' Any exception during validation is reported and treated as broken, not corrupt.
            Me.ComponentMetaData.FireError(0, Me.ComponentMetaData.Name, ex.Message(), "", 0, False)
            Return DTSValidationStatus.VS_ISBROKEN
        End Try

    End Function

#Region "Main Processing Area - Apply Transform"
    ''' <summary>
    ''' This sub does all the dirty work. If anything on the row fails, a redirect happens for the adding of an error message to the row. 
    ''' </summary>
    Protected Sub ApplyTransformationToRow()
        Dim oInCol As DataCleansingInputColumn = Nothing

        ' Columns are processed in list order, and an action may write in place. A later column
        ' whose input data is bound to an earlier column reads the value already changed for this
        ' row.
        For Each oInCol In m_listInputColumns 'DO PROCESSING
            m_CurrentColumn = oInCol
            CurrentColIndex = oInCol.BufferColumnIndex
            OutputBufferColumnIndex = oInCol.OutputBufferColumnIndex

            Try
                If oInCol.Action = DataCleansingActionEnum.ConvertBlankToNULL Then
                    Action_ConvertBlankToNull()
                ElseIf oInCol.Action = DataCleansingActionEnum.ReplaceInvalidXmlCharacters Then
                    Action_ReplaceInvalidXmlCharacters()
                ElseIf oInCol.Action = DataCleansingActionEnum.ReplaceNonPrintableCharacters Then
                    Action_ReplaceNonPrintableCharacters()
                ElseIf oInCol.Action = DataCleansingActionEnum.ConvertBlankToUserDefinedValue Then
                    Action_ConvertBlankToUserDefinedValue()
                ElseIf oInCol.Action = DataCleansingActionEnum.ConvertNULLToUserDefinedValue Then
                    Action_ConvertNullToUserDefinedValue()
                ElseIf oInCol.Action = DataCleansingActionEnum.DateFormatChange Then
                    Action_DateFormatChange()
                ElseIf oInCol.Action = DataCleansingActionEnum.ProperCase Then
                    Action_ProperCase()
                ElseIf oInCol.Action = DataCleansingActionEnum.AlphaNumericAction Then
                    Action_AlphaNumericAction()
                ElseIf oInCol.Action = DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords Then
                    Action_ReplaceSpecifiedCharactersOrWords()
                ElseIf oInCol.Action = DataCleansingActionEnum.TrimCharacters Then
                    Action_TrimCharacters()
                ElseIf oInCol.Action = DataCleansingActionEnum.TrimCharactersFromStart Then
                    Action_TrimCharactersFromStart()
                ElseIf oInCol.Action = DataCleansingActionEnum.TrimCharactersFromEnd Then
                    Action_TrimCharactersFromEnd()
                ElseIf oInCol.Action = DataCleansingActionEnum.TrimEx Then
                    Action_TrimEX()
                ElseIf oInCol.Action = DataCleansingActionEnum.TrimExStart Then
                    Action_TrimExStart()
                ElseIf oInCol.Action = DataCleansingActionEnum.TrimExEnd Then
                    Action_TrimExEnd()
                ElseIf oInCol.Action = DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue Then
                    Action_ConvertBadDateTimeToSpecifiedValue()
                ElseIf oInCol.Action = DataCleansingActionEnum.RegXReplace Then
                    Action_RegXReplace()
                ElseIf oInCol.Action = DataCleansingActionEnum.RegXExtract Then
                    Action_RegXExtract()
                End If

            Catch ex As Exception
                'Check if we have none error condition
                If Me.Input1.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure Then
                    ' Ignore failure logs a warning and moves on to the next column. This column
                    ' keeps whatever value the action left before it threw.
                    Me.ComponentMetaData.FireWarning(0, Me.ComponentMetaData.Name, $"Column '{m_CurrentColumn.Name}' threw an error: {ex.Message}", "", 0)
                ElseIf Me.Input1.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow Then
                    ' -1 means PreExecute found no ErrorDescription column. The text is cut to
                    ' 1024 characters to fit the DT_WSTR column of that length added by
                    ' UpgradeFromVersion1to2.
                    If m_ErrorOutputDescriptionIndex > 0 Then
                        Me.m_CurrentBuffer(m_ErrorOutputDescriptionIndex) = Left($"Column '{m_CurrentColumn.Name}' threw an error: {ex.Message}", 1024)
                    End If
                    ' Rethrowing hands the row to the redirect handling. The remaining columns of
                    ' this row are not processed.
                    Throw
                ElseIf Me.Input1.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent Then
                    Throw
                End If
            End Try
        Next

    End Sub

#End Region

#Region "New Actions Region"

    ''' <summary>
    ''' Replaces a value that cannot be read as a date with the specified replacement value.
    ''' </summary>
    Public Sub Action_ConvertBadDateTimeToSpecifiedValue()
        If (Me.CurrentBuffer(Me.CurrentColIndex)) Is Nothing Then Exit Sub
        Dim dDate As DateTime

        ' A value that parses is left untouched. Only text that fails Date.Parse or
        ' Date.ParseExact is overwritten with the cached replacement.
        If m_CurrentColumn.IsValueCached Then 'Use cache for p1 date format and p2 replacement value
            Try
                If m_CurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                    ' With no format given, any form the current culture's date rules accept
                    ' counts as a valid date. A Nothing provider means the current culture is used
                    ' in both parse calls.
                    dDate = Date.Parse(CurrentBuffer.GetString(CurrentColIndex), Nothing)
                Else ' Get the date with the specific date time format
                    dDate = Date.ParseExact(CurrentBuffer.GetString(CurrentColIndex), m_CurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat, Nothing)
                End If

            Catch ex As Exception
                CurrentBuffer.SetString(GetDestinationBufferColumnIndex, m_CurrentColumn.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith.ToString())
            End Try

        Else 'Get the value from the column. if configured that way
            Throw New Exception("Action_ConvertBadDateTimeToSpecifiedValue: Reading parameter value from column not implemented.")
        End If

    End Sub

#End Region

#Region "Bit By Bit conversion process support method"

    'TRIM
    ''' <summary>
    ''' Converts a string with blanks into a null value. 
    ''' <example>
    ''' If a value is empty, or empty after a trim when so configured, the value is replaced with null.
    ''' </example>
    ''' </summary>
    Private Sub Action_ConvertBlankToNull()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then Exit Sub

        m_sValue = Me.CurrentBuffer.GetString(Me.CurrentColIndex)

        ' An empty string always becomes NULL. A whitespace-only value becomes NULL only when the
        ' trim check is on. Example: "   " with the check on becomes NULL; with it off, it stays
        ' as it is.
        If m_sValue = "" Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        Else
            If m_CurrentColumn.IsValueCached Then
                If m_CurrentColumn.Cache.ConvertBlankToNULL_DoCheckAfterTrim Then
                    If m_sValue.Trim = String.Empty Then
                        Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
                        Exit Sub
                    End If
                End If
            Else
                ' Not cached means the trim flag is bound to a column, so it is read as a Boolean
                ' from the current row.
                If Me.CurrentBuffer.GetBoolean(CurrentColumn.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim.BufferColumnIndex) Then
                    If m_sValue.Trim = String.Empty Then
                        Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
                        Exit Sub
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Gets the destination buffer column index to use. 
    ''' </summary>
    ''' <returns>Returns the buffer index where data was supposed to be returned to</returns>
    Private Function GetDestinationBufferColumnIndex() As Integer
        ' A positive index means the column writes to its own paired output column. Otherwise the
        ' result replaces the input value in place.
        If OutputBufferColumnIndex > 0 Then
            Return OutputBufferColumnIndex
        Else
            Return Me.CurrentColIndex
        End If
    End Function

    ''' <summary>
    ''' Converts a null string into a user defined value from the parameters of the column
    ''' </summary>
    Private Sub Action_ConvertNullToUserDefinedValue()

        ' Only NULL inputs are written; any non-null value passes through unchanged. When not
        ' cached, the replacement is copied from the bound column of the same row.
        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            If m_CurrentColumn.IsValueCached Then 'USe cache
                CurrentBuffer(GetDestinationBufferColumnIndex) = m_CurrentColumn.Cache.ConvertNULLToUDV_ToValue
            Else 'Build value from columns
                CurrentBuffer(GetDestinationBufferColumnIndex) = Me.CurrentBuffer(m_CurrentColumn.Cache.ConvertNULLToUDV_P1_ToValue.BufferColumnIndex)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Removes all invalid characters for XML
    ''' </summary>
    Private Sub Action_ReplaceInvalidXmlCharacters()

        If (Me.CurrentBuffer(Me.CurrentColIndex)) Is Nothing Then Exit Sub

        ' This removes lone surrogates; control characters other than tab, line feed and carriage
        ' return; DEL and the 0x80 to 0x9F range; the byte order mark; and U+FFFE and U+FFFF.
        ' Example: "a", U+0001, "b" becomes "ab".
        Dim strRegex As New Regex("(?<![\uD800-\uDBFF])[\uDC00-\uDFFF]|[\uD800-\uDBFF](?![\uDC00-\uDFFF])|[\x00-\x08\x0B\x0C\x0E-\x1F\x7F-\x9F\uFEFF\uFFFE\uFFFF]", RegexOptions.Compiled)
        Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, strRegex.Replace(Me.CurrentBuffer.GetString(Me.CurrentColIndex), String.Empty))
    End Sub

    ''' <summary>
    ''' Removes non printable characters from the input string.
    ''' </summary>
    Private Sub Action_ReplaceNonPrintableCharacters()

        If (Me.CurrentBuffer(Me.CurrentColIndex)) Is Nothing Then Exit Sub

        ' This removes 0x00 to 0x1F, including tab, CR and LF, and 0x7F to 0xFF. Latin-1 letters
        ' such as é (0xE9) are therefore removed as well. Characters above 0xFF are kept.
        Dim strRegex As New Regex("[\x00-\x1f]|[\x7f-\xff]", RegexOptions.Compiled)
        Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, strRegex.Replace(Me.CurrentBuffer.GetString(Me.CurrentColIndex), String.Empty))
    End Sub

    ''' <summary>
    ''' Changes the format of a date from one value to another. Most costly opperation
    ''' </summary>
    Private Sub Action_DateFormatChange()
        'p1 From format
        'p2 To/desitnation format

        'IF we have a value and its a fixed value from the cache to p1 and p2

        If m_CurrentColumn.IsValueCached Then
            ' Three type combinations are handled. When both sides are datetime, no branch matches
            ' and the row is left unchanged. A parse failure throws, and the row then follows the
            ' error disposition.
            If Not m_CurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not m_CurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                'Convert the string from one format to another
                If CurrentBuffer.IsNull(m_CurrentColumn.Cache.InputDataColumnIndex) Then
                    CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
                ElseIf Not String.IsNullOrEmpty(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex)) Then
                    ' Text to text: the value is parsed exactly with the from format, then
                    ' rendered with the to format under the current culture. Empty text is passed
                    ' through unchanged.
                    CurrentBuffer(GetDestinationBufferColumnIndex) = Date.ParseExact(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex), m_CurrentColumn.Cache.DateFormatChange_FromFormat, Nothing).ToString(m_CurrentColumn.Cache.DateFormatChange_ToFormat)
                Else
                    CurrentBuffer(GetDestinationBufferColumnIndex) = CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex)
                End If

            ElseIf m_CurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso Not m_CurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then
                'We need to change to a datetime. A bad date raises an error
                If Not String.IsNullOrEmpty(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex)) Then
                    ' Text to datetime: empty text becomes NULL, and text that does not fit the
                    ' from format throws.
                    CurrentBuffer(GetDestinationBufferColumnIndex) = Date.ParseExact(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex), m_CurrentColumn.Cache.DateFormatChange_FromFormat, Nothing)
                Else
                    'No Data - set the output col to null
                    CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
                End If

            ElseIf Not m_CurrentColumn.Cache.DateFormatChange_IsOutput_DateTime AndAlso m_CurrentColumn.Cache.DateFormatChange_IsInput_DateTime Then

                'We have a date time object. Change it to a string value
                If Not CurrentBuffer.IsNull(m_CurrentColumn.Cache.InputDataColumnIndex) Then
                    ' Datetime to text: a NULL input stays NULL in the destination.
                    CurrentBuffer(GetDestinationBufferColumnIndex) = CurrentBuffer.GetDateTime(m_CurrentColumn.Cache.InputDataColumnIndex).ToString(m_CurrentColumn.Cache.DateFormatChange_ToFormat)
                Else
                    'No Data - set the output col to null
                    CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
                End If

            End If
        Else
            Throw New Exception("Action_DateFormatChange: Reading parameter value from column not implemented.")
        End If

    End Sub

    ''' <summary>
    ''' Maps the action name to its enum member and an ASCII-only character class. Letters outside A
    ''' to Z, such as accented ones, count as non-alpha. An unknown name throws while the caches are
    ''' built.
    ''' </summary>
    Private Function GetMatchEvaluatorEnum(ByVal sAcionEnum As String, ByRef sRegxPattern As String) As AlphaNumericActionEnum

        Select Case sAcionEnum
            Case AlphaNumericActionEnum.ReplaceAlpha.ToString
                GetMatchEvaluatorEnum = AlphaNumericActionEnum.ReplaceAlpha
                sRegxPattern = "[a-zA-Z]"
            Case AlphaNumericActionEnum.ReplaceAlphaNumeric.ToString
                GetMatchEvaluatorEnum = AlphaNumericActionEnum.ReplaceAlphaNumeric
                sRegxPattern = "[a-zA-Z0-9]"
            Case AlphaNumericActionEnum.ReplaceNumeric.ToString
                GetMatchEvaluatorEnum = AlphaNumericActionEnum.ReplaceNumeric
                sRegxPattern = "[0-9]"
            Case AlphaNumericActionEnum.ReplaceNonAlpha.ToString
                GetMatchEvaluatorEnum = AlphaNumericActionEnum.ReplaceNonAlpha
                sRegxPattern = "[^A-Za-z]"
            Case AlphaNumericActionEnum.ReplaceNonAlphaNumeric.ToString
                GetMatchEvaluatorEnum = AlphaNumericActionEnum.ReplaceNonAlphaNumeric
                sRegxPattern = "[^A-Za-z0-9]"
            Case AlphaNumericActionEnum.ReplaceNonNumeric.ToString
                GetMatchEvaluatorEnum = AlphaNumericActionEnum.ReplaceNonNumeric
                sRegxPattern = "[^0-9]"
            Case Else
                'unmatched code
                Throw New Exception("[" & sAcionEnum & "] Action not implemented")
        End Select

    End Function

    Private Sub Action_AlphaNumericAction()
        If Not CurrentBuffer.IsNull(CurrentColumn.Cache.InputDataColumnIndex) Then
            If m_CurrentColumn.IsValueCached Then 'Using Cache
                ' Example: ReplaceNonAlphaNumeric with an empty replacement turns "A1-B2" into
                ' "A1B2". A NULL input gives a NULL output.
                CurrentBuffer.SetString(GetDestinationBufferColumnIndex, m_CurrentColumn.Cache.AlphaNumericAction_RegX_Obj.Replace(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex), m_CurrentColumn.Cache.AlphaNumericAction_ReplacementValue))
            Else
                Throw New Exception("Action_AlphaNumericAction: Reading parameter value from column not implemented.")
            End If
        Else
            CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
        End If

    End Sub

    Private Sub Action_RegXReplace()

        If Not CurrentBuffer.IsNull(CurrentColumn.Cache.InputDataColumnIndex) Then
            If m_CurrentColumn.IsValueCached Then 'Using Cache

                ' A count of -1 replaces every match. A positive count stops after that many,
                ' scanning from position 0. The replacement may use group references such as "$1".
                CurrentBuffer.SetString(GetDestinationBufferColumnIndex,
                                           m_CurrentColumn.Cache.RegXReplace_RegX_Obj.Replace(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex),
                                                                                                  m_CurrentColumn.Cache.RegXReplace_ReplacementValue,
                                                                                                  m_CurrentColumn.Cache.RegXReplace_MaximumReplacements, 0))
            Else
                Throw New Exception("Action_RegXReplace: Reading parameter value from column not implemented.")
            End If
        Else
            CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
        End If

    End Sub

    Private Sub Action_RegXExtract()

        If Not CurrentBuffer.IsNull(CurrentColumn.Cache.InputDataColumnIndex) Then
            If m_CurrentColumn.IsValueCached Then 'Using Cache

                CurrentBuffer.SetString(GetDestinationBufferColumnIndex,
                                           ExtractWithRegX100(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex),
                                                                                                  m_CurrentColumn.Cache.RegXExtract_RegX_Obj,
                                                                                                  m_CurrentColumn.Cache.RegXExtract_Extract_Placeholder,
                                                                                                  m_CurrentColumn.Cache.RegXExtract_Separator,
                                                                                                  m_CurrentColumn.Cache.RegXExtract_MaximumMatch,
                                                                                                  m_CurrentColumn.Cache.RegXExtract_NoMatchValue))
            Else
                Throw New Exception("Action_RegXExtract: Reading parameter value from column not implemented.")
            End If
        Else
            CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
        End If
    End Sub

    ''' <summary>
    ''' iMaxMatch -1 collects every match. A value greater than 1 collects up to that many, joined
    ''' by sSeparator. A value of 0 or 1 takes only the first match. Example: pattern "\d+" on
    ''' "a1b22c333" with a maximum of 2 and separator "," gives "1,22". sDefaultVal is returned when
    ''' nothing matches.
    ''' </summary>
    Private Function ExtractWithRegX100(ByVal strInputValue As String, ByVal regX As Regex, ByVal sPlaceHolder As String, ByVal sSeparator As String, _
                                     ByVal iMaxMatch As Integer, ByVal sDefaultVal As String) As String
        Dim iActualMatches As Integer = 0
        Dim strResult As String = String.Empty
        Dim bMatchAll As Boolean = (iMaxMatch = -1)
        ' bHasPlaceholder is True when sPlaceHolder is empty. In that case the raw match text is
        ' used. Otherwise Match.Result expands the placeholder; for example, "$1" yields the first
        ' group.
        Dim bHasPlaceholder As Boolean = String.IsNullOrEmpty(sPlaceHolder)

        If (bMatchAll OrElse iMaxMatch > 1) Then
            Dim objMatchCollection As MatchCollection = regX.Matches(strInputValue)
            For Each objMatch As Match In objMatchCollection
                If iActualMatches = 0 Then
                    If bHasPlaceholder Then
                        strResult = objMatch.Value
                    Else
                        strResult = objMatch.Result(sPlaceHolder)
                    End If
                Else
                    If bHasPlaceholder Then
                        strResult = strResult & sSeparator & objMatch.Value
                    Else
                        strResult = strResult & sSeparator & objMatch.Result(sPlaceHolder)
                    End If

                End If
                iActualMatches += 1
                If Not bMatchAll AndAlso iActualMatches >= iMaxMatch Then Exit For
            Next

            If iActualMatches > 0 Then
                ExtractWithRegX100 = strResult
            Else
                ExtractWithRegX100 = sDefaultVal
            End If
        Else
            Dim objMatch As Match = regX.Match(strInputValue)
            If (objMatch.Success) Then
                If bHasPlaceholder Then
                    ExtractWithRegX100 = objMatch.Value
                Else
                    ExtractWithRegX100 = objMatch.Result(sPlaceHolder)
                End If
            Else
                ExtractWithRegX100 = sDefaultVal
            End If
        End If

    End Function

    ''' <summary>
    ''' Name of the optional first parameter that binds the action's input data to another column.
    ''' </summary>
    Const DataFlowUsageName As String = "InputData"
    ''' <summary>
    ''' Convert blank value to user defined value.
    ''' </summary>
    ''' <para>User defined value can be constant or from data flow</para>
    Private Sub Action_ConvertBlankToUserDefinedValue()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then Exit Sub

        m_sValue = Me.CurrentBuffer.GetString(Me.CurrentColIndex)

        If m_CurrentColumn.IsValueCached Then
            If m_CurrentColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim Then
                'Do Check After trim
                If (m_sValue.Trim = String.Empty) Then
                    ' With the trim check on, both empty and whitespace-only values count as
                    ' blank.
                    CurrentBuffer.SetString(GetDestinationBufferColumnIndex, m_CurrentColumn.Cache.ConvertBlankToUDV_ToValue.ToString)
                    Exit Sub
                End If
            End If

        Else
            ' Each parameter may be bound separately. A column-bound one is read from the current
            ' row; otherwise the cached value is used.
            If Not m_CurrentColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.IsValueCached Then
                m_bCheckBlankAfterTrim = CurrentBuffer.GetBoolean(m_CurrentColumn.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim.BufferColumnIndex)
            Else
                m_bCheckBlankAfterTrim = m_CurrentColumn.Cache.ConvertBlankToUDV_DoCheckAfterTrim
            End If

            If Not m_CurrentColumn.Cache.ConvertBlankToUDV_P2_ToValue.IsValueCached Then
                m_oToValue = CurrentBuffer.GetString(m_CurrentColumn.Cache.ConvertBlankToUDV_P2_ToValue.BufferColumnIndex)
            Else
                m_oToValue = m_CurrentColumn.Cache.ConvertBlankToUDV_ToValue
            End If

            If m_bCheckBlankAfterTrim Then
                'Do Check After trim
                If (m_sValue.Trim = String.Empty) Then
                    CurrentBuffer.SetString(GetDestinationBufferColumnIndex, m_oToValue.ToString)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Replsces specific works or characters with a specified sreplacment value
    ''' </summary>
    Private Sub Action_ReplaceSpecifiedCharactersOrWords()

        If (Me.CurrentBuffer(Me.CurrentColIndex)) Is Nothing Then Exit Sub

        If m_CurrentColumn.IsValueCached Then
            Select Case m_CurrentColumn.DataType
                Case DataTypeEnum.DT_NTEXT, DataTypeEnum.DT_TEXT 'Blob...arg!
                    ' Ntext is turned into UTF-16 bytes, and text into bytes with Encoding.Default,
                    ' the machine's ANSI code page.
                    Dim bytes As Byte() = If(m_CurrentColumn.DataType = DataTypeEnum.DT_NTEXT, System.Text.Encoding.Unicode, System.Text.Encoding.Default).GetBytes(m_CurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj.Replace(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex), m_CurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue, m_CurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements, 0))
                    ' AddBlobData appends to whatever the blob already holds, so the destination
                    ' blob is reset first. Without the reset, the replaced text would follow the
                    ' original value.
                    Me.CurrentBuffer.ResetBlobData(GetDestinationBufferColumnIndex)
                    Me.CurrentBuffer.AddBlobData(GetDestinationBufferColumnIndex, bytes)

                Case Else
                    Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, m_CurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj.Replace(CurrentBuffer.GetString(m_CurrentColumn.Cache.InputDataColumnIndex), m_CurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue, m_CurrentColumn.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements, 0))

            End Select
        Else
            Throw New Exception("Action_ReplaceSpecifiedCharactersOrWords: Reading parameter value from column not implemented.")
        End If
    End Sub
#End Region

#Region "Trim ALL Functions"
    ''' <summary>
    ''' Removes every leading and trailing occurrence of one configured character. Example: with
    ''' "x", "xxabcx" becomes "abc". NULL stays NULL.
    ''' </summary>
    Private Sub Action_TrimCharacters()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        If m_CurrentColumn.IsValueCached Then
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex) _
                                   .Trim(m_CurrentColumn.Cache.TrimAny_Chars))
        Else

            ' When bound to a column, that column's value for the row must be exactly one
            ' character. Convert.ToChar throws otherwise, and the row follows the error
            ' disposition.
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex) _
                                   .Trim(Convert.ToChar(Me.CurrentBuffer.GetString(m_CurrentColumn.Cache.TrimAny_P1.BufferColumnIndex))))
        End If
    End Sub

    Private Sub Action_TrimCharactersFromStart()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        If m_CurrentColumn.IsValueCached Then
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex) _
                                   .TrimStart(m_CurrentColumn.Cache.TrimAnyStart_Chars))
        Else

            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex) _
                                   .TrimStart(Convert.ToChar(Me.CurrentBuffer.GetString(m_CurrentColumn.Cache.TrimAnyStart_P1.BufferColumnIndex))))
        End If

    End Sub

    Private Sub Action_TrimCharactersFromEnd()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        If m_CurrentColumn.IsValueCached Then
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex) _
                                   .TrimEnd(m_CurrentColumn.Cache.TrimAnyEnd_Chars))
        Else
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex) _
                                   .TrimEnd(Convert.ToChar(Me.CurrentBuffer.GetString(m_CurrentColumn.Cache.TrimAnyEnd_P1.BufferColumnIndex))))
        End If

    End Sub

    ''' <summary>
    ''' Whitespace is removed as String.Trim defines it, including tabs and line breaks.
    ''' </summary>
    Private Sub Action_TrimEX()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex).Trim())

    End Sub

    Private Sub Action_TrimExStart()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex).TrimStart())

    End Sub

    Private Sub Action_TrimExEnd()

        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, Me.CurrentBuffer.GetString(Me.CurrentColIndex).TrimEnd())

    End Sub

#End Region

#Region "Proper Case"

    Private Sub Action_ProperCase()
        If Me.CurrentBuffer.IsNull(Me.CurrentColIndex) Then
            Me.CurrentBuffer.SetNull(GetDestinationBufferColumnIndex)
            Exit Sub
        End If

        ' Simple mode uses StrConv ProperCase, which lowercases all but the first letter of each
        ' word: "mcDONALD" becomes "Mcdonald". Any other style goes through NetCase.
        If (m_CurrentColumn.Cache.ProperCase_UseSimpleProperCase) Then
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, StrConv(Me.CurrentBuffer.GetString(Me.CurrentColIndex), VbStrConv.ProperCase))
        Else
            Dim sInput As String = Me.CurrentBuffer.GetString(Me.CurrentColIndex)
            m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Text_In = sInput
            m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Convert()

            ' Any non-empty Return_Code fails the row with a message for that code. The "L50" To
            ' "L69" range is compared as strings.
            If m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code <> "" Then
                Select Case m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code
                    Case "R35" : Throw New Exception("Reference File Not Found")
                    Case "T00" : Throw New Exception("Case Table Limit: 16,384")
                    Case "L00" : Throw New Exception("Evaluation Period Expired")
                    Case "L01" : Throw New Exception("Static Key Validation Failed")
                    Case "L50" To "L69" : Throw New Exception("NetCase.Return_Code: " & m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code & vbCrLf & "License Validation Failed")
                    Case Else
                        Throw New Exception("NetCase.Return_Code: " & m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Return_Code)
                End Select
            End If

            Dim sOut As String
            ' The NetCase result is URL-decoded before it is stored. A "+" in the output becomes a
            ' space, and "%" followed by two hex digits becomes the character those digits encode.
            sOut = HttpUtility.UrlDecode(m_CurrentColumn.Cache.ProperCase_NetCase_Obj.Text_Out)
            Me.CurrentBuffer.SetString(GetDestinationBufferColumnIndex, sOut)
        End If
    End Sub
#End Region

#Region "Replace Character or Words - Support methods"

    Private Function FormatCharForJSON(ByVal sChars As String) As String

        Dim sReturn As String = ""

        sChars = New String(ceEscapeChars(sChars))

        ' Example: "ab" becomes "[\x61\x62]"; CR, LF and tab are written as \r, \n and \t.
        For Each chr As Char In sChars.ToCharArray()
            If chr = vbCr Then
                sReturn += "\r"
            ElseIf chr = vbLf Then
                sReturn += "\n"
            ElseIf chr = vbTab Then
                sReturn += "\t"
            Else
                sReturn = sReturn & "\x" & Asc(chr).ToString("X")
            End If
        Next

        Return "[" & sReturn & "]"
    End Function

    ''' <summary>
    ''' Builds the per-column cache during PreExecute. Constant and variable parameters are resolved
    ''' now; column-bound ones only record their buffer index. IsValueCached on the column is True
    ''' only when every parameter the action uses is not column bound. Most actions throw on every
    ''' row when it is False.
    ''' </summary>
    Private Sub SetupCachedObjects(ByVal oInCol As DataCleansingInputColumn)
        oInCol.Cache = New TransformationCache
        Dim pInputData As DataCleansingActionParameter = Nothing
        Dim pP1 As DataCleansingActionParameter = Nothing
        Dim pP2 As DataCleansingActionParameter = Nothing
        Dim pP3 As DataCleansingActionParameter = Nothing
        Dim pP4 As DataCleansingActionParameter = Nothing
        Dim pP5 As DataCleansingActionParameter = Nothing
        Dim pP6 As DataCleansingActionParameter = Nothing
        Dim pP7 As DataCleansingActionParameter = Nothing

        Dim sP1Value As Object
        Dim sP2Value As Object
        Dim sP3Value As Object
        Dim sP4Value As Object
        Dim sP5Value As Object
        Dim sP6Value As Object
        Dim sP7Value As Object
        Dim iPStart As Integer = 0

        If oInCol.ActionParameters IsNot Nothing AndAlso oInCol.ActionParameters.Count > 0 Then
            'The input data parameter comes first when present
            If oInCol.ActionParameters(0).Name = DataFlowUsageName Then pInputData = oInCol.ActionParameters(0) : iPStart += 1

            ' After the optional InputData parameter, the parameters become P1 to P7 by position.
            ' The order in the parameter XML therefore defines what each value means for the
            ' action. With InputData present, ActionParameters(1) is P1.
            If oInCol.ActionParameters.Count >= (iPStart + 1) Then pP1 = oInCol.ActionParameters(iPStart) : VerifyAndCacheParm(pP1)
            If oInCol.ActionParameters.Count >= (iPStart + 2) Then pP2 = oInCol.ActionParameters(iPStart + 1) : VerifyAndCacheParm(pP2)
            If oInCol.ActionParameters.Count >= (iPStart + 3) Then pP3 = oInCol.ActionParameters(iPStart + 2) : VerifyAndCacheParm(pP3)
            If oInCol.ActionParameters.Count >= (iPStart + 4) Then pP4 = oInCol.ActionParameters(iPStart + 3) : VerifyAndCacheParm(pP4)
            If oInCol.ActionParameters.Count >= (iPStart + 5) Then pP5 = oInCol.ActionParameters(iPStart + 4) : VerifyAndCacheParm(pP5)
            If oInCol.ActionParameters.Count >= (iPStart + 6) Then pP6 = oInCol.ActionParameters(iPStart + 5) : VerifyAndCacheParm(pP6)
            If oInCol.ActionParameters.Count >= (iPStart + 7) Then pP7 = oInCol.ActionParameters(iPStart + 6) : VerifyAndCacheParm(pP7)
        End If

        If pInputData IsNot Nothing Then
            oInCol.Cache.InputDataColumnIndex = GetBufferIndexForParam(pInputData)
            ' -1 from the lookup means InputData refers to the action's own column, so its own
            ' buffer index is used.
            If oInCol.Cache.InputDataColumnIndex = -1 Then oInCol.Cache.InputDataColumnIndex = oInCol.BufferColumnIndex
        Else
            oInCol.Cache.InputDataColumnIndex = oInCol.BufferColumnIndex
        End If

        Select Case oInCol.Action
            Case DataCleansingActionEnum.ProperCase
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)
                sP3Value = GetCacheValue(pP3)
                sP4Value = GetCacheValue(pP4)
                sP5Value = GetCacheValue(pP5)
                sP6Value = GetCacheValue(pP6)
                sP7Value = GetCacheValue(pP7)

                'Setup the ProperCAseLib
                Dim objNetCase As New NetCase.NetCase
                With objNetCase
                    .Static_Key_Name = "Contoso Data - www.contoso-data.example[SiteLicense]"
                    .Static_Key = "NETCASE-STATIC-KEY-PLACEHOLDER"
                    ' The reference file path is read from the machine registry, with
                    ' "NetCase.ref" used when that value name is not set.
                    .Reference_File_Path = If(Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Contoso Data\Task Factory", "ProperCaseRefFile", "NetCase.ref"), "NetCase.ref").ToString

                    If sP1Value IsNot Nothing Then .Text_Style = sP1Value.ToString

                    If sP2Value IsNot Nothing Then
                        ' The single P2 flag switches all four Irish surname options together.
                        .Convert_Irish_Surnames = Convert.ToBoolean(sP2Value)
                        .Convert_Irish_Surnames2 = Convert.ToBoolean(sP2Value)
                        .Convert_Irish_Surnames3 = Convert.ToBoolean(sP2Value)
                        .Convert_Irish_Surnames4 = Convert.ToBoolean(sP2Value)
                    End If

                    If sP3Value IsNot Nothing Then .Typographic_Apostrophe = Convert.ToBoolean(sP3Value)
                    If sP4Value IsNot Nothing Then .Correct_Common_Misspell = Convert.ToBoolean(sP4Value)
                    If sP5Value IsNot Nothing Then .Alphanumeric_Upper = Convert.ToBoolean(sP5Value)
                    If sP6Value IsNot Nothing Then .No_Vowels_Upper = Convert.ToBoolean(sP6Value)
                    If sP7Value IsNot Nothing Then .Ignore_Mixed_Case = Convert.ToBoolean(sP7Value)
                End With
                oInCol.Cache.ProperCase_NetCase_Obj = objNetCase
                ' P1 "SimpleProperCase" bypasses NetCase at run time, even though the NetCase
                ' object above is still configured.
                If pP1.Value.ToString = "SimpleProperCase" Then
                    oInCol.Cache.ProperCase_UseSimpleProperCase = True
                Else
                    oInCol.Cache.ProperCase_UseSimpleProperCase = False
                End If

                oInCol.Cache.ProperCase_P1_Style = pP1
                oInCol.Cache.ProperCase_P2_Convert_Irish_Surnames = pP2
                oInCol.Cache.ProperCase_P3_Typographic_Apostrophe = pP3
                oInCol.Cache.ProperCase_P4_Correct_Common_Misspell = pP4
                oInCol.Cache.ProperCase_P5_Alphanumeric_Upper = pP5
                oInCol.Cache.ProperCase_P6_No_Vowels_Upper = pP6
                oInCol.Cache.ProperCase_P7_Ignore_Mixed_Case = pP7

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached AndAlso pP3.IsValueCached AndAlso pP4.IsValueCached AndAlso _
                                 pP5.IsValueCached AndAlso pP6.IsValueCached AndAlso pP7.IsValueCached)


            Case DataCleansingActionEnum.ConvertBlankToNULL
                sP1Value = GetCacheValue(pP1)

                If sP1Value IsNot Nothing Then oInCol.Cache.ConvertBlankToNULL_DoCheckAfterTrim = Convert.ToBoolean(sP1Value)

                oInCol.Cache.ConvertBlankToNULL_P1_DoCheckAfterTrim = pP1

                oInCol.IsValueCached = (pP1.IsValueCached)


            Case DataCleansingActionEnum.ConvertBlankToUserDefinedValue
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)

                If sP1Value IsNot Nothing Then oInCol.Cache.ConvertBlankToUDV_DoCheckAfterTrim = Convert.ToBoolean(sP1Value)
                If sP2Value IsNot Nothing Then oInCol.Cache.ConvertBlankToUDV_ToValue = sP2Value

                oInCol.Cache.ConvertBlankToUDV_P1_DoCheckAfterTrim = pP1
                oInCol.Cache.ConvertBlankToUDV_P2_ToValue = pP2

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached)

            Case DataCleansingActionEnum.ConvertNULLToUserDefinedValue
                sP1Value = GetCacheValue(pP1)

                If sP1Value IsNot Nothing Then oInCol.Cache.ConvertNULLToUDV_ToValue = sP1Value

                oInCol.Cache.ConvertNULLToUDV_P1_ToValue = pP1
                oInCol.IsValueCached = (pP1.IsValueCached)

            Case DataCleansingActionEnum.DateFormatChange
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)

                If sP1Value IsNot Nothing Then oInCol.Cache.DateFormatChange_FromFormat = sP1Value.ToString
                If sP2Value IsNot Nothing Then oInCol.Cache.DateFormatChange_ToFormat = sP2Value.ToString

                oInCol.Cache.DateFormatChange_P1_FromFormat = pP1
                oInCol.Cache.DateFormatChange_P2_ToFormat = pP2

                ' The token check is case-insensitive here because the value is upper-cased first.
                If oInCol.Cache.DateFormatChange_P1_FromFormat.Value.ToString.ToUpper = "{{DT_DBTIMESTAMP}}" Then oInCol.Cache.DateFormatChange_IsInput_DateTime = True
                If oInCol.Cache.DateFormatChange_P2_ToFormat.Value.ToString.ToUpper = "{{DT_DBTIMESTAMP}}" Then oInCol.Cache.DateFormatChange_IsOutput_DateTime = True

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached)

            Case DataCleansingActionEnum.AlphaNumericAction
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)
                Dim sRegXPattern As String = ""

                ' P1 names the AlphaNumericActionEnum member, for example "ReplaceNumeric", and
                ' selects the character class.
                oInCol.Cache.AlphaNumericAction_Action = GetMatchEvaluatorEnum(sP1Value.ToString, sRegXPattern)
                oInCol.Cache.AlphaNumericAction_RegX_Obj = New Regex(sRegXPattern, RegexOptions.Compiled)
                oInCol.Cache.AlphaNumericAction_RegX_Pattern = sRegXPattern

                If sP2Value IsNot Nothing Then oInCol.Cache.AlphaNumericAction_ReplacementValue = sP2Value.ToString

                oInCol.Cache.AlphaNumericAction_P1_Action = pP1
                oInCol.Cache.AlphaNumericAction_P2_ReplacementValue = pP2
                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached)

            Case DataCleansingActionEnum.ReplaceSpecifiedCharactersOrWords
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)
                sP3Value = GetCacheValue(pP3)
                sP4Value = GetCacheValue(pP4)
                sP5Value = GetCacheValue(pP5)


                If sP3Value IsNot Nothing Then oInCol.Cache.ReplaceSpecifiedCharactersOrWords_ReplacementValue = ceEscapeChars(sP3Value.ToString)

                'V1.1.2.0 Need to fix regx Replacement
                If sP1Value IsNot Nothing AndAlso sP2Value IsNot Nothing Then
                    ' Search characters (P1) and "|"-separated words (P2) become one alternation
                    ' pattern.
                    oInCol.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern = GenerateRegXMatchPatternFromCharsAndWords(sP1Value.ToString(), sP2Value.ToString(), "|"c)
                End If


                If sP4Value IsNot Nothing Then
                    If Convert.ToBoolean(sP4Value) = True Then
                        ' A true P4 makes matching case-insensitive. The regex is created only
                        ' when P4 has a value.
                        oInCol.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New Regex(oInCol.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    Else
                        oInCol.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Obj = New Regex(oInCol.Cache.ReplaceSpecifiedCharactersOrWords_RegX_Pattern, RegexOptions.Compiled)
                    End If
                End If


                If sP5Value IsNot Nothing Then
                    oInCol.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = Convert.ToInt32(sP5Value)
                Else
                    ' -1 means replace every match.
                    oInCol.Cache.ReplaceSpecifiedCharactersOrWords_MaximumReplacements = -1
                End If

                oInCol.Cache.ReplaceSpecifiedCharactersOrWords_P1_SearchChars = pP1
                oInCol.Cache.ReplaceSpecifiedCharactersOrWords_P2_SearchWords = pP2
                oInCol.Cache.ReplaceSpecifiedCharactersOrWords_P3_ReplacementValue = pP3
                oInCol.Cache.ReplaceSpecifiedCharactersOrWords_P4_IgnoreCase = pP4
                oInCol.Cache.ReplaceSpecifiedCharactersOrWords_P5_MaximumReplacements = pP5

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached AndAlso pP3.IsValueCached AndAlso pP4.IsValueCached AndAlso pP5.IsValueCached)

            Case DataCleansingActionEnum.TrimCharacters
                sP1Value = GetCacheValue(pP1)
                ' Convert.ToChar accepts only a one-character string, so the cached trim set is
                ' that single character.
                If sP1Value IsNot Nothing Then oInCol.Cache.TrimAny_Chars = ceEscapeChars(Convert.ToChar(sP1Value))

                oInCol.Cache.TrimAny_P1 = pP1

                oInCol.IsValueCached = (pP1.IsValueCached)


            Case DataCleansingActionEnum.TrimCharactersFromStart
                sP1Value = GetCacheValue(pP1)
                If sP1Value IsNot Nothing Then oInCol.Cache.TrimAnyStart_Chars = ceEscapeChars(Convert.ToChar(sP1Value))

                oInCol.Cache.TrimAnyStart_P1 = pP1

                oInCol.IsValueCached = (pP1.IsValueCached)
            Case DataCleansingActionEnum.TrimCharactersFromEnd
                sP1Value = GetCacheValue(pP1)
                If sP1Value IsNot Nothing Then oInCol.Cache.TrimAnyEnd_Chars = ceEscapeChars(Convert.ToChar(sP1Value))

                oInCol.Cache.TrimAnyEnd_P1 = pP1

                oInCol.IsValueCached = (pP1.IsValueCached)


            Case DataCleansingActionEnum.ConvertBadDateTimeToSpecifiedValue 'Cache mandatory
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)

                If (sP1Value Is Nothing) = False Then
                    oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = sP1Value.ToString()
                Else
                    oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty
                End If

                If sP2Value IsNot Nothing Then
                    oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = sP2Value
                    'The {GETDATE()} token as replacement value is replaced with the current system date,
                    'in the date format the user wants when one is given
                    If sP2Value.ToString().ToUpper() = TOKENDateNow.ToUpper() Then
                        ' {GETDATE()} is resolved once, here, while the caches are built in
                        ' PreExecute. Every bad date in the run gets the same value, not the time
                        ' of its own row. Without a format, today's date at midnight is converted
                        ' with the default culture. With a format, the current time is rendered in
                        ' that format.
                        If oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat = String.Empty Then
                            oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Today.ToString
                        Else
                            oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_ReplaceBadDateWith = Now.ToString(oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_DateFormat)
                        End If
                    End If
                End If


                oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_P1_DateFormat = pP1
                oInCol.Cache.ConvertBadDateTimeToSpecifiedValue_P2_ReplaceBadDateWith = pP2

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached)
            Case DataCleansingActionEnum.RegXReplace ' = RegXMatchWithReplacement
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)
                sP3Value = GetCacheValue(pP3)
                sP4Value = GetCacheValue(pP4)

                If sP1Value IsNot Nothing Then oInCol.Cache.RegXReplace_RegX_Pattern = sP1Value.ToString()
                ' Escape sequences typed in the replacement, such as "\n", are turned into real
                ' characters before caching.
                If sP2Value IsNot Nothing Then oInCol.Cache.RegXReplace_ReplacementValue = ReplaceEscapeSequence(sP2Value.ToString())
                If sP3Value IsNot Nothing Then
                    If Convert.ToBoolean(sP3Value) = True Then
                        oInCol.Cache.RegXReplace_RegX_Obj = New Regex(oInCol.Cache.RegXReplace_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    Else
                        oInCol.Cache.RegXReplace_RegX_Obj = New Regex(oInCol.Cache.RegXReplace_RegX_Pattern, RegexOptions.Compiled)
                    End If
                End If
                If sP4Value IsNot Nothing Then
                    oInCol.Cache.RegXReplace_MaximumReplacements = Convert.ToInt32(sP4Value)
                Else
                    oInCol.Cache.RegXReplace_MaximumReplacements = -1
                End If

                oInCol.Cache.RegXReplace_P1_RegX_Pattern = pP1
                oInCol.Cache.RegXReplace_P2_ReplacementValue = pP2
                oInCol.Cache.RegXReplace_P3_IgnoreCase = pP3
                oInCol.Cache.RegXReplace_P4_MaximumReplacements = pP4

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached AndAlso pP3.IsValueCached AndAlso pP4.IsValueCached)

            Case DataCleansingActionEnum.RegXExtract ' = RegXMatchWithReplacement
                sP1Value = GetCacheValue(pP1)
                sP2Value = GetCacheValue(pP2)
                sP3Value = GetCacheValue(pP3)
                sP4Value = GetCacheValue(pP4)
                sP5Value = GetCacheValue(pP5)
                sP6Value = GetCacheValue(pP6)

                If sP1Value IsNot Nothing Then oInCol.Cache.RegXExtract_RegX_Pattern = sP1Value.ToString()
                If sP2Value IsNot Nothing Then oInCol.Cache.RegXExtract_Extract_Placeholder = sP2Value.ToString()
                If sP3Value IsNot Nothing Then
                    If Convert.ToBoolean(sP3Value) = True Then
                        oInCol.Cache.RegXExtract_RegX_Obj = New Regex(oInCol.Cache.RegXExtract_RegX_Pattern, RegexOptions.IgnoreCase Or RegexOptions.Compiled)
                    Else
                        oInCol.Cache.RegXExtract_RegX_Obj = New Regex(oInCol.Cache.RegXExtract_RegX_Pattern, RegexOptions.Compiled)
                    End If
                End If

                If sP4Value IsNot Nothing Then oInCol.Cache.RegXExtract_NoMatchValue = sP4Value.ToString() Else oInCol.Cache.RegXExtract_NoMatchValue = ""
                ' Separator escapes such as "\n" are expanded. A MaximumMatch of -1 means every
                ' match is extracted.
                oInCol.Cache.RegXExtract_Separator = ReplaceEscapeSequence(sP5Value.ToString())
                oInCol.Cache.RegXExtract_MaximumMatch = Convert.ToInt32(sP6Value)

                oInCol.Cache.RegXExtract_P1_RegX_Pattern = pP1
                oInCol.Cache.RegXExtract_P2_Extract_Placeholder = pP2
                oInCol.Cache.RegXExtract_P3_IgnoreCase = pP3
                oInCol.Cache.RegXExtract_P4_NoMatchValue = pP4
                oInCol.Cache.RegXExtract_P5_Separator = pP5
                oInCol.Cache.RegXExtract_P6_MaximumMatch = pP6

                oInCol.IsValueCached = (pP1.IsValueCached AndAlso pP2.IsValueCached AndAlso pP3.IsValueCached AndAlso pP4.IsValueCached AndAlso
                                    pP5.IsValueCached AndAlso pP6.IsValueCached)

            Case DataCleansingActionEnum.TrimEx

        End Select

    End Sub

    ''' <summary>
    ''' Scan a string for a words to replacement separated by a delimiter. Updates the cache var
    ''' </summary>
    ''' <param name="sChars">string if chars to check for each all char to replace</param>
    ''' <param name="sWords">string of words delimied by delimi char to replace</param>
    ''' <param name="chrDelim"></param>
    ''' <returns>REgX pattern for match and replace</returns>
    Private Function GenerateRegXMatchPatternFromCharsAndWords(ByVal sChars As String, ByVal sWords As String, ByVal chrDelim As Char) As String
        ' Example: chars "a." and words "ab|zz" give "(ab)|(z{2})|([\x61\.])".
        Dim sPattern As String = ""
        Dim sSearchWordsList As String = ""
        Dim sSearchCharsList As String = ""

        Dim sMetaChars As String = "()\.*$^{}[]|+?"
        Dim iCharCode As Integer

        'Process Chars
        If Not String.IsNullOrEmpty(sChars) Then
            For Each chr As Char In sChars.ToCharArray()
                iCharCode = AscW(chr)
                If iCharCode > 255 Then
                    sPattern = sPattern & "\u" & iCharCode.ToString("X4")
                ElseIf chr = vbCr Then
                    sPattern += "\r"
                ElseIf chr = vbLf Then
                    sPattern += "\n"
                ElseIf chr = vbTab Then
                    sPattern += "\t"
                ElseIf sMetaChars.Contains(chr) Then
                    ' Regex metacharacters are escaped so they match literally inside the
                    ' character class.
                    sPattern += "\" & chr
                Else
                    sPattern = sPattern & "\x" & Asc(chr).ToString("X2")
                End If
            Next
            sSearchCharsList = "([" & sPattern & "])"

        End If

        'Clear words list
        sSearchWordsList = ""

        'Process Words
        If Not String.IsNullOrEmpty(sWords) Then
            Dim sArrWord() As String = sWords.Split(chrDelim)
            For Each strWord As String In sArrWord
                If Not String.IsNullOrEmpty(strWord) Then
                    If sSearchWordsList.Length > 0 Then sSearchWordsList += "|"
                    'A word made of one repeated character is matched as that character repeated
                    If strWord.Replace(Left(strWord, 1), "") = String.Empty Then
                        ' Example: "aaa" becomes "(a{3})".
                        sSearchWordsList = sSearchWordsList & "(" & Left(strWord, 1) & "{" & strWord.Length & "})"
                    Else
                        sSearchWordsList = sSearchWordsList & "(" & strWord & ")"
                    End If

                End If
            Next
        End If

        'put chars and wordas together
        If sSearchWordsList.Length > 0 AndAlso sSearchCharsList.Length > 0 Then
            ' Words come first, so at any position a whole word is tried before its characters are
            ' matched one by one.
            sSearchCharsList = sSearchWordsList & "|" & sSearchCharsList
        ElseIf sSearchWordsList.Length > 0 AndAlso sSearchCharsList.Length = 0 Then
            sSearchCharsList = sSearchWordsList
        End If

        Return sSearchCharsList
    End Function

    ''' <summary>
    ''' Column-bound parameters are re-read on every row. Variables and constants are resolved once
    ''' and cached.
    ''' </summary>
    Private Sub VerifyAndCacheParm(ByVal oParam As DataCleansingActionParameter)
        If oParam IsNot Nothing Then
            If oParam.BindingType = ParameterTypeEnum.Column Then
                oParam.IsValueCached = False
            Else
                oParam.IsValueCached = True
            End If
        End If
    End Sub

    Private Function ceEscapeChars(ByVal cd As String) As Char()
        Dim sTmp As String = ReplaceEscapeSequence(cd)
        ceEscapeChars = sTmp.ToCharArray
    End Function

    ''' <summary>
    ''' Replace Literal escape sequnces like with New Lines, escaped, Quotes ect with actual control character
    ''' </summary>
    ''' <param name="s">String containing escape sequnces to map to desired character</param>
    ''' <returns></returns>
    ''' <remarks>You can update this collection. But all letters must be lower case and there values must be mappable to types that can be assigned to
    ''' System.string or char</remarks>
    Public Function ReplaceEscapeSequence(ByVal s As String) As String
        ' Example: the four characters "a\tb" become "a", a tab, then "b". Each "\\" pair is split
        ' out first and becomes a single backslash, so "\\n" stays a backslash followed by n.
        Return String.Join("\", Array.ConvertAll(s.Split(New String() {"\\"}, StringSplitOptions.None), Function(p As String) p.Replace("\t", vbTab).Replace("\n", vbLf).Replace("\r", vbCr).Replace("\'", "'") _
                .Replace("\""", """").Replace("\0", vbNullChar).Replace("\v", vbVerticalTab)))
    End Function


    ''' <summary>
    ''' "{NULL}" exactly becomes Nothing. "{SPACE}" anywhere becomes a space: "a{SPACE}b" gives "a
    ''' b". A Nothing input is returned as is.
    ''' </summary>
    Public Function ReplaceKnownPlaceHolders(ByVal s As String) As String
        If s IsNot Nothing Then
            If s = PLACEHOLDER_OBJECT_NULL Then Return Nothing
            Return s.Replace(PLACEHOLDER_OBJECT_SPACE, " ")
        Else
            Return s
        End If
    End Function

    ''' <summary>
    ''' A column binding returns Nothing and records the buffer index on the parameter. A variable's
    ''' value is read now, once, not per row.
    ''' </summary>
    Private Function GetCacheValue(ByVal oP As DataCleansingActionParameter) As Object
        Dim cacheValue As Object
        Select Case oP.BindingType
            Case ParameterTypeEnum.Column
                SetBufferColumnIndexAndfindColumnID(oP)
                Return Nothing
            Case ParameterTypeEnum.Variable
                cacheValue = GetVariableValueByName(oP.Value.ToString)
            Case Else
                cacheValue = oP.Value
        End Select
        Return cacheValue
    End Function

    ''' <summary>
    ''' -1 is returned both when the parameter refers to the action's own column and when no input
    ''' column has that lineage ID.
    ''' </summary>
    Private Function GetBufferIndexForParam(ByVal oP As DataCleansingActionParameter) As Integer
        Dim iInputBufferID As Integer = ComponentMetaData.InputCollection(0).Buffer
        Dim i As Integer = oP.GetColID()
        If i = -1 Then
            Return i
        Else
            For Each oInputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                If oInputColumn.LineageID = i Then
                    Return BufferManager.FindColumnByLineageID(iInputBufferID, oInputColumn.LineageID)
                End If
            Next
            Return -1
        End If

    End Function

    ''' <summary>
    ''' If no input column matches the ID, BufferColumnIndex keeps its previous value.
    ''' </summary>
    Private Sub SetBufferColumnIndexAndfindColumnID(ByVal oP As DataCleansingActionParameter)
        Dim iInputBufferID As Integer = ComponentMetaData.InputCollection(0).Buffer
        Dim i As Integer = oP.GetColID()
        For Each oInputColumn As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            If oInputColumn.LineageID = i Then
                oP.BufferColumnIndex = BufferManager.FindColumnByLineageID(iInputBufferID, oInputColumn.LineageID)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' If we are using a variable, this is the value we will pick up
    ''' </summary>
    ''' <param name="sVariableName"></param>
    ''' <returns></returns>
    Private Function GetVariableValueByName(ByVal sVariableName As String) As Object

        Dim vars As IDTSVariables100 = Nothing

        If VariableDispenser.Contains(sVariableName) Then
            ' A read lock is taken on this one variable and released right after the value is
            ' copied, so the variable is not held for the rest of the run.
            VariableDispenser.LockOneForRead(sVariableName, vars)
            If Not (vars Is Nothing) Then
                Dim value As Object = vars(sVariableName).Value
                vars.Unlock()
                Return value
            Else
                Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", sVariableName))
            End If
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", sVariableName))
        End If
    End Function

#End Region

End Class
