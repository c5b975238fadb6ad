using System;
using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
using GarbeNix.TaskFactory.ConnectionManagers.Tests;
using GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution;
using Microsoft.SqlServer.Dts.Runtime;
using Xunit;

namespace GarbeNix.TaskFactory.Tasks.Tests
{
    /// <summary>
    /// Runs the Azure ML Batch Execution task through Execute against a batch service on 127.0.0.1; the licence check
    /// sits in Validate, so the tests start behind it.
    /// </summary>
    public class AzureMLBatchExecutionTaskTests
    {
        [Fact]
        public void Execute_JobStillRunningAtTheTimeout_DeletesTheJobAndFails()
        {
            // Submitting gives job "job1"; its status stays Running.
            using (var server = new LocalHttpServer((request, response) =>
                request.HttpMethod == "POST" ? "\"job1\"" : request.HttpMethod == "GET" ? "{\"StatusCode\":\"Running\"}" : string.Empty))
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
                    BaseWebServiceUrl = server.BaseUrl + "jobs",
                    WebServiceApiKey = "api-key",
                    JobTimeout = 1,
                };
                var events = new FileGatewayTaskTests.Events();

                var result = task.Execute(package.Connections, null, events, null, null);

                Assert.Equal(DTSExecResult.Failure, result);
                Assert.EndsWith("Job job1 timed out.", Assert.Single(events.Errors));
                lock (server.Requests) Assert.Contains(server.Requests, r => r.Key.StartsWith("DELETE /jobs/job1", StringComparison.Ordinal));
            }
        }
    }
}
