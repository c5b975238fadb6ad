Imports System.Reflection
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.SalesForce.Service

''' <summary>
''' Records through the SalesForce source's PrimeOutput. The query result that PreExecute fetches
''' from the service is put in place directly: no SalesForce account is reached here.
''' </summary>
Public Class SalesForceSourceAdapterTests

    <Fact>
    Public Sub RedirectedRow_CarriesEachColumnsOwnValue()
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(SalesForceSource.SalesForceSourceAdapter).AssemblyQualifiedName
        Dim wrapper = component.Instantiate()
        wrapper.ProvideComponentProperties()
        For Each output As IDTSOutput100 In component.OutputCollection
            Dim name = output.OutputColumnCollection.New()
            name.Name = "Name"
            name.SetDataTypeProperties(DataType.DT_WSTR, 100, 0, 0, 0)
            Dim amount = output.OutputColumnCollection.New()
            amount.Name = "Amount"
            amount.SetDataTypeProperties(DataType.DT_NUMERIC, 0, 18, 2, 0)
            amount.ErrorRowDisposition = DTSRowDisposition.RD_RedirectRow
        Next
        ' The record holds its fields in another order than the output's columns.
        Dim doc As New XmlDocument()
        Dim fields = {doc.CreateElement("Amount"), doc.CreateElement("Name")}
        fields(0).InnerText = "n/a"
        fields(1).InnerText = "Ann"
        Dim results As New QueryResult() With {.done = True, .size = 1, .records = {New sObject() With {.Any = fields}}}
        Dim source = wrapper.GetType().GetField("_component", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wrapper)
        GetType(SalesForceSource.SalesForceSourceAdapter).GetField("_mQueryResults", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(source, results)
        Dim outputs = component.OutputCollection.Cast(Of IDTSOutput100)().ToArray()
        Dim buffers = outputs.Select(Function(o) pipe.BufferManager.CreateBuffer(o.Buffer, component)).ToArray()

        wrapper.PrimeOutput(2, outputs.Select(Function(o) o.ID).ToArray(), buffers)

        Dim errorBuffer = buffers(1)
        Assert.Equal(0, buffers(0).RowCount)
        Assert.Equal("Ann", errorBuffer.GetValue(0, pipe.BufferManager.FindColumnByLineageID(outputs(1).Buffer, outputs(1).OutputColumnCollection("Name").LineageID)))
    End Sub

    <Fact>
    Public Sub IgnoredFailure_KeepsTheRowInTheMainOutput()
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(SalesForceSource.SalesForceSourceAdapter).AssemblyQualifiedName
        Dim wrapper = component.Instantiate()
        wrapper.ProvideComponentProperties()
        For Each output As IDTSOutput100 In component.OutputCollection
            Dim amount = output.OutputColumnCollection.New()
            amount.Name = "Amount"
            amount.SetDataTypeProperties(DataType.DT_NUMERIC, 0, 18, 2, 0)
            amount.ErrorRowDisposition = DTSRowDisposition.RD_IgnoreFailure
        Next
        Dim field = New XmlDocument().CreateElement("Amount")
        field.InnerText = "n/a"
        Dim results As New QueryResult() With {.done = True, .size = 1, .records = {New sObject() With {.Any = {field}}}}
        Dim source = wrapper.GetType().GetField("_component", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(wrapper)
        GetType(SalesForceSource.SalesForceSourceAdapter).GetField("_mQueryResults", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(source, results)
        Dim outputs = component.OutputCollection.Cast(Of IDTSOutput100)().ToArray()
        Dim buffers = outputs.Select(Function(o) pipe.BufferManager.CreateBuffer(o.Buffer, component)).ToArray()

        wrapper.PrimeOutput(2, outputs.Select(Function(o) o.ID).ToArray(), buffers)

        Assert.Equal(1, buffers(0).RowCount)
        Assert.Equal(0, buffers(1).RowCount)
    End Sub
End Class
