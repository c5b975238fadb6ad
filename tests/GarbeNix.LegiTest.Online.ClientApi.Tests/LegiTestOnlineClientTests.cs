using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.LegiTest.Online.ClientApi;
using Xunit;

namespace GarbeNix.LegiTest.Online.ClientApi.Tests
{
    public class LegiTestOnlineClientTests
    {
        /// <summary>Answers one request on 127.0.0.1 and records what came in.</summary>
        private sealed class OneRequestServer : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly Task _serving;

            public OneRequestServer(int status, string responseJson)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                Url = "http://127.0.0.1:" + port + "/";
                _listener.Prefixes.Add(Url);
                _listener.Start();
                _serving = Task.Run(() =>
                {
                    var context = _listener.GetContext();
                    Method = context.Request.HttpMethod;
                    PathAndQuery = context.Request.Url.PathAndQuery;
                    Authorization = context.Request.Headers["Authorization"];
                    using (var reader = new StreamReader(context.Request.InputStream))
                    {
                        Body = reader.ReadToEnd();
                    }

                    var bytes = Encoding.UTF8.GetBytes(responseJson);
                    context.Response.StatusCode = status;
                    context.Response.ContentType = "application/json";
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                });
            }

            public string Url { get; private set; }
            public string Method { get; private set; }
            public string PathAndQuery { get; private set; }
            public string Authorization { get; private set; }
            public string Body { get; private set; }

            public void Served() { _serving.Wait(TimeSpan.FromSeconds(10)); }

            public void Dispose() { _listener.Close(); }
        }

        [Fact]
        public void AnAssertIsPostedUnderItsRunAndItsIdComesBack()
        {
            using (var server = new OneRequestServer(201, "31"))
            {
                var client = new LegiTestOnlineClient(server.Url, true, Guid.NewGuid());

                var id = client.Upsert(new TestAssertModel { TestObjectRunId = 12, Pass = false, AssertName = "Row count" });

                server.Served();
                Assert.Equal(31, id);
                Assert.Equal("POST", server.Method);
                Assert.Equal("/api/v1/testRuns/12/asserts", server.PathAndQuery);
                Assert.Contains("Row count", server.Body);
            }
        }

        [Fact]
        public void AnnotationTypesAreReadFromTheService()
        {
            using (var server = new OneRequestServer(200, "[{\"name\":\"Note\",\"description\":\"A note\"}]"))
            {
                var types = new LegiTestOnlineClient(server.Url, true, Guid.NewGuid()).GetAllAnnotationTypes().ToList();

                server.Served();
                Assert.Equal("GET", server.Method);
                Assert.Equal("/api/v1/annotationTypes", server.PathAndQuery);
                Assert.Single(types);
            }
        }

        [Fact]
        public void ARejectedRequestFailsWhenPublishFailuresMustSurface()
        {
            using (var server = new OneRequestServer(400, "bad run"))
            {
                var client = new LegiTestOnlineClient(server.Url, true, Guid.NewGuid());

                var error = Assert.Throws<InvalidOperationException>(() => client.Upsert(new TestExceptionModel { TestObjectRunId = 3 }));

                server.Served();
                Assert.Contains("bad run", error.Message);
            }
        }
    }
}
