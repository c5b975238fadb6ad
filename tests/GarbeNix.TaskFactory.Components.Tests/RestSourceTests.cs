using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using GarbeNix.TaskFactory.Components.Sources.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Microsoft.Win32;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class RestSourceTests
    {
        [Fact]
        public void ReadsEveryPageOfAJsonApiIntoTheOutputBuffer()
        {
            // Common.Rest picks its request type from the .NET release value, which Mono's file registry lacks.
            using (var key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"))
            {
                if (key.GetValue("Release") == null) key.SetValue("Release", 528040);
            }
            var requests = new List<string>();
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var url = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
            probe.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add(url);
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    HttpListenerContext context;
                    try { context = listener.GetContext(); } catch (Exception) { return; }
                    requests.Add(context.Request.Url.AbsolutePath + " " + context.Request.QueryString["cursor"]);
                    var body = Encoding.UTF8.GetBytes(context.Request.QueryString["cursor"] == "p2"
                        ? "{\"items\":[{\"id\":3,\"name\":\"c\"}],\"next\":\"done\"}"
                        : "{\"items\":[{\"id\":1,\"name\":\"a\"},{\"id\":2,\"name\":\"b\"}],\"next\":\"p2\"}");
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                }
            }) { IsBackground = true }.Start();
            try
            {
                var h = new Harness(typeof(RestSource));
                var cm = new Microsoft.SqlServer.Dts.Runtime.Package().Connections.Add(typeof(RestConnectionManager).AssemblyQualifiedName);
                cm.ConnectionString = "ProxyPort=0";
                h.Component.RuntimeConnectionCollection["RestConnection"].ConnectionManager = cm;
                h.SetProperty("End Point", url + "items");
                h.SetProperty("Root Token Path", "items");
                h.SetProperty("Result Set Cursor Token Path", "next");
                h.SetProperty("Cursor Query String Parameter", "cursor");
                h.SetProperty("Result Set Cursor Finished Value", "done");
                h.AddOutputColumn(0, "id", DataType.DT_I8, 0, "Token Path", "id");
                h.AddOutputColumn(0, "name", DataType.DT_WSTR, 10, "Token Path", "name");

                h.Wrapper.AcquireConnections(null);
                h.Wrapper.PreExecute();
                var buffer = h.Prime(0);

                Assert.Equal(new[] { "/items ", "/items p2" }, requests);
                Assert.Equal(3, buffer.RowCount);
                Assert.Equal(new object[] { 1L, 2L, 3L }, new[] { 0, 1, 2 }.Select(r => buffer.GetValue(r, 0)));
                Assert.Equal("c", buffer.GetValue(2, 1));
                Assert.True(buffer.EndOfRowset);
            }
            finally
            {
                listener.Close();
            }
        }
    }
}
