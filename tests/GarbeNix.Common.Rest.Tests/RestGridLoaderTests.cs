using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Microsoft.Win32;
using Xunit;

namespace GarbeNix.Common.Rest.Tests
{
    /// <summary>
    /// Loads grids through RestGridLoader from a small HTTP listener on 127.0.0.1.
    /// </summary>
    public sealed class RestGridLoaderTests : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _baseUrl;
        private int _requests;

        public RestGridLoaderTests()
        {
            EnsureFrameworkReleaseKey();
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            _baseUrl = "http://127.0.0.1:" + port + "/";
            _listener.Prefixes.Add(_baseUrl);
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            _listener.Close();
        }

        /// <summary>
        /// RequestWrapper picks its request type from the .NET 4.5 release value in the registry;
        /// Mono keeps the registry in files, so the value this machine's runtime stands for is
        /// written there when it is missing.
        /// </summary>
        private static void EnsureFrameworkReleaseKey()
        {
            using (var key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"))
            {
                if (key.GetValue("Release") == null)
                {
                    key.SetValue("Release", 528040);
                }
            }
        }

        private void Serve()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }

                string body;
                var path = context.Request.Url.AbsolutePath;
                if (++_requests > 10)
                {
                    // A reader that keeps paging gets an error instead of endless pages.
                    context.Response.StatusCode = 500;
                    context.Response.Close();
                    continue;
                }

                if (path == "/json")
                {
                    body = context.Request.QueryString["cursor"] == "p2"
                        ? "{\"items\":[{\"id\":3,\"name\":\"c\"}],\"next\":\"\"}"
                        : "{\"items\":[{\"id\":1,\"name\":\"a\"},{\"id\":2,\"name\":\"b\"}],\"next\":\"p2\"}";
                }
                else if (path == "/lastempty")
                {
                    body = context.Request.QueryString["cursor"] == "p2"
                        ? "{\"items\":[],\"next\":\"\"}"
                        : "{\"items\":[{\"id\":1,\"name\":\"a\"}],\"next\":\"p2\"}";
                }
                else if (path == "/repeat")
                {
                    // The last page names its own cursor again instead of the finished value.
                    body = context.Request.QueryString["cursor"] == "p2"
                        ? "{\"items\":[{\"id\":2,\"name\":\"b\"}],\"next\":\"p2\"}"
                        : "{\"items\":[{\"id\":1,\"name\":\"a\"}],\"next\":\"p2\"}";
                }
                else if (path == "/range")
                {
                    body = context.Request.Headers["Range"] ?? "";
                }
                else
                {
                    body = "<root><item id=\"1\"><name>a</name></item><item id=\"2\"><name>b</name></item></root>";
                }

                var bytes = Encoding.UTF8.GetBytes(body);
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        [Fact]
        public void JsonPagesAreUnpackedIntoOneGrid()
        {
            var columns = new[]
            {
                new RestColumn { Name = "Id", DataType = typeof(int), TokenPath = "id" },
                new RestColumn { Name = "Name", DataType = typeof(string), TokenPath = "name" },
            };

            using (var grid = RestGridLoader.LoadGrid(new BasicRestConnection(), _baseUrl + "json", null, null, columns,
                                                      WebRequestMethod.Get, ApiReturnFormat.Json, "items", "next", "cursor", "", false))
            {
                Assert.Equal(new[] { "Id", "Name" }, new[] { grid.ColumnName(0), grid.ColumnName(1) });
                Assert.Equal(new object[] { 1, 2, 3 }, grid.Select(r => r[0]).ToArray());
                Assert.Equal(new object[] { "a", "b", "c" }, grid.Select(r => r[1]).ToArray());
            }
        }

        [Fact]
        public void AnEmptyLastPageEndsTheGrid()
        {
            var columns = new[] { new RestColumn { Name = "Id", DataType = typeof(int), TokenPath = "id" } };

            using (var grid = RestGridLoader.LoadGrid(new BasicRestConnection(), _baseUrl + "lastempty", null, null, columns,
                                                      WebRequestMethod.Get, ApiReturnFormat.Json, "items", "next", "cursor", "", false))
            {
                Assert.Equal(new object[] { 1 }, grid.Select(r => r[0]).ToArray());
            }
        }

        [Fact]
        public void ARepeatedCursorEndsThePaging()
        {
            var columns = new[] { new RestColumn { Name = "Id", DataType = typeof(int), TokenPath = "id" } };

            using (var grid = RestGridLoader.LoadGrid(new BasicRestConnection(), _baseUrl + "repeat", null, null, columns,
                                                      WebRequestMethod.Get, ApiReturnFormat.Json, "items", "next", "cursor", "done", false))
            {
                Assert.Equal(new object[] { 1, 2 }, grid.Select(r => r[0]).ToArray());
            }
        }

        [Fact]
        public void ARangeHeaderIsSentWithTheRequest()
        {
            var headers = new[] { new RestRequestHeader("Range", "bytes=0-99") };

            Assert.Equal("bytes=0-99", new BasicRestConnection().GetApiWebRequestString(WebRequestMethod.Get, _baseUrl + "range", null, null, headers));
        }

        [Fact]
        public void XmlElementsAndAttributesAreUnpackedIntoAGrid()
        {
            var columns = new[]
            {
                new RestColumn { Name = "Id", DataType = typeof(int), TokenPath = "@id" },
                new RestColumn { Name = "Name", DataType = typeof(string), TokenPath = "name" },
            };

            using (var grid = RestGridLoader.LoadGrid(new BasicRestConnection(), _baseUrl + "xml", null, null, columns,
                                                      WebRequestMethod.Get, ApiReturnFormat.Xml, "/root/item", null, null, null, false))
            {
                Assert.Equal(new object[] { 1, 2 }, grid.Select(r => r[0]).ToArray());
                Assert.Equal(new object[] { "a", "b" }, grid.Select(r => r[1]).ToArray());
            }
        }
    }
}
