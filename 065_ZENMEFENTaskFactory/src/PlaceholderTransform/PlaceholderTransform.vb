' Passes every row through unchanged as a synchronous pipeline transform.
' ProvideComponentProperties builds one input plus a regular output and an error output, both
' synchronous to that input and both in exclusion group 1. PreExecute caches the regular output's
' ID in output1ID, and ProcessInput reads that ID for each buffer row and directs the row there.
' PreExecute must run before ProcessInput, or rows are directed to output ID 0. This code never
' sends rows to the error output.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System
Imports ZENMEFEN.TaskFactory.Common.Validations
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.SqlServer.Dts.Runtime

Namespace PlaceholderTransform

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <DtsPipelineComponent(
        DisplayName:="TF Placeholder Transform",
        Description:="Provides Placeholder transform functionality.",
        UITypeName:="ZENMEFEN.TaskFactory.PlaceholderTransform.UI.PlaceholderTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        IconResource:="ZENMEFEN.TaskFactory.PlaceholderTransform.ico",
        ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform)>
    Public Class PlaceholderTransform
        Inherits BasePipelineComponent

        ''' <summary>
        ''' Written once in PreExecute and read for every row in ProcessInput, so it holds 0 until
        ''' PreExecute runs.
        ''' </summary>
        Dim output1ID As Integer

        Public Overloads Overrides Sub ProvideComponentProperties()

            MyBase.RemoveAllInputsOutputsAndCustomProperties()
            ' Turns on error-disposition support so the error output and the input's
            ' ErrorRowDisposition take effect.
            MyBase.ComponentMetaData.UsesDispositions = True
            MyBase.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            ' Set the input
            Dim input As IDTSInput100 = MyBase.ComponentMetaData.InputCollection.New()
            input.Name = "Placeholder Transform Input"
            ' The default disposition is to fail the component on a row error, not to redirect or
            ' ignore it.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent


            ''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Set output columns for the transformation
            Dim output1 As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New()
            output1.Name = "Placeholder Transform Output"
            ' Being synchronous, the output reuses the input's buffer, so rows are routed rather
            ' than copied.
            output1.SynchronousInputID = input.ID
            ' A nonzero exclusion group shared with the error output means a row reaches an output
            ' only when the code calls DirectRow for it.
            output1.ExclusionGroup = 1

            ''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Set up regular error output
            Dim error1 As IDTSOutput100 = MyBase.ComponentMetaData.OutputCollection.New
            error1.Name = "ErrorOutput"
            error1.IsErrorOut = True
            ' Shares the input's buffer and exclusion group with the regular output, so each row
            ' goes to exactly one of the two.
            error1.SynchronousInputID = input.ID
            error1.ExclusionGroup = 1

            'Set component properties
            MyBase.ComponentMetaData.Name = "TF Placeholder Transform"
            MyBase.ComponentMetaData.ContactInfo = "TF Placeholder Transform;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.examplesoftware.example;support@examplesoftware.example"

            Me.SetComponentVersion()

        End Sub

        Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
            ' Applies the requested type change straight to the addressed output column, with no
            ' checks on the values.
            MyBase.ComponentMetaData.OutputCollection.GetObjectByID(outputID).OutputColumnCollection.GetObjectByID(outputColumnID).SetDataTypeProperties(dataType, length, precision, scale, codePage)
        End Sub

        Public Overrides Sub PreExecute()

            MyBase.PreExecute()
            ' Index 0 is the regular output because ProvideComponentProperties created it before
            ' the error output.
            output1ID = MyBase.ComponentMetaData.OutputCollection(0).ID
        End Sub

        Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)


            While buffer.NextRow
                ' The exclusion group requires this explicit call, and without it the row would
                ' reach neither output.
                buffer.DirectRow(output1ID)
            End While
        End Sub

        Public Overrides Sub PostExecute()
            MyBase.PostExecute()

        End Sub


    End Class

End Namespace
