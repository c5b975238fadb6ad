' A pipeline transform that sets up one input with a synchronous main output and error output,
' upgrades older saved metadata, checks a license before validation, and routes each row at run
' time. ProvideComponentProperties builds the layout once. PerformUpgrade moves older versions
' forward in order. ProcessInput transforms each row when the base class allows it and handles
' failures using the input's error disposition. The Constants class at the end supplies the editor
' type name and icon.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Namespace CaseAndStandardizationTransform

    <DtsPipelineComponent(DisplayName:="TF Case Transform",
                          description:="The case transformation corrects, cases and standardizes names, addresses or any text to proper case for any input columns data.",
                          IconResource:="ZENMEFEN.TaskFactory.casetransform.ico",
                          ComponentType:=ComponentType.Transform,
                          UITypeName:=Constants.UI_TYPE_NAME,
                          CurrentVersion:=2
                          )>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Class CaseAndStandardizationTransform

        Inherits ZENMEFEN.TaskFactory.DataCleansingComponentBase


#Region "Pre-execute stuff"

        ''' <summary>
        ''' This method will leave the component with only one input and one output
        ''' that are necessary when appropriate. 
        ''' </summary>
        ''' <remarks>
        ''' This method will be called once when the component is dropped on a task ui
        ''' </remarks>
        Public Overrides Sub ProvideComponentProperties()

            ' Starts from an empty layout, so the input and two outputs added below are the only
            ' ones.
            RemoveAllInputsOutputsAndCustomProperties()

            ' Dispositions must be on for the input's ErrorRowDisposition and the error output to
            ' have any effect.
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            ''Add Input and sync'd output
            Dim input As IDTSInput100

            input = ComponentMetaData.InputCollection.New()
            input.Name = "Name Parse Input"
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100

            output = ComponentMetaData.OutputCollection.New
            output.Name = "Name Parse Output"
            ' A synchronous output shares the input's buffer. Exclusion group 1, which the error
            ' output also uses, sends each row to only one of the two outputs, chosen by DirectRow
            ' or DirectErrorRow.
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1

            Dim errorOutput As IDTSOutput100

            errorOutput = ComponentMetaData.OutputCollection.New
            errorOutput.Name = "ErrorOutput"
            errorOutput.IsErrorOut = True
            errorOutput.SynchronousInputID = input.ID
            errorOutput.ExclusionGroup = 1


            Dim newColumn As IDTSOutputColumn100

            newColumn = errorOutput.OutputColumnCollection.New
            newColumn.Name = "ErrorDescription"
            ' Unicode string of up to 1024 characters that carries the failure text on redirected
            ' rows.
            newColumn.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 1024, 0, 0, 0)

            ComponentMetaData.ContactInfo = "TF Name Parse Transform;" & _
             "Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example"

        End Sub


        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim newVersion As Integer

            newVersion = GetComponentVersion()

            ' The steps build on each other. A version 0 component runs both upgrades, because
            ' Version is only set at the end, so the test Version <= 1 still holds. A version 1
            ' component runs only the second step.
            If ComponentMetaData.Version < newVersion Then
                ''from 0 to 1
                If ComponentMetaData.Version = 0 Then
                    UpgradeFromVersion0To1()
                End If

                ''from 1 to 2
                If ComponentMetaData.Version <= 1 Then
                    UpgradeFromVersion1to2()
                End If

                ' Set last, so if either upgrade step throws, the old version stays recorded.
                ComponentMetaData.Version = newVersion
            End If
        End Sub

        Public Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus
            ' The case transform's license check runs before base validation.
            Licensing.CheckLicense("IsCaseTransformEnabled")
            Return MyBase.Validate()
        End Function

#End Region

#Region "Run Time"

        '************* RUNTIME ***************

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            Dim pipeErrColumn As Integer
            Dim pipeErrColumnID As Integer


            Try
                Me.CurrentBuffer = buffer

                ' Both start at -1 and are passed to GetErrorOutputInfo only when a row fails.
                pipeErrColumn = -1
                pipeErrColumnID = -1

                While buffer.NextRow

                    Try

                        ' Rows the base class decides not to transform still go to the main output
                        ' unchanged.
                        If Me.ProcessBufferForTransform Then

                            ApplyTransformationToRow()

                        End If

                        buffer.DirectRow(Me.Output1ID)


                    Catch ex As Exception

                        Me.CurrentExceptionMessage = ex.Message

                        Dim find As Boolean = Me.GetErrorOutputInfo(pipeErrColumn, pipeErrColumnID)

                        ' Ignore passes the failed row on as if it had succeeded. Redirect sends
                        ' it to the error output, tagged with the failing column's lineage ID. Any
                        ' other setting, including the fail default set when the input was
                        ' created, stops the run and reports the column name and action.
                        Select Case Me.Input1.ErrorRowDisposition

                            Case DTSRowDisposition.RD_IgnoreFailure
                                buffer.DirectRow(Me.Output1ID)

                            Case DTSRowDisposition.RD_RedirectRow
                                buffer.DirectErrorRow(pipeErrColumn, TRANSFORM_ERROR, Me.CurrentColumn.LineageID)

                            Case Else
                                Throw New PipelineComponentHResultException("ProcessInput failed: " & "[Column Name=" & Me.CurrentColumn.Name & ", Action=" & Me.CurrentColumn.Action.ToString & "]. " & "Error: " & ex.Message, -1)


                        End Select

                    End Try
                End While

            Catch ex As Exception
                ' Any exception that leaves the row loop, including the one thrown for the fail
                ' disposition, is wrapped in a plain Exception and its message gets this prefix
                ' added.
                Throw New Exception("ProcessInput failed: " & ex.Message)
            End Try

        End Sub




#End Region


    End Class

    ''' <summary>
    ''' Supplies the editor type name and icon used by this namespace's transform. It is kept apart
    ''' from the advanced lookup Constants by namespace.
    ''' </summary>
    Public Class Constants

        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.CaseAndStandardizationTransform.UI.CaseAndStandardizationTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.casetransform.ico"


    End Class

End Namespace
