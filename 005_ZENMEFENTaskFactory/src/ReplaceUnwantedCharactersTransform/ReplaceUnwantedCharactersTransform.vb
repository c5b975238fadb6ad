' Sets up a synchronous data-flow transform with one input, a main output and an error output. It
' upgrades older saved metadata step by step and runs a license check before base validation.
' During execution it passes every buffer row through the shared row transformation. ProcessInput
' first stores the buffer in the base's CurrentBuffer member. For each row it then either sends
' the row to the main output or, when the row fails, follows the input's ErrorRowDisposition.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace ReplaceUnwantedCharactersTransform

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <DtsPipelineComponent(DisplayName:="TF Replace Unwanted Characters Transform", Description:="The replace unwanted characters transformation replaces unwanted characters for any input columns data.", IconResource:="ZENMEFEN.TaskFactory.CharReplace.ico", CurrentVersion:=2, ComponentType:=ComponentType.Transform, UITypeName:="ZENMEFEN.TaskFactory.ReplaceUnwantedCharactersTransform.UI.ReplaceUnwantedCharactersTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")>
    Public Class ReplaceUnwantedCharactersTransform
        Inherits DataCleansingComponentBase

        ''' <summary>
        ''' Rebuilds the metadata from scratch each time it is called, so any earlier inputs,
        ''' outputs, custom properties and runtime connections are discarded.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' UsesDispositions makes the input's ErrorRowDisposition take effect; ProcessInput
            ' switches on it whenever a row throws.
            MyBase.ComponentMetaData.UsesDispositions = True
            MyBase.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            Dim input As IDTSInput100 = MyBase.ComponentMetaData.InputCollection.New()
            input.Name = "Replace Unwanted Characters Input"
            ' A failing row stops the component unless the user changes this to ignore or
            ' redirect.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New()
            output.Name = "Replace Unwanted CharactersOutput"
            ' Both outputs are synchronous with the input and share exclusion group 1, so each row
            ' in the shared buffer is sent to one of them by either DirectRow or DirectErrorRow.
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1

            Dim errorOutput As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New()
            errorOutput.Name = "ErrorOutput"
            errorOutput.IsErrorOut = True
            errorOutput.SynchronousInputID = input.ID
            errorOutput.ExclusionGroup = 1

            Dim errorColumn As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.New()
            errorColumn.Name = "ErrorDescription"
            ' Error rows carry a Unicode text description of up to 1024 characters.
            errorColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0)

            MyBase.ComponentMetaData.Name = "TF Replace Unwanted Characters Transform"
            MyBase.ComponentMetaData.Description = "The Replace Unwanted Characters transform allows you to filter out unwanted characters."
            MyBase.ComponentMetaData.ContactInfo = "Replace Unwanted Characters;GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.garbenix.com;support@garbenix.com"
            SetComponentVersion()
        End Sub

        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim componentVersion As Integer = GetComponentVersion()
            ' Upgrades run in sequence: a version 0 package gets both steps, a version 1 package
            ' only the second. The stored version is then stamped with the value from
            ' GetComponentVersion.
            If MyBase.ComponentMetaData.Version < componentVersion Then
                If MyBase.ComponentMetaData.Version = 0 Then
                    UpgradeFromVersion0To1()
                End If
                If MyBase.ComponentMetaData.Version <= 1 Then
                    UpgradeFromVersion1to2()
                End If
                MyBase.ComponentMetaData.Version = componentVersion
            End If
        End Sub

        Public Overrides Function Validate() As DTSValidationStatus
            ' The license check is keyed by this feature name and runs before the base validation
            ' result is returned.
            Licensing.CheckLicense("IsReplaceUnwantedCharactersTransformEnabled")
            Return MyBase.Validate()
        End Function

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            Try
                CurrentBuffer = buffer
                ' Both stay -1 until a row fails, when GetErrorOutputInfo fills them by reference.
                Dim errorOutputID As Integer = -1
                Dim errorOutputIndex As Integer = -1
                While buffer.NextRow()
                    Try
                        ' When ProcessBufferForTransform is False, rows still reach the main
                        ' output, just without the transformation.
                        If ProcessBufferForTransform Then
                            ApplyTransformationToRow()
                        End If
                        buffer.DirectRow(Output1ID)
                    Catch ex As Exception
                        ' The failure text is kept in the shared CurrentExceptionMessage member
                        ' before the row is routed.
                        CurrentExceptionMessage = ex.Message
                        MyBase.GetErrorOutputInfo(errorOutputID, errorOutputIndex)
                        ' Ignore sends the row on with whatever values it holds. Redirect sends it
                        ' to the error output tagged with TRANSFORM_ERROR and the lineage ID of
                        ' CurrentColumn. Any other disposition, including the default fail, throws
                        ' with the column name and action.
                        Select Case Input1.ErrorRowDisposition
                            Case DTSRowDisposition.RD_IgnoreFailure
                                buffer.DirectRow(Output1ID)
                            Case DTSRowDisposition.RD_RedirectRow
                                buffer.DirectErrorRow(errorOutputID, TRANSFORM_ERROR, CurrentColumn.LineageID)
                            Case Else
                                Throw New PipelineComponentHResultException("ProcessInput failed: [Column Name=" & CurrentColumn.Name & ", Action=" & CurrentColumn.Action.ToString() & "]. Error: " & ex.Message, -1)
                        End Select
                    End Try
                End While
            Catch outerEx As Exception
                ' Any exception from the row loop, including the one thrown for a fail
                ' disposition, is rewrapped here with a "ProcessInput failed:" prefix.
                Throw New Exception("ProcessInput failed: " & outerEx.Message)
            End Try
        End Sub

    End Class

End Namespace
