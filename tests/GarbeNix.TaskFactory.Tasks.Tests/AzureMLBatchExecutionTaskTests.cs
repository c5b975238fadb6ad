using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
using GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;

namespace GarbeNix.TaskFactory.Tasks.Tests
{
    /// <summary>
    /// Runs the Azure ML Batch Execution task through Execute against a batch service on 127.0.0.1; the licence check
    /// sits in Validate, so the tests start behind it.
    /// </summary>
    public class AzureMLBatchExecutionTaskTests : IDisposable
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly List<string> _requests = new List<string>();
        private readonly string _baseUrl;

        public AzureMLBatchExecutionTaskTests()
        {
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

        /// <summary>
        /// Submitting gives job "job1"; its status stays Running.
        /// </summary>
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
                var request = context.Request.HttpMethod + " " + context.Request.Url.AbsolutePath;
                lock (_requests) _requests.Add(request);
                var body = request == "POST /jobs" ? "\"job1\"" : request == "GET /jobs/job1" ? "{\"StatusCode\":\"Running\"}" : string.Empty;
                var bytes = Encoding.UTF8.GetBytes(body);
                context.Response.ContentLength64 = bytes.Length;
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
        }

        private class Events : IDTSComponentEvents
        {
            public readonly List<string> Errors = new List<string>();
            public bool FireError(int errorCode, string subComponent, string description, string helpFile, int helpContext) { Errors.Add(description); return false; }
            public void FireWarning(int warningCode, string subComponent, string description, string helpFile, int helpContext) { }
            public void FireInformation(int informationCode, string subComponent, string description, string helpFile, int helpContext, ref bool fireAgain) { }
            public void FireProgress(string progressDescription, int percentComplete, int progressCountLow, int progressCountHigh, string subComponent, ref bool fireAgain) { }
            public void FireCustomEvent(string eventName, string eventText, ref object[] arguments, string subComponent, ref bool fireAgain) { }
            public bool FireQueryCancel() { return false; }
            public void FireBreakpointHit(BreakpointTarget breakpointTarget) { }
        }

        [Fact]
        public void Execute_JobStillRunningAtTheTimeout_DeletesTheJobAndFails()
        {
            var package = new Package();
            var connection = package.Connections.Add(typeof(AzureStorageConnectionManager).AssemblyQualifiedName);
            var storage = (AzureStorageConnectionManager)connection.InnerObject;
            storage.AccountName = "account";
            storage.AccountKey = "key";
            var task = new AzureMLBatchExecutionTask
            {
                ConnectionManagerId = connection.ID,
                StorageContainer = "container",
                InputFile = "input.csv",
                OutputFile = "output.csv",
                OutputName = "output1",
                BaseWebServiceUrl = _baseUrl + "jobs",
                WebServiceApiKey = "api-key",
                JobTimeout = 1,
            };
            var events = new Events();

            var result = task.Execute(package.Connections, null, events, null, null);

            Assert.Equal(DTSExecResult.Failure, result);
            Assert.Equal("Job job1 timed out.", Assert.Single(events.Errors));
            lock (_requests) Assert.Contains("DELETE /jobs/job1", _requests);
        }
    }
}
