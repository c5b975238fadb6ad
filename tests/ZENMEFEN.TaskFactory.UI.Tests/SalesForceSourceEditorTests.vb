Imports System.Reflection
Imports ZENMEFEN.TaskFactory.SalesForce.Service

''' <summary>
''' The SalesForce.com Source editor's preview: the rows a query returns, as the server's partner API gives
''' them, turned into the table that the preview grid shows.
''' </summary>
Public Class SalesForceSourceEditorTests

    ''' <summary>One record whose fields are the given partner API elements.</summary>
    Private Shared Function Record(ByVal fields As String) As sObject
        Dim document As New Xml.XmlDocument()
        document.LoadXml("<record xmlns:sf=""urn:sobject.partner.soap.sforce.com"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">" & fields & "</record>")
        Return New sObject() With {.type = "Contact", .Any = document.DocumentElement.ChildNodes.OfType(Of Xml.XmlElement)().ToArray()}
    End Function

    ''' <summary>The table the preview builds from one batch of rows that the server has finished sending.</summary>
    Private Shared Function PreviewTable(ByVal query As String, ByVal ParamArray records As sObject()) As DataTable
        Dim result As New QueryResult() With {.done = True, .size = records.Length, .records = records}
        Using form As New ZENMEFEN.TaskFactory.SalesForceSource.UI.SalesForceSourceForm(Nothing, Nothing, Nothing, Nothing)
            Dim build = GetType(ZENMEFEN.TaskFactory.SalesForceSource.UI.SalesForceSourceForm).GetMethod("GetDataTableFromStatement", BindingFlags.Instance Or BindingFlags.NonPublic)
            Try
                Return DirectCast(build.Invoke(form, New Object() {Nothing, 10, query, result}), DataTable)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Using
    End Function

    <Fact>
    Public Sub PreviewShowsARelationshipFieldThatIsEmptyOnTheFirstRecordButFilledOnALaterOne()
        Dim table = PreviewTable("SELECT Id, Account.Name FROM Contact",
            Record("<sf:Id>0031</sf:Id><sf:Account xsi:nil=""true""/>"),
            Record("<sf:Id>0032</sf:Id><sf:Account xsi:type=""sf:sObject""><sf:type>Account</sf:type><sf:Id xsi:nil=""true""/><sf:Name>Acme</sf:Name></sf:Account>"))

        Assert.Equal(2, table.Rows.Count)
        Assert.Equal("0032", table.Rows(1)("Id"))
        Assert.Equal("Acme", table.Rows(1)("Account.Name"))
    End Sub

End Class
