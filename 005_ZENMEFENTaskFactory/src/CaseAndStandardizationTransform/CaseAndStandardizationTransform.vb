' This SSIS synchronous transform applies case and standardization fixes to the rows of its one
' input, and most of the row logic comes from DataCleansingComponentBase.
' ProvideComponentProperties builds one input, a normal output and an error output; both outputs
' are synchronous to the input and share an exclusion group. ProcessInput walks the buffer row by
' row, applies the transform when the base reports there is work, and routes a failing row by the
' input's error disposition. PerformUpgrade steps older metadata up to the attribute's
' CurrentVersion, and Validate runs the license check before deferring to the base.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.Facade


Namespace CaseAndStandardizationTransform
    ''' <summary>
    ''' Corrects text that is improperly formatted within columns.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF Case Transform", _
                          Description:="The case transformation corrects, cases and standardizes names, addresses or any text to proper case for any input columns data.", _
                          UITypeName:="ZENMEFEN.TaskFactory.CaseAndStandardizationTransform.UI.CaseAndStandardizationTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
                          CurrentVersion:=2, _
                          IconResource:="ZENMEFEN.TaskFactory.casetransform.ico", _
                          ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform)> _
    Public Class CaseAndStandardizationTransform
        Inherits DataCleansingComponentBase

#Region "Private Variables"


#End Region

#Region "Public Methods"

        ''' <summary>
        ''' ProvideComponentProperties
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ProvideComponentProperties()
            ' Starts from empty metadata so that calling this again does not duplicate inputs,
            ' outputs or properties; runtime connections are cleared because the component
            ' declares none.
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' Turns on error-row dispositions, so the designer can set ignore, redirect or fail on
            ' the input.
            ComponentMetaData.UsesDispositions = True

            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New
            input.Name = "Name Parse Input"

            ' Failing the component is the default; ProcessInput reads this setting for every
            ' failing row.
            input.ErrorRowDisposition = Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_FailComponent
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New
            output.Name = "Name Parse Output"
            ' A synchronous output leaves rows in the input buffer, so they are directed to an
            ' output and never copied.
            output.SynchronousInputID = input.ID
            ' Because both outputs share exclusion group 1, DirectRow or DirectErrorRow sends each
            ' row to exactly one of them.
            output.ExclusionGroup = 1
            Dim errorOutput = ComponentMetaData.OutputCollection.New()
            errorOutput.Name = "ErrorOutput"
            errorOutput.IsErrorOut = True
            errorOutput.SynchronousInputID = input.ID
            errorOutput.ExclusionGroup = 1
            ' The error output adds a single Unicode text column of up to 1024 characters for the
            ' error description.
            Dim errorColumn = errorOutput.OutputColumnCollection.New()
            errorColumn.Name = "ErrorDescription"
            errorColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)


            ComponentMetaData.ContactInfo = "TF Name Parse Transform;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example"
        End Sub

        ''' <summary>
        ''' Process input
        ''' </summary>
        ''' <param name="inputID"></param><param name="buffer"></param>        
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            Try
                ' Set before any row is read, so that base members reading CurrentBuffer work on
                ' this buffer.
                CurrentBuffer = buffer
                ' These stay at -1 until GetErrorOutputInfo fills them for a failing row.
                Dim errorCodeOutputColumnIndex As Integer = -1
                Dim errorCodeInputColumnId As Integer = -1
                While buffer.NextRow
                    Try

                        'If user hasn't specified any columns to standardize, just pass the buffer through.
                        If ProcessBufferForTransform Then
                            ApplyTransformationToRow()
                        End If
                        ' A row that raises no exception always goes to the normal output, whether
                        ' or not any transform was applied.
                        buffer.DirectRow(Output1ID)
                    Catch ex As Exception
                        CurrentExceptionMessage = ex.Message

                        ' Fetches the error output's column index that the redirect call below
                        ' needs.
                        MyBase.GetErrorOutputInfo(errorCodeOutputColumnIndex, errorCodeInputColumnId)
                        ' Ignore passes the failed row on to the normal output. Redirect sends it
                        ' to the error output with TRANSFORM_ERROR and the lineage ID of the
                        ' column being worked on. Any other disposition, including the default,
                        ' falls through to the throw.
                        Select Case Input1.ErrorRowDisposition
                            Case Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_IgnoreFailure
                                buffer.DirectRow(Output1ID)
                                Continue While
                            Case Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSRowDisposition.RD_RedirectRow
                                buffer.DirectErrorRow(errorCodeOutputColumnIndex, TRANSFORM_ERROR, CurrentColumn.LineageID)
                                Continue While
                        End Select

                        ' The message names the column and the action being applied when the row
                        ' failed, so that the failing setting can be found.
                        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException("ProcessInput failed: [Column Name=" & CurrentColumn.Name & ", Action=" & CurrentColumn.Action.ToString() & "]. " & "Error: " & ex.Message, -1)
                    End Try
                End While
            Catch ex As Exception
                ' Any exception that leaves the row loop is rethrown with a "ProcessInput failed:
                ' " prefix added to its message.
                Throw New Exception("ProcessInput failed: " & ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' perform upgrade
        ''' </summary>
        ''' <param name="pipelineVersion"></param>
        ''' <remarks></remarks>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            ' This version comes from the CurrentVersion in the class attribute, which is 2 here.
            Dim currentVersion As Integer = GetComponentVersion()

            If (ComponentMetaData.Version < currentVersion) Then
                ' Metadata saved at version 0 gets both steps in order, because the second test
                ' also matches 0; metadata at version 1 gets only the second step.
                If ComponentMetaData.Version = 0 Then
                    UpgradeFromVersion0To1()
                End If
                If ComponentMetaData.Version <= 1 Then
                    UpgradeFromVersion1to2()
                End If
                ' The stored version is raised only after the steps have run, so the next load
                ' skips them.
                ComponentMetaData.Version = currentVersion
            End If

        End Sub

        Public Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus
            ' The license check runs before the base validation.
            Licensing.CheckLicense("IsCaseTransformEnabled")
            Return MyBase.Validate()

        End Function


#End Region

    End Class
End Namespace
