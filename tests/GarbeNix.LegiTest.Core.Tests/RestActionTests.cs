using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using GarbeNix.Common.Rest;
using GarbeNix.LegiTest.Core.Assets;
using GarbeNix.LegiTest.Core.Helper;
using Microsoft.Win32;
using Xunit;

namespace GarbeNix.LegiTest.Core.Tests
{
    /// <summary>
    /// The run-time calls that the REST scalar and grid actions generate, with the connection of a basic REST
    /// connection asset, against a listener on 127.0.0.1.
    /// </summary>
    public sealed class RestActionTests : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _baseUrl;

        public RestActionTests()
        {
            // RequestWrapper reads the .NET 4.5 release value; Mono keeps the registry in files.
            using (var key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"))
            {
                if (key.GetValue("Release") == null) key.SetValue("Release", 528040);
            }

            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            _baseUrl = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
            probe.Stop();
            _listener.Prefixes.Add(_baseUrl);
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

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

                var body = context.Request.Headers["X-Tenant"] == "north"
                    ? "{\"total\":42,\"orders\":[{\"id\":1,\"city\":\"Oslo\"},{\"id\":2,\"city\":\"Bergen\"}]}"
                    : "{}";
                var bytes = Encoding.UTF8.GetBytes(body);
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        [Fact]
        public void ScalarAndGridActionsReadTheEndpoint()
        {
            var connection = new BasicRestConnectionAsset().GetConnection();
            var headers = new List<RestRequestHeader> { new RestRequestHeader { Name = "X-Tenant", Value = "north" } };

            var total = RestGridLoader.ExecuteScalar(connection, _baseUrl + "orders", null, null, WebRequestMethod.Get, ApiReturnFormat.Json, "total", headers);
            var columns = new List<RestColumn>
            {
                new RestColumn { Name = "Id", DataType = typeof(int), TokenPath = "id" },
                new RestColumn { Name = "City", DataType = typeof(string), TokenPath = "city" },
            };
            using (var grid = RestGridHelper.LoadGrid(connection, _baseUrl + "orders", null, null, columns, WebRequestMethod.Get,
                       ApiReturnFormat.Json, "orders", null, null, null, false, headers, null))
            {
                Assert.Equal(42L, Convert.ToInt64(total));
                Assert.Equal(new object[] { 1, 2 }, grid.Select(r => r[0]).ToArray());
                Assert.Equal(new object[] { "Oslo", "Bergen" }, grid.Select(r => r[1]).ToArray());
            }
        }
    }
}
