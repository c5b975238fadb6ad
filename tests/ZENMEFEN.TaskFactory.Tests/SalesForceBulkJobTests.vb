Imports System.Net
Imports System.Net.Sockets
Imports ZENMEFEN.TaskFactory.SalesForceDestination

''' <summary>
''' The bulk job's requests through a proxy on this machine, which answers each request in turn:
''' no SalesForce account is reached here.
''' </summary>
Public Class SalesForceBulkJobTests

    Private Const JobInfo As String = "<jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload""><id>750A</id><state>{0}</state></jobInfo>"

    <Fact>
    Public Sub Close_SendsTheCloseRequestThroughTheJobsProxy()
        Dim requests As New List(Of String)
        Dim job As New SalesForceBulkJob("session", "http://bulk.invalid", New WebProxy("127.0.0.1", Answer(requests, String.Format(JobInfo, "Open"), String.Format(JobInfo, "Closed"))))
        job.InitalizeBulkJob(Enums.SalesForceActionTypesEnum.Insert, "Account", {"Name"}, Nothing)

        job.Close()

        Assert.False(job.IsOpen())
        Assert.Equal({"POST http://bulk.invalid.salesforce.com/services/async/36.0/job", "POST http://bulk.invalid.salesforce.com/services/async/36.0/job/750A"}, requests)
    End Sub

    <Fact>
    Public Sub InitalizeBulkJob_ThrowsWhenTheAnswerIsNoHttpResponse()
        Dim job As New SalesForceBulkJob("session", "http://bulk.invalid", New WebProxy("127.0.0.1", Answer(New List(Of String), {Nothing})))

        Assert.Throws(Of WebException)(Sub() job.InitalizeBulkJob(Enums.SalesForceActionTypesEnum.Insert, "Account", {"Name"}, Nothing))
        Assert.False(job.IsOpen())
    End Sub

    ''' <summary>Listens on a free port and answers one request per body with 200 and that body, or with no HTTP at all where the body is Nothing.</summary>
    Private Shared Function Answer(ByVal requests As List(Of String), ByVal ParamArray bodies As String()) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Threading.Tasks.Task.Run(
            Sub()
                For Each body In bodies
                    Using client = listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream())
                        Dim line = reader.ReadLine()
                        requests.Add(line.Substring(0, line.LastIndexOf(" "c)))
                        Dim length = 0
                        Do
                            line = reader.ReadLine()
                            If line.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then length = Integer.Parse(line.Substring(15).Trim())
                        Loop Until line.Length = 0
                        reader.ReadBlock(New Char(length - 1) {}, 0, length)
                        Dim reply = Text.Encoding.UTF8.GetBytes(If(body Is Nothing, "Hello" & vbCrLf & vbCrLf, String.Format("HTTP/1.1 200 OK{0}Content-Type: application/xml{0}Content-Length: {1}{0}Connection: close{0}{0}{2}", vbCrLf, Text.Encoding.UTF8.GetByteCount(body), body)))
                        client.GetStream().Write(reply, 0, reply.Length)
                    End Using
                Next
                listener.Stop()
            End Sub)
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function
End Class
