' Integration Services data flow transform with one input, a synchronous normal output and an
' error output. ProvideComponentProperties builds that layout, and PerformUpgrade steps older
' saved metadata up to the current version. ProcessInput walks each buffer row, applies the row
' transformation from DataCleansingComponentBase, and routes the row by the input's error
' disposition.
#Region "Imports"

Imports NetCase.TransformUtility
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime


#End Region

Namespace TrimPlusTransform
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent(DisplayName:="TF Trim Plus Transform", _
Description:="The trim plus transform removes trims strings and removes characters for any input columns data.", _
IconResource:="ZENMEFEN.TaskFactory.trimplus.ico", _
CurrentVersion:=2, _
ComponentType:=ComponentType.Transform, _
UITypeName:=Constants.UI_TYPE_NAME)> _
Public Class TrimPlusTransform

#Region "Setup"

        Inherits DataCleansingComponentBase

        Public Overrides Function Validate() As DTSValidationStatus
            ' The license check for this component's key runs before the base class validates the
            ' metadata.
            Licensing.CheckLicense("IsTrimPlusTransformEnabled")
            Return MyBase.Validate()
        End Function

        Public Overrides Sub ProvideComponentProperties()

            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' Dispositions must be on for the error output and the RD_ settings to take effect;
            ' the input starts out failing the component on a row error.
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            '************** Create Input **************
            Dim mainInput As IDTSInput100 = ComponentMetaData.InputCollection.New()
            mainInput.Name = "Trim Plus Characters Input"
            mainInput.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            '************** Create Output **************
            Dim output1 As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            output1.Name = "Trim Plus Characters Output"
            output1.SynchronousInputID = mainInput.ID
            ' Both outputs are synchronous on the same input and share ExclusionGroup 1, so each
            ' row is sent to one of them through DirectRow or DirectErrorRow.
            output1.ExclusionGroup = 1

            '************** Create Error Output **************
            Dim erroroutput As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            erroroutput.Name = "ErrorOutput"
            erroroutput.IsErrorOut = True
            erroroutput.SynchronousInputID = mainInput.ID
            erroroutput.ExclusionGroup = 1
            Dim erroroutputcolumn As IDTSOutputColumn100 = erroroutput.OutputColumnCollection.New()
            erroroutputcolumn.Name = "ErrorDescription"
            erroroutputcolumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0)

            ComponentMetaData.ContactInfo = "Trim Plus Transform;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example"

            SetComponentVersion()

        End Sub

        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            Dim lCurrentVersion As Integer = GetComponentVersion()

            If ComponentMetaData.Version < lCurrentVersion Then
                ' Steps run in order, and each applies from its own starting point: version 0 runs
                ' both upgrades and version 1 only the second. The stored version is then set to
                ' the current one.
                If ComponentMetaData.Version = 0 Then UpgradeFromVersion0To1()
                If ComponentMetaData.Version <= 1 Then UpgradeFromVersion1to2()

                ComponentMetaData.Version = lCurrentVersion
            End If
        End Sub

#End Region


#Region "Methods"


#Region "ProcessInput"

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)


            Try

                ' Kept in CurrentBuffer because ApplyTransformationToRow and GetErrorOutputInfo
                ' are called without the buffer.
                CurrentBuffer = buffer

                Dim errorCol As Integer = -1
                Dim errorCode As Integer = -1

                While buffer.NextRow

                    Try


                        ' When ProcessBufferForTransform is false, rows still reach the normal
                        ' output unchanged.
                        If ProcessBufferForTransform Then

                            ApplyTransformationToRow()

                        End If

                        buffer.DirectRow(Output1ID)

                    Catch ex As Exception

                        CurrentExceptionMessage = ex.Message

                        GetErrorOutputInfo(errorCol, errorCode)

                        ' Ignore sends the row on to the normal output as it stands. Redirect
                        ' sends it to the error output with TRANSFORM_ERROR and the failing
                        ' column's lineage ID. Any other setting stops the component, with the
                        ' column name and action in the message.
                        Select Case Input1.ErrorRowDisposition

                            Case DTSRowDisposition.RD_IgnoreFailure
                                buffer.DirectRow(Output1ID)
                            Case DTSRowDisposition.RD_RedirectRow
                                buffer.DirectErrorRow(errorCol, TRANSFORM_ERROR, CurrentColumn.LineageID)
                            Case Else
                                Throw New PipelineComponentHResultException(String.Concat("ProcessInput failed: [Column Name=", CurrentColumn.Name, ", Action=", CurrentColumn.Action.ToString, "]. Error: ", ex.Message), -1)
                        End Select

                    End Try

                End While

            Catch ex As Exception

                ' Every error, including the fail-component one above, is rethrown as a plain
                ' Exception whose message starts with ProcessInput failed.
                Throw New Exception("ProcessInput failed: " & ex.Message)

            End Try

        End Sub

#End Region

#End Region

    End Class

End Namespace
