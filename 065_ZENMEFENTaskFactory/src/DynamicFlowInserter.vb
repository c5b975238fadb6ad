Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

''' <summary>
''' Splices a nugget's dynamic flow into a data flow: the DynamicFlowProtoPackageBuilder under the
''' names DataflowManager uses (InsertDynamicFlow is BuildProtoPackage, InsertionArguments its
''' ProtoPackageContext).
''' </summary>
Friend Class DynamicFlowInserter
    Inherits DynamicFlowProtoPackageBuilder

    Public Sub New(ByVal package As Package, ByVal task As TaskHost)
        MyBase.New(package, task)
    End Sub

    Public Function InsertDynamicFlow(ByVal arguments As InsertionArguments) As Package
        Return BuildProtoPackage(arguments)
    End Function

    Public Class InsertionArguments
        Inherits ProtoPackageContext

        Public Sub New(ByVal packagePath As String, ByVal package As Package, ByVal taskHost As TaskHost,
                       ByVal componentOutput As IDTSOutput100, ByVal componentInput As IDTSInput100,
                       ByVal flowInputs As IDictionary(Of String, String), ByVal flowOutputs As IDictionary(Of String, String),
                       ByVal connectionMap As IDictionary(Of String, String), ByVal variableNameMap As IDictionary(Of String, String),
                       ByVal downstreamComponent As IDTSComponentMetaData100, ByVal dynamicFlowComponent As IDTSComponentMetaData100,
                       ByVal outputColumnNames As IDictionary(Of String, String))
            MyBase.New(packagePath, package, taskHost, componentOutput, componentInput, flowInputs, flowOutputs,
                       connectionMap, variableNameMap, downstreamComponent, dynamicFlowComponent, outputColumnNames)
        End Sub
    End Class
End Class
