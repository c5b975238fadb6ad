' Wraps DataflowBuilder so a dynamic flow can be inserted with one call. The target package and
' data flow task go to the builder's constructor, and the other arguments are bundled into an
' InsertDynamicDataParams object.
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime

Public Class DataflowManager

#Region "Insert Dynamic Flow"

    Public Function InsertDynamicFlow(packagePath As String, package As Package, dataflowTask As TaskHost, dynamicFlowPackage As Package, dynamicFlow As TaskHost, ByVal source As IDTSOutput100, sink As IDTSInput100, ByVal sourceMapping As Dictionary(Of String, String), sinkMapping As Dictionary(Of String, String), ByVal connectionMapping As Dictionary(Of String, String), variableMapping As Dictionary(Of String, String), dynamicDataFlowMainPipe As MainPipe, ByVal afterNuggetComponent As IDTSComponentMetaData100, ByVal nugget As IDTSComponentMetaData100, outputRenameMappings As Dictionary(Of String, String)) As Package
        ' A new builder is created on each call, so no builder instance is shared between
        ' insertions. The result is whatever Package the builder returns.
        Dim dataBuilder As New DataflowBuilder(package, dataflowTask)
        Return dataBuilder.InsertDynamicFlow(New DataflowBuilder.InsertDynamicDataParams(packagePath, dynamicFlowPackage, dynamicFlow, source, sink, sourceMapping, sinkMapping, connectionMapping, variableMapping, afterNuggetComponent, nugget, outputRenameMappings))
    End Function

#End Region

End Class
