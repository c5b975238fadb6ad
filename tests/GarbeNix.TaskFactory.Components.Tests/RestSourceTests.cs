using System.Collections.Generic;
using System.Linq;
using GarbeNix.TaskFactory.Components.Sources.Rest;
using GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager;
using GarbeNix.TaskFactory.ConnectionManagers.Tests;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;
using Xunit;

namespace GarbeNix.TaskFactory.Components.Tests
{
    public class RestSourceTests
    {
        [Fact]
        public void ReadsEveryPageOfAJsonApiIntoTheOutputBuffer()
        {
            var requests = new List<string>();
            using (var server = new LocalHttpServer((request, response) =>
            {
                requests.Add(request.Url.AbsolutePath + " " + request.QueryString["cursor"]);
                return request.QueryString["cursor"] == "p2"
                    ? "{\"items\":[{\"id\":3,\"name\":\"c\"}],\"next\":\"done\"}"
                    : "{\"items\":[{\"id\":1,\"name\":\"a\"},{\"id\":2,\"name\":\"b\"}],\"next\":\"p2\"}";
            }))
            {
                var h = new Harness(typeof(RestSource));
                var cm = new Microsoft.SqlServer.Dts.Runtime.Package().Connections.Add(typeof(RestConnectionManager).AssemblyQualifiedName);
                cm.ConnectionString = "ProxyPort=0";
                h.Component.RuntimeConnectionCollection["RestConnection"].ConnectionManager = cm;
                h.SetProperty("End Point", server.BaseUrl + "items");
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
        }
    }
}
