using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
using Xunit;

namespace GarbeNix.TaskFactory.ConnectionManagers.Tests
{
    /// <summary>
    /// The Hadoop WebHDFS connection manager against a listener on 127.0.0.1.
    /// </summary>
    public class HadoopConnectionManagerTests
    {
        [Fact]
        public void HadoopConnectionManager_FailedFirstConnect_IsNotKeptForLaterAcquires()
        {
            var homeDirectory = string.Empty;
            using (var server = new LocalHttpServer((request, response) =>
                request.QueryString["op"] == "GETHOMEDIRECTORY"
                    ? "{\"Path\":\"" + homeDirectory + "\"}"
                    : "{\"FileStatuses\":{\"FileStatus\":[{\"pathSuffix\":\"a.csv\",\"type\":\"FILE\",\"length\":12}]}}"))
            {
                var manager = new HadoopConnectionManager { ServerHost = server.BaseUrl, UserName = "hdfs" };

                // The first sign-in finds no home directory, so that connection is not connected.
                var first = (IHadoopConnection)manager.AcquireConnection(null);
                Assert.ThrowsAny<System.Exception>(() => first.GetDirectoryFiles("/data"));

                homeDirectory = "/user/hdfs";
                var second = (IHadoopConnection)manager.AcquireConnection(null);

                Assert.Equal("a.csv", Assert.Single(second.GetDirectoryFiles("/data").Files).PathSuffix);
            }
        }
    }
}
