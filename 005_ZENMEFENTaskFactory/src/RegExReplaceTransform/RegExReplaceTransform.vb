' Builds and runs a synchronous transform whose column work lives in DataCleansingComponentBase.
' ProvideComponentProperties creates an input, a normal output and an error output carrying an
' ErrorDescription column. Validate runs the license check before base validation, and
' ProcessInput calls ApplyTransformationToRow on each row when ProcessBufferForTransform is set.
' Rows that fail are routed by the input's ErrorRowDisposition, and PerformUpgrade runs the
' version steps in order for older saved components.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace RegExReplaceTransform
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.RegExReplaceTransform.UI.RegExReplaceTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.RegexReplace.ico"
End Class

<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent( _
    DisplayName:="TF RegEx Replace Transform" _
  , Description:="The regex replace transformation replaces characters using regular expressions for any input columns data." _
  , IconResource:="ZENMEFEN.TaskFactory.RegexReplace.ico" _
  , CurrentVersion:=2 _
  , ComponentType:=ComponentType.Transform _
  , UITypeName:="ZENMEFEN.TaskFactory.RegExReplaceTransform.UI.RegExReplaceTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39" _
)> _
Partial Public Class RegExReplaceTransform
    Inherits DataCleansingComponentBase

#Region " Designtime "
    Public Overrides Sub ProvideComponentProperties()
        MyBase.RemoveAllInputsOutputsAndCustomProperties()

        ComponentMetaData.UsesDispositions = True
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
        Dim input1 As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
        input1.Name = "RegEx Replace Input"
        input1.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        Dim output1 As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        output1.Name = "RegEx Replace Output"
        output1.SynchronousInputID = input1.ID
        output1.ExclusionGroup = 1

        Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        errorOutput.Name = "ErrorOutput"
        errorOutput.IsErrorOut = True
        errorOutput.SynchronousInputID = input1.ID
        errorOutput.ExclusionGroup = 1

        ' ErrorDescription holds up to 1024 Unicode characters on redirected rows.
        Dim errorOutputCol As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.[New]()
        errorOutputCol.Name = "ErrorDescription"
        errorOutputCol.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

        ComponentMetaData.Name = "TF RegEx Replace Transform"
        ComponentMetaData.Description = "The RegEx Replace transform allows you to filter out unwanted characters."
        ComponentMetaData.ContactInfo = "RegEx Replace Transform" + Global.Microsoft.VisualBasic.ChrW(59) & "GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

        SetComponentVersion()
    End Sub

    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
        Dim newVersion As Integer = GetComponentVersion()

        If ComponentMetaData.Version < newVersion Then
            ' Version 0 runs both steps in order, version 1 runs only the second, and after either
            ' the version is stamped so the steps do not repeat.
            If ComponentMetaData.Version = 0 Then
                Me.UpgradeFromVersion0To1()
            End If

            If ComponentMetaData.Version <= 1 Then
                Me.UpgradeFromVersion1to2()
            End If

            Me.ComponentMetaData.Version = newVersion
        End If
    End Sub


#End Region

#Region " Runtime "

    Public Overrides Function Validate() As DTSValidationStatus
        Licensing.CheckLicense("IsRegexReplaceTransformEnabled")
        Return MyBase.Validate()
    End Function

    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
        Try
            ' Stored before the loop so that base-class helpers such as ApplyTransformationToRow
            ' work on this buffer.
            Me.CurrentBuffer = buffer
            Dim errorOutputID As Integer = -1
            Dim errorOutputIndex As Integer = -1

            While buffer.NextRow()
                Try
                    If Me.ProcessBufferForTransform Then
                        ApplyTransformationToRow()
                    End If

                    ' Get default copy of the buffer to the output
                    buffer.DirectRow(Me.Output1ID)
                Catch ex As Exception
                    ' The message is stored on the component before routing, and
                    ' GetErrorOutputInfo then looks up the error output ID and index.
                    Me.CurrentExceptionMessage = ex.Message
                    GetErrorOutputInfo(errorOutputID, errorOutputIndex)
                    Select Case Me.Input1.ErrorRowDisposition
                        Case DTSRowDisposition.RD_IgnoreFailure
                            ' Ignore sends the row to the normal output with whatever values it
                            ' held when the failure occurred.
                            buffer.DirectRow(Me.Output1ID)
                            Continue While
                        Case DTSRowDisposition.RD_RedirectRow
                            ' Redirect sends the row to the error output with TRANSFORM_ERROR and
                            ' the lineage ID of the column being processed when it failed.
                            buffer.DirectErrorRow(errorOutputID, TRANSFORM_ERROR, CurrentColumn.LineageID)
                            Continue While
                        Case Else
                            ' Any other disposition stops the component, with a message naming the
                            ' failing column and its action.
                            Throw New PipelineComponentHResultException("ProcessInput failed: " & "[Column Name=" & CurrentColumn.Name & ", Action=" & CurrentColumn.Action.ToString() & "]. Error: " & ex.Message, -1)
                    End Select
                End Try
            End While
        Catch ex As Exception
            ' Any exception escaping the loop, including the one above, is rethrown as a plain
            ' Exception with the message prefixed.
            Throw New Exception("ProcessInput failed: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
End Namespace
