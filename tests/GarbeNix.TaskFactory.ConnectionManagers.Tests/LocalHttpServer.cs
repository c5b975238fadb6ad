using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Microsoft.Win32;

namespace GarbeNix.TaskFactory.ConnectionManagers.Tests
{
    /// <summary>
    /// A small HTTP listener on 127.0.0.1 that records each request and answers through a handler.
    /// </summary>
    internal sealed class LocalHttpServer : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly Func<HttpListenerRequest, HttpListenerResponse, string> _handler;

        public LocalHttpServer(Func<HttpListenerRequest, HttpListenerResponse, string> handler)
        {
            EnsureFrameworkReleaseKey();
            _handler = handler;
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            BaseUrl = "http://127.0.0.1:" + port + "/";
            _listener.Prefixes.Add(BaseUrl);
            _listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public string BaseUrl { get; private set; }

        public List<KeyValuePair<string, NameValueCollection>> Requests { get; } = new List<KeyValuePair<string, NameValueCollection>>();

        public void Dispose()
        {
            _listener.Close();
        }

        /// <summary>
        /// Common.Rest's RequestWrapper picks its request type from the .NET 4.5 release value in the
        /// registry; Mono keeps the registry in files, so the value is written there when it is missing.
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

                lock (Requests)
                {
                    Requests.Add(new KeyValuePair<string, NameValueCollection>(
                        context.Request.HttpMethod + " " + context.Request.Url.PathAndQuery, new NameValueCollection(context.Request.Headers)));
                }
                var body = _handler(context.Request, context.Response) ?? string.Empty;
                var bytes = Encoding.UTF8.GetBytes(body);
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        public static string ReadBody(HttpListenerRequest request)
        {
            using (var reader = new StreamReader(request.InputStream, request.ContentEncoding))
            {
                return reader.ReadToEnd();
            }
        }
    }
}
