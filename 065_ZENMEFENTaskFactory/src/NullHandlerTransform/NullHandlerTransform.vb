Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Common
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.Common.Enums
Imports System

Namespace NullHandlerTransform
    ''' <summary>
    ''' The UI type name is assembly-qualified. Its version and token must match the UI assembly, or
    ''' the designer cannot load the editor.
    ''' </summary>
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.NullHandlerTransform.UI.NullHandlerTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.NULLHandler.ico"

    End Class

    <DtsPipelineComponent(DisplayName:="TF Null Handler Transform", Description:="The null handler transformation replaces null values, converts empty values to null or converts user defined values to null for any input columns data.", ComponentType:=ComponentType.Transform, IconResource:=Constants.ICON_FILE, CurrentVersion:=2, UITypeName:=Constants.UI_TYPE_NAME)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Partial Public Class NullHandlerTransform
        Inherits DataCleansingComponentBase

#Region "Properties"

#End Region

#Region "Methods"

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Method to add the properties to the design time.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ProvideComponentProperties()
            ' Clears anything left from an earlier call, so that resetting the component rebuilds
            ' the metadata from scratch.
            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' Without this, the ErrorRowDisposition settings and the error output would not be
            ' offered.
            ComponentMetaData.UsesDispositions = True
            'Remove any connections.
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            'Add input.
            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
            input.Name = "Null Handler Input"
            ' Failing is the default. ProcessInput also honours Ignore and Redirect when the user
            ' selects them.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            'Add output.
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            output.Name = "Null Handler Output"
            output.SynchronousInputID = input.ID
            ' Both outputs are synchronous with the input and share exclusion group 1. Each row
            ' therefore goes only where DirectRow or DirectErrorRow sends it.
            output.ExclusionGroup = 1

            'Create the error output.
            Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
            errorOutput.Name = "ErrorOutput"
            errorOutput.IsErrorOut = True
            errorOutput.SynchronousInputID = input.ID
            errorOutput.ExclusionGroup = 1

            'Create a new output column. This will give us the error information.
            Dim outputColumn As IDTSOutputColumn100 = errorOutput.OutputColumnCollection.[New]()
            outputColumn.Name = "ErrorDescription"
            outputColumn.SetDataTypeProperties(DataType.DT_WSTR, 1024, 0, 0, 0)

            'Add the name and description.
            ComponentMetaData.Name = "TF Null Handler Transform"
            ComponentMetaData.Description = "The null handler transformation replaces null values, converts empty values to null or converts user defined values to null for any input columns data."
            ComponentMetaData.ContactInfo = "TF Null Handler Transform;Contoso Tools, Inc; Task Factory (c) 2009 - 2016 Contoso Tools, Inc; http://www.contosotools.example;support@contosotools.example"
            SetComponentVersion()

        End Sub

        ''' <summary>
        ''' Method to perform the upgrade if the version is not correct.
        ''' </summary>
        ''' <param name="pipelineVersion">Version of the current component.</param>
        ''' <remarks></remarks>
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            ' Steps are chained in order. A version-0 component runs both, since 0 also satisfies
            ' the <= 1 test. The stored version is set to the current one only after all steps
            ' have run.
            Dim newVer As Integer = GetComponentVersion()
            If (ComponentMetaData.Version < newVer) Then
                If ComponentMetaData.Version = 0 Then
                    UpgradeFromVersion0To1()
                End If
                If ComponentMetaData.Version <= 1 Then
                    UpgradeFromVersion1to2()
                End If
                ComponentMetaData.Version = newVer
            End If
        End Sub

        ''' <summary>
        ''' Performs validate during design and runtime.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Validate() As DTSValidationStatus
            ' Runs before the base validation, at both design time and run time.
            Licensing.CheckLicense("IsNullHandlerTransformEnabled")
            Return MyBase.Validate()
        End Function

        ''' <summary>
        ''' Method to process each buffer.
        ''' </summary>
        ''' <param name="inputID"></param>
        ''' <param name="buffer"></param>
        ''' <remarks>Cleanses the data and redirects any invalid rows.</remarks>
        Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)
            ' Each row is handled on its own, so a failing row does not stop the buffer unless the
            ' disposition is Fail.
            Try
                'Set the current buffer.
                CurrentBuffer = buffer

                ' These stay -1 until the first row error asks for the error output.
                Dim errOutColId As Integer = -1
                Dim errOutColIdx As Integer = -1

                While buffer.NextRow()
                    Try
                        ' When this is False, rows pass to the output unchanged.
                        If ProcessBufferForTransform Then
                            ApplyTransformationToRow()
                        End If

                        'Send row to the transformed output.
                        buffer.DirectRow(Output1ID)
                    Catch ex As Exception
                        CurrentExceptionMessage = ex.Message
                        'Get the error output.
                        MyBase.GetErrorOutputInfo(errOutColId, errOutColIdx)

                        Select Case Input1.ErrorRowDisposition
                            ' The row goes on to the normal output as it stands after the failure.
                            Case DTSRowDisposition.RD_IgnoreFailure
                                'Send row to the transformed output.
                                buffer.DirectRow(Output1ID)
                            Case DTSRowDisposition.RD_RedirectRow
                                'Send the bad row to the error output.
                                buffer.DirectErrorRow(errOutColId, TRANSFORM_ERROR, CurrentColumn.LineageID)
                            Case Else
                                ' The outer Catch wraps this exception in a plain Exception and
                                ' prefixes "ProcessInput failed" to the message a second time.
                                Throw New PipelineComponentHResultException("ProcessInput failed: " + "[Column Name=" + CurrentColumn.Name + ", Action=" + CurrentColumn.Action.ToString() + "]. Error: " + ex.Message, -1)
                        End Select
                    End Try
                End While
            Catch ex As Exception
                Throw New Exception("ProcessInput failed: " + ex.Message)
            End Try
        End Sub

#End Region

    End Class
End Namespace
