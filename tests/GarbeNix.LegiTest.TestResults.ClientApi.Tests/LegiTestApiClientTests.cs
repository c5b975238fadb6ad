using System;
using System.Collections.Generic;
using System.IO;
using System.Linq.Expressions;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.HostIntegration;
using GarbeNix.LegiTest.HostIntegration.Models;
using GarbeNix.LegiTest.TestResults.ClientApi;
using Xunit;

namespace GarbeNix.LegiTest.TestResults.ClientApi.Tests
{
    public class LegiTestApiClientTests
    {
        /// <summary>Answers one request on 127.0.0.1 with the given JSON and records what came in.</summary>
        private sealed class OneRequestServer : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();
            private readonly Task _serving;

            public OneRequestServer(string responseJson)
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
                    using (var reader = new StreamReader(context.Request.InputStream))
                    {
                        Body = reader.ReadToEnd();
                    }

                    var bytes = Encoding.UTF8.GetBytes(responseJson);
                    context.Response.ContentType = "application/json";
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                });
            }

            public string Url { get; private set; }
            public string Method { get; private set; }
            public string PathAndQuery { get; private set; }
            public string Body { get; private set; }

            public void Served() { _serving.Wait(TimeSpan.FromSeconds(10)); }

            public void Dispose() { _listener.Close(); }
        }

        private sealed class Parameters : IParameterProvider
        {
            private readonly Dictionary<string, object> _values;

            public Parameters(Dictionary<string, object> values) { _values = values; }

            public T GetTypedParameter<T>(string parameterName, T defaultValue)
            {
                object value;
                return _values.TryGetValue(parameterName, out value) ? (T)value : defaultValue;
            }

            public T GetTypedParameter<T>(Guid elementUniqueId, Expression<Func<T>> property) { throw new NotSupportedException(); }
            public T GetTypedParameter<T>(Guid elementUniqueId, string propertyName, T defaultValue) { throw new NotSupportedException(); }
            public bool IsParameterized(Guid elementUniqueId) { return false; }
            public string ExpandParametersAndEnvironmentVariables(string value) { return value; }
            public void SetResourcesSource(IDictionary<string, object> resources) { }
        }

        [Fact]
        public void AnAssertIsPutToTheResultsServerAndItsIdComesBack()
        {
            using (var server = new OneRequestServer("42"))
            {
                var client = new LegiTestApiClient(server.Url, true);

                var id = client.Upsert(new TestAssertModel { TestObjectRunId = 7, Pass = true, AssertName = "Rows match" });

                server.Served();
                Assert.Equal(42, id);
                Assert.Equal("PUT", server.Method);
                Assert.Equal("/api/LegiTest/TestAsserts/UpsertTestAssert", server.PathAndQuery);
                Assert.Contains("\"TestObjectRunId\":7", server.Body);
                Assert.Contains("\"AssertName\":\"Rows match\"", server.Body);
            }
        }

        [Fact]
        public void ConnectivityHoldsOnlyForAServerThatNamesItselfLegiTest()
        {
            using (var server = new OneRequestServer("\"LegiTest Server 2017\""))
            {
                Assert.True(new LegiTestApiClient(server.Url, false).VerifyConnectivity());
                server.Served();
                Assert.Equal("GET", server.Method);
                Assert.Equal("/api/LegiTest/Identity", server.PathAndQuery);
            }
        }

        [Fact]
        public void TheInertClientIsChosenWhenNoServerIsSetAndTheRestClientWhenOneIs()
        {
            Assert.IsType<InertApiClient>(ApiClientFactory.Create(null, false));
            Assert.IsType<InertApiClient>(ApiClientFactory.Create(new Parameters(new Dictionary<string, object>
            {
                { ApiClientParameters.PublishResultsParameterName, true },
                { ApiClientParameters.ServerUrlParameterName, " " }
            }), false));
            Assert.IsType<LegiTestApiClient>(ApiClientFactory.Create(new Parameters(new Dictionary<string, object>
            {
                { ApiClientParameters.PublishResultsParameterName, true },
                { ApiClientParameters.ServerUrlParameterName, "http://127.0.0.1:1/" }
            }), false));
        }
    }
}
