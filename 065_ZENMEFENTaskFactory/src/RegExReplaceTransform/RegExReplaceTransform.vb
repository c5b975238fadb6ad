Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System
Imports System.Linq
Imports ZENMEFEN.TaskFactory.Common.Validations
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime

Namespace RegExReplaceTransform
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <DtsPipelineComponent(
        DisplayName:="TF RegEx Replace Transform",
        Description:="The regex replace transformation replaces characters using regular expressions for any input columns data.",
        UITypeName:="ZENMEFEN.TaskFactory.RegExReplaceTransform.UI.RegExReplaceTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        IconResource:="ZENMEFEN.TaskFactory.RegexReplace.ico",
        ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform,
        CurrentVersion:=2)>
    Public Class RegExReplaceTransform
        Inherits DataCleansingComponentBase

        ''' <summary>
        ''' Builds one input, one synchronous regular output and one error output. Any existing
        ''' inputs, outputs and custom properties are removed first.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            ' Standard code
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            MyBase.ComponentMetaData.UsesDispositions = True
            MyBase.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            ' Set up regular input
            Dim input1 As IDTSInput100 = MyBase.ComponentMetaData.InputCollection.New()
            input1.Name = "RegEx Replace Input"
            ' The input starts with fail-component disposition. ProcessInput reads this setting
            ' for every failing row.
            input1.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent
            '''''''''''''''''''''''''''''''''''''''''''''''''
            ' Set up regular output
            Dim output1 As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New
            output1.Name = "RegEx Replace Output"
            output1.SynchronousInputID = input1.ID
            ' This shares exclusion group 1 with the error output, so each row goes to exactly one
            ' of them.
            output1.ExclusionGroup = 1
            ''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Set up regular error output
            Dim error1 As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New
            error1.Name = "ErrorOutput"
            error1.IsErrorOut = True
            error1.SynchronousInputID = input1.ID
            error1.ExclusionGroup = 1

            ' Set up error description output column
            Dim errorDescCol As IDTSOutputColumn100 = error1.OutputColumnCollection.New()
            errorDescCol.Name = "ErrorDescription"
            ' The error description is a Unicode string of up to 1024 characters.
            errorDescCol.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0)

            'Set component properties
            MyBase.ComponentMetaData.Name = "TF RegEx Replace Transform"
            MyBase.ComponentMetaData.Description = "The RegEx Replace transform allows you to filter out unwanted characters."
            MyBase.ComponentMetaData.ContactInfo = "RegEx Replace Transform;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.examplesoftware.example;support@examplesoftware.example"

            Me.SetComponentVersion()

        End Sub

        ''' <summary>
        ''' The upgrade steps run in sequence on older packages. Version is only written at the end,
        ''' so a version-0 package still reads 0 at the second check. For example, 0 to 2 runs both
        ''' steps, 1 to 2 runs only the second, and 2 runs neither.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' Get the most recent component version
            Dim newVersion As Integer = Me.GetComponentVersion()

            ' Check components existing version, perform any necessary upgrade
            ' and set to new version
            If MyBase.ComponentMetaData.Version < newVersion Then
                If MyBase.ComponentMetaData.Version = 0 Then ' If we came from version 0 to 1
                    Me.UpgradeFromVersion0To1()
                End If
                ' The check is <=, not =, so the version 0 path also gets this step.
                If MyBase.ComponentMetaData.Version <= 1 Then ' If we came from version 1 to 2
                    UpgradeFromVersion1to2()
                End If
                ' Now update the components version to avoid being prompted to 
                ' perform an upgrade the next time package is opened.
                MyBase.ComponentMetaData.Version = newVersion
            End If
        End Sub

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Validate
        Public Overloads Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus
            ' The licence check runs on every validation, before the base checks.
            Licensing.CheckLicense("IsRegexReplaceTransformEnabled")
            Return MyBase.Validate()
        End Function

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' ProcessInput - Examine the input buffer and perform the regex character replacement on column(s) selected within the Advanced Editor
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            Try
                ' This is stored before the loop so the shared base helpers act on this buffer.
                Me.CurrentBuffer = buffer

                ' Define temp row error sink values
                Dim rowSinkID As Integer = -1
                ' The row and column sink IDs stay -1 until GetErrorOutputInfo fills them for a
                ' failing row.
                Dim columnSinkID As Integer = -1

                ' Loop over input stream (buffer for each row)
                While (buffer.NextRow())
                    ' A failure here is handled per row, so one bad row goes through the
                    ' disposition instead of ending the whole buffer.
                    Try
                        ' Process each row in the buffer if we have columns configured for performing the transformation
                        If Me.ProcessBufferForTransform Then
                            ' Apply the transformation on the row
                            ApplyTransformationToRow()
                        End If

                        ' Direct the buffer to output rows
                        buffer.DirectRow(Me.Output1ID)
                    Catch ex As Exception
                        ' Set error for current row buffer
                        Me.CurrentExceptionMessage = ex.Message

                        ' Process error output 
                        Me.GetErrorOutputInfo(rowSinkID, columnSinkID)
                        ' Only the input's disposition is consulted; no per-column setting is
                        ' used.
                        Select Case Me.Input1.ErrorRowDisposition
                            Case DTSRowDisposition.RD_IgnoreFailure
                                ' Ignore failure and direct the row to output rows
                                buffer.DirectRow(Me.Output1ID)
                            Case DTSRowDisposition.RD_RedirectRow
                                ' Redirect the row to error output of the transform
                                buffer.DirectErrorRow(rowSinkID, TRANSFORM_ERROR, Me.CurrentColumn.LineageID)
                            Case Else
                                ' Fail the component
                                Throw New PipelineComponentHResultException("ProcessInput failed: [Column Name=" & Me.CurrentColumn.Name & ", Action=" & Me.CurrentColumn.Action.ToString & "]. Error: " & ex.Message, -1)
                        End Select
                    End Try
                End While
            Catch ex As Exception
                ' This also wraps the fail-component exception. Only the message text survives:
                ' the type, the HResult of -1 and the inner exception are not passed on.
                Throw New Exception("ProcessInput failed: " & ex.Message)
            End Try
        End Sub

    End Class

End Namespace
