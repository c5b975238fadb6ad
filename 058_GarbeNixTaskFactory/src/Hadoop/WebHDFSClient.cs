using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using GarbeNix.TaskFactory.Hadoop.FilesContracts;
using Newtonsoft.Json.Linq;

namespace GarbeNix.TaskFactory.Hadoop.WebClient.WebHDFSClient
{
    /// <summary>
    /// A client of the Hadoop WebHDFS REST API (http://host:port/webhdfs/v1/path?op=...&amp;user.name=...).
    /// </summary>
    public class WebHDFSClient
    {
        private const string ApiPrefix = "/webhdfs/v1";

        private readonly Uri _server;
        private readonly string _userName;
        private string _baseUrl;

        public WebHDFSClient(Uri server, string userName)
        {
            if (server == null)
            {
                throw new ArgumentNullException("server");
            }
            _server = server;
            _userName = userName;
        }

        /// <summary>
        /// Works out the API root from the server address; an address that already ends in /webhdfs/v1 is
        /// taken as it is.
        /// </summary>
        public void Connect()
        {
            var root = _server.GetLeftPart(UriPartial.Path).TrimEnd('/');
            _baseUrl = root.EndsWith(ApiPrefix, StringComparison.OrdinalIgnoreCase) ? root : root + ApiPrefix;
        }

        public string GetHomeDirectory()
        {
            var answer = JObject.Parse(Send("GET", "/", "GETHOMEDIRECTORY", null));
            return (string)answer["Path"];
        }

        public DirectoryListing GetDirectoryStatus(string path)
        {
            var answer = JObject.Parse(Send("GET", path, "LISTSTATUS", null));
            var statuses = answer["FileStatuses"]["FileStatus"].ToObject<List<FileStatus>>();
            return new DirectoryListing(path, statuses);
        }

        public bool CreateDirectory(string path)
        {
            return ReadBoolean(Send("PUT", path, "MKDIRS", null));
        }

        public bool DeleteDirectory(string path)
        {
            return DeleteDirectory(path, true);
        }

        public bool DeleteDirectory(string path, bool recursive)
        {
            return ReadBoolean(Send("DELETE", path, "DELETE", "recursive=" + (recursive ? "true" : "false")));
        }

        /// <summary>
        /// Opens a file for reading (OPEN); the name node's redirect to a data node is followed.
        /// </summary>
        public Stream OpenFileStream(string path)
        {
            var request = CreateRequest("GET", BuildUrl(path, "OPEN", null));
            request.AllowAutoRedirect = true;
            var response = GetResponse(request);
            return response.GetResponseStream();
        }

        public string CreateFile(string localPath, string remotePath)
        {
            using (var content = File.OpenRead(localPath))
            {
                return CreateFile(content, remotePath);
            }
        }

        /// <summary>
        /// Writes a file (CREATE): the name node answers 307 with the data node address, where the content
        /// goes. Returns the address of the file written.
        /// </summary>
        public string CreateFile(Stream content, string remotePath)
        {
            var first = CreateRequest("PUT", BuildUrl(remotePath, "CREATE", "overwrite=true"));
            first.AllowAutoRedirect = false;
            string location;
            using (var response = GetResponse(first))
            {
                location = response.Headers[HttpResponseHeader.Location];
            }
            if (string.IsNullOrEmpty(location))
            {
                throw new WebException("The WebHDFS server did not give the data node address for " + remotePath);
            }

            var second = CreateRequest("PUT", location);
            second.ContentType = "application/octet-stream";
            using (var body = second.GetRequestStream())
            {
                content.CopyTo(body);
            }
            using (var response = GetResponse(second))
            {
                return response.Headers[HttpResponseHeader.Location] ?? location;
            }
        }

        private string Send(string method, string path, string operation, string extra)
        {
            var request = CreateRequest(method, BuildUrl(path, operation, extra));
            using (var response = GetResponse(request))
            using (var reader = new StreamReader(response.GetResponseStream()))
            {
                return reader.ReadToEnd();
            }
        }

        private string BuildUrl(string path, string operation, string extra)
        {
            if (_baseUrl == null)
            {
                Connect();
            }
            var relative = string.IsNullOrEmpty(path) ? "/" : (path.StartsWith("/", StringComparison.Ordinal) ? path : "/" + path);
            var encoded = string.Join("/", relative.Split('/').Select(Uri.EscapeDataString).ToArray());
            var url = string.Format(CultureInfo.InvariantCulture, "{0}{1}?op={2}", _baseUrl, encoded, operation);
            if (!string.IsNullOrEmpty(_userName))
            {
                url += "&user.name=" + Uri.EscapeDataString(_userName);
            }
            if (!string.IsNullOrEmpty(extra))
            {
                url += "&" + extra;
            }
            return url;
        }

        private static HttpWebRequest CreateRequest(string method, string url)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.Method = method;
            return request;
        }

        /// <summary>
        /// Returns the response; an error answer is raised with the RemoteException message of the server.
        /// </summary>
        private static HttpWebResponse GetResponse(HttpWebRequest request)
        {
            try
            {
                return (HttpWebResponse)request.GetResponse();
            }
            catch (WebException ex)
            {
                var response = ex.Response as HttpWebResponse;
                if (response == null)
                {
                    throw;
                }
                if ((int)response.StatusCode == 307)
                {
                    return response;
                }
                string message = ex.Message;
                try
                {
                    using (var reader = new StreamReader(response.GetResponseStream()))
                    {
                        var remote = JObject.Parse(reader.ReadToEnd())["RemoteException"];
                        if (remote != null)
                        {
                            message = (string)remote["message"];
                        }
                    }
                }
                catch (Exception)
                {
                    // The answer carries no RemoteException; the HTTP error stays the message.
                }
                throw new WebException(message, ex, ex.Status, response);
            }
        }

        private static bool ReadBoolean(string answer)
        {
            return (bool)JObject.Parse(answer)["boolean"];
        }
    }
}
