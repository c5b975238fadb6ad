// Stands in for HttpClientConnection of the SSIS managed runtime (Microsoft.SqlServer.ManagedDTS): a download
// from the URL of an HTTP connection, done with WebClient.
using System;
using System.IO;
using System.Net;

namespace Microsoft.SqlServer.Dts.Runtime
{
    public class HttpClientConnection
    {
        /// <summary>Wraps what an HTTP connection manager's AcquireConnection returned (here its URL).</summary>
        public HttpClientConnection(object innerObject)
        {
            ServerURL = innerObject as string;
        }

        public string ServerURL { get; set; }

        public void DownloadFile(string fileName, bool overwriteDestination)
        {
            if (!overwriteDestination && File.Exists(fileName))
                throw new IOException("The file \"" + fileName + "\" already exists.");
            using (var client = new WebClient())
            {
                client.DownloadFile(new Uri(ServerURL), fileName);
            }
        }
    }
}
