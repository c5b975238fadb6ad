using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GarbeNix.DocxPressConnector.Helper;
using GarbeNix.DocxPressConnector.Properties;
using Xunit;

namespace GarbeNix.DocxPressConnector.Tests
{
    /// <summary>
    /// The connection test of the settings view against a small documentation server on 127.0.0.1.
    /// </summary>
    public class ConnectionTesterTests
    {
        [Fact]
        public void HostThatNamesItsDataServiceGivesAConfiguration()
        {
            using (var server = new LocalServer())
            {
                server.Answers["/api/DocxPress/settings/dataservices"] = "\"" + server.Address + "data\"";
                server.Answers["/data/identification/featureId"] = "\"588421b3-9b34-4daa-902c-fd945f77c88d\"";

                var result = ConnectionTester.TestConnection(server.Address.TrimEnd('/'));

                Assert.True(result.IsValid, string.Join("; ", result.ErrorMessages));
                Assert.Equal(new Uri(server.Address + "data"), result.Configuration.DataServicesUri);
            }
        }

        [Fact]
        public void HostWithoutTheSettingFallsBackAndReportsAnotherService()
        {
            using (var server = new LocalServer())
            {
                var result = ConnectionTester.TestConnection(server.Address.TrimEnd('/'));

                Assert.False(result.IsValid);
                Assert.Equal(Strings.SetupControlViewModel_The_specified_data_services_URL_did_not_point_to_a_DOC_xPress_Server_data_service_, Assert.Single(result.ErrorMessages));
                Assert.Contains("/api/DocxPress/settings/dataservices", server.Requests);
                Assert.Contains("/DocxPressServerDataServices//identification/featureId", server.Requests);
            }
        }

        /// <summary>Answers GETs from a table of paths; any other path is 404.</summary>
        private sealed class LocalServer : IDisposable
        {
            private readonly HttpListener _listener = new HttpListener();

            public LocalServer()
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                Address = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
                probe.Stop();
                _listener.Prefixes.Add(Address);
                _listener.Start();
                Task.Run(() => Serve());
            }

            public string Address { get; private set; }

            public Dictionary<string, string> Answers { get; } = new Dictionary<string, string>();

            public List<string> Requests { get; } = new List<string>();

            public void Dispose()
            {
                _listener.Close();
            }

            private void Serve()
            {
                while (_listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = _listener.GetContext(); }
                    catch (Exception) { return; }

                    var path = context.Request.RawUrl;
                    lock (Requests) Requests.Add(path);
                    string body;
                    if (Answers.TryGetValue(path, out body))
                    {
                        var bytes = Encoding.UTF8.GetBytes(body);
                        context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    }
                    else
                    {
                        context.Response.StatusCode = 404;
                    }

                    context.Response.Close();
                }
            }
        }
    }
}
