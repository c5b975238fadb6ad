' Defines a synchronous pass-through transform. ProvideComponentProperties builds one input, a
' normal output and an error output, both synchronous to that input and in exclusion group 1.
' PreExecute caches the first output's ID, and ProcessInput sends every incoming row to that
' output unchanged. Constants holds the UI type name and icon resource strings.
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace PlaceholderTransform
Public Class Constants
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.PlaceholderTransform.UI.PlaceholderTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"

    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.PlaceholderTransform.ico"
End Class

<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponentAttribute( _
    DisplayName:="TF Placeholder Transform" _
  , Description:="Provides Placeholder transform functionality." _
  , IconResource:="ZENMEFEN.TaskFactory.PlaceholderTransform.ico" _
  , UITypeName:="ZENMEFEN.TaskFactory.PlaceholderTransform.UI.PlaceholderTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39" _
  , ComponentType:=ComponentType.Transform)> _
Public Class PlaceholderTransform
    Inherits BasePipelineComponent

    ''' <summary>
    ''' ID of OutputCollection(0), which is the normal output because it is created before the error
    ''' output; set in PreExecute and used for every row.
    ''' </summary>
    Private _outputID As Integer


#Region " Design Time Methods "

    Public Overrides Sub ProvideComponentProperties()
        ' Clears existing inputs, outputs and custom properties so that repeated calls start from
        ' an empty component.
        MyBase.RemoveAllInputsOutputsAndCustomProperties()

        ComponentMetaData.UsesDispositions = True
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
        Dim input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
        input.Name = "Placeholder Transform Input"
        input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        output.Name = "Placeholder Transform Output"
        output.SynchronousInputID = input.ID
        ' Sharing exclusion group 1 with a synchronous input means each row reaches only the
        ' output named in DirectRow.
        output.ExclusionGroup = 1

        Dim errorOutput As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        errorOutput.Name = "ErrorOutput"
        ' The error output has no columns, and nothing in this class directs rows to it.
        errorOutput.IsErrorOut = True
        errorOutput.SynchronousInputID = input.ID
        errorOutput.ExclusionGroup = 1

        ComponentMetaData.Name = "TF Placeholder Transform"
        ComponentMetaData.ContactInfo = "TF Placeholder Transform" & ChrW(59) & "GarbeNix, Inc; Task Factory (c) 2009 - 2016 GarbeNix, Inc; http://www.vendor.example;support@vendor.example"

        SetComponentVersion()
    End Sub

    Public Overrides Sub SetOutputColumnDataTypeProperties(ByVal outputID As Integer, ByVal outputColumnID As Integer, ByVal dataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
        Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.GetObjectByID(outputID)
        Dim col As IDTSOutputColumn100 = output.OutputColumnCollection.GetObjectByID(outputColumnID)
        ' Only sets the type; unlike the source component, no per-column custom property is added.
        col.SetDataTypeProperties(dataType, length, precision, scale, codePage)
    End Sub

#End Region

#Region "Runtime Methods"
    Public Overrides Sub PreExecute()
        MyBase.PreExecute()

        _outputID = ComponentMetaData.OutputCollection(0).ID
    End Sub

    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
        ' Rows are not inspected or changed, and there is no per-row handling, so any exception
        ' goes straight to the pipeline.
        While buffer.NextRow()
            buffer.DirectRow(_outputID)
        End While
    End Sub

    Public Overrides Sub PostExecute()
        MyBase.PostExecute()
    End Sub
#End Region

End Class
End Namespace
