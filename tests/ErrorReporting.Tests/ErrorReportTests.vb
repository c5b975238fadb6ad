Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading.Tasks
Imports ErrorReporting.ErrorReportService

Public Class ErrorReportTests

    <Fact>
    Public Sub SubmitErrorPostsTheMessageAndReturnsTheServiceReply()
        Dim port As Integer = New Random().Next(20000, 40000)
        Dim prefix As String = "http://127.0.0.1:" & port & "/"
        Using listener As New HttpListener()
            listener.Prefixes.Add(prefix)
            listener.Start()
            Dim requestBody As String = Nothing
            Dim soapAction As String = Nothing
            Dim server As Task = Task.Run(Sub()
                                              Dim context As HttpListenerContext = listener.GetContext()
                                              soapAction = context.Request.Headers("SOAPAction")
                                              Using reader As New StreamReader(context.Request.InputStream)
                                                  requestBody = reader.ReadToEnd()
                                              End Using
                                              Dim reply As Byte() = Encoding.UTF8.GetBytes(
                                                  "<?xml version=""1.0"" encoding=""utf-8""?>" &
                                                  "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                                                  "<SubmitErrorResponse xmlns=""http://tempuri.org/""><SubmitErrorResult>http://127.0.0.1/solution/42</SubmitErrorResult></SubmitErrorResponse>" &
                                                  "</soap:Body></soap:Envelope>")
                                              context.Response.ContentType = "text/xml; charset=utf-8"
                                              context.Response.OutputStream.Write(reply, 0, reply.Length)
                                              context.Response.Close()
                                          End Sub)

            Dim client As New ErrorReport()
            client.Url = prefix & "ErrorReport.asmx"
            Dim result As String = client.SubmitError(New ErrorMessage() With {.Product = "App", .ErrorMessage1 = "Disk full"})
            server.Wait(5000)

            Assert.Equal("http://127.0.0.1/solution/42", result)
            Assert.Contains("http://tempuri.org/SubmitError", soapAction)
            Assert.Contains("<ErrorMessage>Disk full</ErrorMessage>", requestBody)
        End Using
    End Sub

End Class
