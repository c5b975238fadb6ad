using System;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using GarbeNix.LegiTest.Online.ClientApi;
using Xunit;

namespace GarbeNix.LegiTest.Online.ClientApi.Tests
{
    public class ReadHistoricalResultTests
    {
        [Fact]
        public void AResultBetweenTwoTimesAsksForTheMostRecentRunInThatRange()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var url = "http://127.0.0.1:" + ((IPEndPoint)probe.LocalEndpoint).Port + "/";
            probe.Stop();
            using (var listener = new HttpListener())
            {
                listener.Prefixes.Add(url);
                listener.Start();
                var query = Task.Run(() =>
                {
                    var context = listener.GetContext();
                    var bytes = Encoding.UTF8.GetBytes("{}");
                    context.Response.ContentType = "application/json";
                    context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                    context.Response.Close();
                    return context.Request.Url.Query;
                });
                var id = Guid.NewGuid();
                var from = new DateTime(2024, 1, 1, 0, 0, 0, DateTimeKind.Utc);
                var to = from.AddDays(1);

                new LegiTestOnlineClient(url, true, Guid.NewGuid()).ReadHistoricalResult(id, from, to);

                Assert.True(query.Wait(TimeSpan.FromSeconds(10)));
                Assert.Equal("?numberOfRunsAgo=0&earliestEndTimeTicks=" + from.Ticks + "&latestEndTimeTicks=" + to.Ticks, query.Result);
            }
        }
    }
}
