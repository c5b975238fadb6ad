' Defines an SSIS data-flow transform built on DataCleansingComponentBase that applies the base
' class's per-row transformation to its input. ProvideComponentProperties builds one input with a
' synchronous main output and an error output. PerformUpgrade steps older stored metadata up to
' the current version. ProcessInput routes each row to the main or error output according to the
' input's error disposition. Validate calls Licensing.CheckLicense before deferring to the base.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports ZENMEFEN.TaskFactory.TrimPlusTransformCommon
Imports ZENMEFEN.ExpressionEngine
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace TrimPlusTransform
<Microsoft.SqlServer.Dts.Pipeline.DtsPipelineComponentAttribute(
   ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform,
                DisplayName:="TF Trim Plus Transform",
                          Description:="The trim plus transform removes trims strings and removes characters for any input columns data.",
                          IconResource:=Constants.ICON_FILE,
                          CurrentVersion:=2,
                          UITypeName:=Constants.UI_TYPE_NAME)>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
Public Class TrimPlusTransform
    Inherits DataCleansingComponentBase

#Region "Validate"

    Public Overrides Function Validate() As DTSValidationStatus
        Licensing.CheckLicense("IsTrimPlusTransformEnabled")

        Return MyBase.Validate()
    End Function

#End Region

#Region "Provide Component Properties"

    Public Overrides Sub ProvideComponentProperties()

        ' Clears everything first, so resetting the component rebuilds the layout instead of
        ' adding duplicate inputs and outputs.
        RemoveAllInputsOutputsAndCustomProperties()
        With ComponentMetaData

            .UsesDispositions = True
            .RuntimeConnectionCollection.RemoveAll()

            Dim input = .InputCollection.New()
            input.Name = "Trim Plus Characters Input"
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output = .OutputCollection.New()
            output.Name = "Trim Plus Characters Output"
            ' Both outputs are synchronous with the one input and share exclusion group 1.
            ' Together with UsesDispositions, this lets DirectRow and DirectErrorRow send each row
            ' to exactly one of them.
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1

            Dim errorOutput = .OutputCollection.New
            errorOutput.Name = "ErrorOutput"
            errorOutput.IsErrorOut = True
            errorOutput.SynchronousInputID = input.ID
            errorOutput.ExclusionGroup = 1

            Dim errorDescription As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.New()
            errorDescription.Name = "ErrorDescription"
            errorDescription.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)
            .ContactInfo = "Trim Plus Transform;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.garbenix.com;support@garbenix.com"

            SetComponentVersion()

        End With

    End Sub

#End Region

#Region "Upgrade"

    Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)

        ' The steps cascade. Metadata at version 0 runs both upgrades, and version 1 runs only the
        ' second. The stored version is then set to the current one, so metadata already current
        ' is left untouched.
        Dim currentVersion As Integer = GetComponentVersion()
        With ComponentMetaData

            If .Version < currentVersion Then

                If .Version = 0 Then UpgradeFromVersion0To1()

                If .Version <= 1 Then UpgradeFromVersion1to2()

                .Version = currentVersion
            End If
        End With

    End Sub

#End Region

#Region "Process Input"

    Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)

        Try
            ' Kept on the instance so that the base class's row transformation works on this
            ' buffer.
            CurrentBuffer = buffer

            Dim errorOutputID As Integer = -1
            Dim errorOutputIndex As Integer = -1

            While buffer.NextRow()
                Try

                    ' When this flag is false, rows still pass to the main output, unchanged.
                    If ProcessBufferForTransform Then
                        ApplyTransformationToRow()
                    End If

                    buffer.DirectRow(Output1ID)
                Catch ex As Exception
                    CurrentExceptionMessage = ex.Message
                    ' Fills the error output's ID on demand; the -1 values above stand until then.
                    GetErrorOutputInfo(errorOutputID, errorOutputIndex)

                    Select Case Input1.ErrorRowDisposition
                        Case DTSRowDisposition.RD_IgnoreFailure
                            buffer.DirectRow(Output1ID)

                        Case DTSRowDisposition.RD_RedirectRow
                            ' Points the error row at the column being processed when the failure
                            ' happened, as tracked in CurrentColumn.
                            buffer.DirectErrorRow(errorOutputID, TRANSFORM_ERROR, CurrentColumn.LineageID)
                        Case Else
                            Throw New PipelineComponentHResultException("ProcessInput failed: [Column Name=" & CurrentColumn.Name & ", Action=" & CurrentColumn.Action.ToString() & "]. Error: " & ex.Message, -1)
                    End Select
                End Try
            End While
        Catch ex As Exception
            ' Any failure, including the fail-component exception above, leaves as a plain
            ' Exception whose message carries this prefix.
            Throw New Exception("ProcessInput failed: " & ex.Message)

        End Try

    End Sub

#End Region

End Class
End Namespace
