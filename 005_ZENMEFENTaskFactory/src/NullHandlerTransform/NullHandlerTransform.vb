Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace NullHandlerTransform
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF Null Handler Transform", Description:="The null handler transformation replaces null values, " & "converts empty values to null or converts user defined values to null for any input columns data.", IconResource:=Constants.ICON_FILE, CurrentVersion:=2, UITypeName:=Constants.UI_TYPE_NAME, ComponentType:=ComponentType.Transform)> _
    Public Class NullHandlerTransform
        Inherits DataCleansingComponentBase


        ''' <summary>
        ''' Used to create design time object
        ''' </summary>

        Public Overrides Sub ProvideComponentProperties()
            ' Everything is cleared first, so calling this again rebuilds the layout instead of
            ' adding a second input and extra outputs.
            RemoveAllInputsOutputsAndCustomProperties()
            ' This is needed for the error output and the input's ErrorRowDisposition to take
            ' effect.
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            'Sets up input, output and error output
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "Null Handler Input"
            ' Input dispositions can also be set by using the DSISuriInputRowDisposition enumeration.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            output.Name = "Null Handler Output"
            ' The output is synchronous with the input and shares ExclusionGroup 1 with the error
            ' output, so each row goes to exactly one of the two through DirectRow or
            ' DirectErrorRow.
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1

            ' Output dispositions can also be set by using the DSISuriInputRowDisposition enumeration.

            Dim erroroutput As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            erroroutput.Name = "ErrorOutput"
            erroroutput.IsErrorOut = True
            erroroutput.SynchronousInputID = input.ID
            erroroutput.ExclusionGroup = 1
            ' Must set the IsErrorOut property to true for the error output.     
            Dim outputcolumn As IDTSOutputColumn100 = erroroutput.OutputColumnCollection.[New]()
            outputcolumn.Name = "ErrorDescription"
            outputcolumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

            'Name the data flow component
            ComponentMetaData.Name = "TF Null Handler Transform"
            ComponentMetaData.Description = "The null handler transformation replaces null values, " & "converts empty values to null or converts user defined values to null for any input columns data."
            ComponentMetaData.ContactInfo = "TF Null Handler Transform;Sample Vendor, Inc; Task Factory (c) 2009 - 2016 Sample Vendor, Inc; http://www.vendor.example;support@vendor.example"

            SetComponentVersion()

        End Sub

        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' Steps run in order. A version 0 component gets both steps, because Version is not
            ' raised until the end. A version 1 component gets only the second step.
            Dim currentVersion = Me.GetComponentVersion
            ' Get the new component metadata, the stored previous version number,  and the current version number. 
            If (ComponentMetaData.Version < currentVersion) Then
                ' The task has not yet been upgraded, so start the upgrade process. 
                If (ComponentMetaData.Version = 0) Then
                    ' Upgrade  
                    UpgradeFromVersion0To1()
                End If


                If (ComponentMetaData.Version <= 1) Then
                    ' Upgrade  
                    UpgradeFromVersion1to2()
                End If


                ' Complete the upgrade. 
                ComponentMetaData.Version = currentVersion
            End If
        End Sub

        Public Overrides Function Validate() As DTSValidationStatus
            'Check the license before running this component
            Licensing.CheckLicense("IsNullHandlerTransformEnabled")
            ' You can insert additional validation in this method.
            Return MyBase.Validate()
        End Function

        ''' <summary>
        ''' Where the magic happens at runtime
        ''' </summary>
        ''' <param name="inputID"></param>
        ''' <param name="buffer"></param>

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            Try

                CurrentBuffer = buffer
                Dim errorOutputIndex As Integer = -1

                Dim columnIndex As Integer = -1
                While buffer.NextRow()

                    Try
                        If ProcessBufferForTransform Then
                            ApplyTransformationToRow()
                        End If
                        ' This is skipped when the transform throws, so a failed row reaches an
                        ' output only through the disposition below.
                        buffer.DirectRow(Output1ID)

                    Catch ex As Exception
                        CurrentExceptionMessage = ex.Message

                        Me.GetErrorOutputInfo(errorOutputIndex, columnIndex)

                        'Determine what to do with the failed rows.
                        Select Case Input1.ErrorRowDisposition
                            Case DTSRowDisposition.RD_IgnoreFailure
                                ' The failure is dropped and the row continues to the main output.
                                buffer.DirectRow(Output1ID)

                            Case DTSRowDisposition.RD_RedirectRow
                                ' The error row is tagged with the lineage ID of the current
                                ' column at the time of the failure.
                                buffer.DirectErrorRow(errorOutputIndex, TRANSFORM_ERROR, CurrentColumn.LineageID)

                            Case Else
                                Throw New PipelineComponentHResultException("ProcessInput failed: [Column Name=" & CurrentColumn.Name & ", Action=" & CurrentColumn.Action.ToString & "]. Error: " & ex.Message, -1)
                        End Select

                    End Try
                End While
            Catch ex As Exception
                ' Every exception, including the one thrown just above, is rewrapped here, so only
                ' its message text reaches the caller.
                Throw New Exception("ProcessInput failed: " & ex.Message)
            End Try
        End Sub
    End Class

End Namespace
