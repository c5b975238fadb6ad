using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using Xunit;

// The tests capture the example's console output, which is one for the process: run them one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SsisHost.Tests
{
    public class RunConnectionTests
    {
        private static (int code, string output) Run(params string[] args)
        {
            var output = new StringWriter();
            var console = Console.Out;
            Console.SetOut(output);
            try { return (Program.Main(args), output.ToString()); }
            finally { Console.SetOut(console); }
        }

        private static string Built(string file) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file);

        /// <summary>The Rest connection manager is configured from the command line and logs in at AcquireConnection.</summary>
        [Fact]
        public void Rest_AcquireConnection_LogsInAtTheConfiguredUrl()
        {
            var socket = new TcpListener(IPAddress.Loopback, 0);
            socket.Start();
            int port = ((IPEndPoint)socket.LocalEndpoint).Port;
            socket.Stop();
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            var served = Task.Run(() =>
            {
                var context = listener.GetContext();
                using (var writer = new StreamWriter(context.Response.OutputStream)) writer.Write("token-ok");
                return context.Request.HttpMethod + " " + context.Request.Url.PathAndQuery;
            });
            try
            {
                var (code, output) = Run("run-connection", Built("GarbeNix.TaskFactory.ConnectionManagers140.dll"),
                    "GarbeNix.TaskFactory.ConnectionManagers.RestConnectionManager.RestConnectionManager",
                    "UserName=ann", "RestAuthenticationUrl=http://127.0.0.1:" + port + "/login?user={UserName}");

                Assert.Equal(0, code);
                Assert.Contains("Validate: Success", output);
                Assert.Contains("AcquireConnection: GarbeNix.TaskFactory.ConnectionManagers.RestConnection.RestConnection", output);
                Assert.True(served.Wait(5000));
                Assert.Equal("POST /login?user=ann", served.Result);
            }
            finally { listener.Close(); }
        }

        /// <summary>The SFTP connection manager validates once a connection type is set, and hands out its connection object.</summary>
        [Fact]
        public void Sftp_ValidatesAndHandsOutItsConnection()
        {
            string assembly = Built("ZENMEFEN.TaskFactory140.dll");
            const string type = "ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager";

            var (code, output) = Run("run-connection", assembly, type, "Host=127.0.0.1", "Port=22");
            Assert.Equal(1, code);
            Assert.Contains("A connection type has not been selected.", output);

            (code, output) = Run("run-connection", assembly, type, "ConnectionType=SFTP__SSH_FTP", "Host=127.0.0.1", "Port=22");
            Assert.Equal(0, code);
            Assert.Contains("Validate: Success", output);
            Assert.Matches("AcquireConnection: ZENMEFEN\\.TaskFactory\\..*SFTPConnection", output);
        }
    }
}
