/*
 * Validates the task's settings at design time. At run time it gets an Azure Storage connection
 * from the package's connection manager and submits a batch scoring job to an Azure ML web
 * service, passing the storage account, container, input and output files, and user parameters. It
 * then starts the job and polls its status once a second until the job finishes, fails, is
 * cancelled or times out. ExecuteTask must store the event sink in _events before any progress
 * message is written. Configuration comes from the TaskProperty-marked properties at the end of
 * the class.
 */
namespace GarbeNix.TaskFactory.Tasks.AzureMLBatchExecution
{
    using Microsoft.SqlServer.Dts.Runtime;
    using GarbeNix.TaskFactory.ConnectionManagers.AzureStorage;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Threading;

    /// <summary>
    /// Registers the class as a task with its display name, icon resource and editor UI type. The
    /// TaskType and UITypeName strings are duplicated in Constants, so a change to one must be made
    /// in both places.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [System.Runtime.InteropServices.Guid("8CDD67B5-7355-4BC3-984C-D77FAE19A00C")]
    [DtsTask(
        DisplayName = @"TF Azure ML Batch Execution Task",
        Description = @"Execute an ML Experient",
        TaskContact = @"TF Azure ML Batch Execution Task;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
        IconResource = @"GarbeNix.TaskFactory.Tasks.Resources.AzureMLExecutionBatch.ico",
        TaskType = @"DTS100",
        UITypeName = @"GarbeNix.TaskFactory.Tasks.UI.AzureMLBatchExecution.AzureMLBatchExecutionTaskUI, GarbeNix.TaskFactory.Tasks140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")]
    public class AzureMLBatchExecutionTask : TaskBase
    {
        #region Fields

        /// <summary>
        /// Set only by ExecuteTask and read by WriteDebugInfo, so no progress message can be
        /// written before ExecuteTask has run.
        /// </summary>
        private IDTSComponentEvents _events;

        #endregion

        #region Task Specific Methods

        /// <summary>
        /// Validates the properties when the MetaData is updated
        /// </summary>
        /// <param name="connections"></param>
        /// <param name="variableDispenser"></param>
        /// <param name="componentEvents"></param>
        /// <param name="log"></param>
        /// <returns></returns>
        internal override DTSExecResult ValidateTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log)
        {
            Licensing.CheckLicense("IsAzureMLBatchExecutionTaskEnabled");

            // check to see if the connection manager is there
            if (string.IsNullOrEmpty(ConnectionManagerId))
            {
                // The checks run in a fixed order and return at the first empty setting, so only
                // one error is reported per validation even when several settings are blank.
                componentEvents.FireError(0, "Validate", "The connection manager has not been selected", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            // check to see if the storage container is there
            if (string.IsNullOrEmpty(StorageContainer))
            {
                componentEvents.FireError(0, "Validate", "The storage container has not been entered.", string.Empty, 0);
                return DTSExecResult.Failure;
            }
            // check to see if the input file is there
            if (string.IsNullOrEmpty(InputFile))
            {
                componentEvents.FireError(0, "Validate", "The source file has not been entered.", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            // check to see if the output file is there
            if (string.IsNullOrEmpty(OutputFile))
            {
                componentEvents.FireError(0, "Validate", "The destination file has not been entered.", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            // check to see if the output data is there
            if (string.IsNullOrEmpty(OutputName))
            {
                componentEvents.FireError(0, "Validate", "The output name has not been entered.", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            // check to see if the base web service url is there
            if (string.IsNullOrEmpty(BaseWebServiceUrl))
            {
                componentEvents.FireError(0, "Validate", "The base web service url has not been entered.", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            // check to see if the service api key is there
            if (string.IsNullOrEmpty(WebServiceApiKey))
            {
                componentEvents.FireError(0, "Validate", "The web service api key has not been entered.", string.Empty, 0);
                return DTSExecResult.Failure;
            }


            // Parameters and JobTimeout are not checked. An empty Parameters value yields no
            // parameters, and a JobTimeout of zero or less means polling has no time limit.
            return DTSExecResult.Success;
        }

        /// <summary>
        /// Executes the logic that is desired when the package runs
        /// </summary>
        /// <param name="connections"></param>
        /// <param name="variableDispenser"></param>
        /// <param name="componentEvents"></param>
        /// <param name="log"></param>
        /// <returns></returns>
        internal override DTSExecResult ExecuteTask(Connections connections, VariableDispenser variableDispenser, IDTSComponentEvents componentEvents, IDTSLogging log, object transaction)
        {
            // Must come first, because the polling loop reports its progress through
            // WriteDebugInfo, which uses this field.
            _events = componentEvents;

            // ValidateTask guarantees the id is non-empty, but not that it matches a connection
            // manager in the package.
            var connMgr = connections[this.ConnectionManagerId];
            // The cast requires the connection manager to hand back an IAzureStorageConnection.
            // Its account name and key are passed to the ML service so the job can reach the
            // blobs.
            var utility = (IAzureStorageConnection)connMgr.AcquireConnection(transaction);

            return this.InvokeBatchExecutionService(utility);
        }

        private DTSExecResult InvokeBatchExecutionService(IAzureStorageConnection connection)
        {
            // JobTimeout is in seconds. For example, 300 becomes 300000 ms, while zero or a
            // negative value leaves 0, which disables the timeout check in the loop.
            int jobTimeout = 0;
            if (this.JobTimeout > 0)
                jobTimeout = this.JobTimeout * 1000; // Set the default job timeout to milliseconds, since that's what we'll be using in the loop below

            // Built before submission because the parameters travel with the job request.
            Dictionary<string, string> parameters = GetParametersDictionary();

            // Submit the job
            AzureBatchML mlService = new AzureBatchML(this.BaseWebServiceUrl, this.WebServiceApiKey);

            // Submitting returns the job id that every later call (start, status, delete) uses to
            // address the job.
            string jobId = mlService.SubmitJob(
                this.OutputName,
                connection.AccountName,
                connection.AccountKey,
                this.StorageContainer,
                this.InputFile,
                this.OutputFile,
                parameters);

            // A submitted job does not run until it is started, so this call must come before
            // polling begins.
            mlService.StartJob(jobId);

            // The stopwatch starts after the submit and start calls, so the timeout measures only
            // the polling period.
            Stopwatch watch = Stopwatch.StartNew();
            // Makes the Running message appear once, while NotStarted is reported on every poll.
            bool isRunningDisplayed = false;

            // Poll until the job is complete
            var finished = false;
            while (!finished) 
            {
                // Status is read before the timeout check, so a job that has ended by the timeout
                // pass still goes through the switch.
                var status = mlService.CheckJobStatus(jobId);

                // On timeout a job that has not yet finished, failed or been cancelled is deleted
                // and the method returns Failure.
                if (jobTimeout > 0 && watch.ElapsedMilliseconds > jobTimeout &&
                    (status.StatusCode == BatchScoreStatusCode.NotStarted || status.StatusCode == BatchScoreStatusCode.Running))
                {
                    finished = true;
                    // The job is deleted before the error is raised, so a timed-out job does not
                    // keep running on the service.
                    WriteDebugInfo(string.Format("Timed out. Deleting job {0} ...", jobId));
                    mlService.DeleteJob(jobId);
                    this.FireError(0, "Azure ML Batch Execution", string.Format("Job {0} timed out.", jobId));
                    return DTSExecResult.Failure;
                }

                // Any status value not listed here leaves finished false, so the loop simply polls
                // again.
                switch (status.StatusCode)
                {
                    case BatchScoreStatusCode.NotStarted:
                        {
                            WriteDebugInfo(string.Format("Job {0} not yet started...", jobId));
                            break;
                        }
                    case BatchScoreStatusCode.Running:
                        {
                            if (!isRunningDisplayed)
                            {
                                WriteDebugInfo(string.Format("Job {0} running...", jobId));
                                isRunningDisplayed = true;
                            }
                            break;
                        }
                    case BatchScoreStatusCode.Failed:
                        {
                            // A failed job returns at once with the service's details as the error
                            // text. Unlike the timeout case, no delete is issued.
                            WriteDebugInfo(string.Format("Job {0} failed!", jobId));
                            this.FireError(0, "Azure ML Batch Execution", status.Details);
                            return DTSExecResult.Failure;
                        }
                    case BatchScoreStatusCode.Cancelled:
                        {
                            WriteDebugInfo(string.Format("Job {0} cancelled!", jobId));
                            // Maps the service's cancellation to the package's Canceled result
                            // rather than Failure.
                            return DTSExecResult.Canceled;
                        }
                    case BatchScoreStatusCode.Finished:
                        {
                            // Setting finished ends the loop after this pass, skipping the sleep
                            // and falling through to return Success.
                            finished = true;
                            WriteDebugInfo(string.Format("Job {0} finished!", jobId));
                            this.ProcessResults(status);
                            break;
                        }
                }

                // The sleep runs only while the job is still pending. With JobTimeout 10, a job
                // still running is deleted on the first poll after 10000 ms have elapsed, roughly
                // the eleventh poll.
                if (!finished)
                    Thread.Sleep(1000); // Wait one second and check again
            }

            return DTSExecResult.Success;
        }

        /// <summary>
        /// Parameters holds an XML-serialized list of BatchParameter. A null or empty value gives
        /// an empty dictionary, and Dictionary.Add throws on a duplicate or null ParameterName.
        /// </summary>
        private Dictionary<string, string> GetParametersDictionary()
        {
            string ParameterXml = this.Parameters;
            Dictionary<string, string> parameters = new Dictionary<string, string>();
            if (!string.IsNullOrEmpty(ParameterXml)) // Get the user-defined parameters, if any
            {
                var customParameters = ListToXmlSerializer.DeserializeListObject<BatchParameter>(ParameterXml);

                foreach (var prop in customParameters)
                {
                    parameters.Add(prop.ParameterName, prop.ParameterValue);
                }
            }

            return parameters;
        }

        /// <summary>
        /// Every message is raised as an information event whether or not DebugMode is set. The
        /// fireAgain value returned by the host is ignored.
        /// </summary>
        private void WriteDebugInfo(string message)
        {
            
            bool fireAgain = false;
            _events.FireInformation(0, "Azure ML Batch Execution", message, String.Empty, 0, ref fireAgain);
        }

        /// <summary>
        /// Writes four messages per result output: its key, base location, relative location, and a
        /// masked SAS token. Asterisks replace a non-empty token so the token itself never reaches
        /// the log, and an empty token prints as empty.
        /// </summary>
        private void ProcessResults(BatchScoreStatus status)
        {
            foreach (var output in status.Results)
            {
                var blobLocation = output.Value;
                WriteDebugInfo(string.Format(
                    "The result '{0}' is available at the following Azure Storage location:",
                    output.Key));
                WriteDebugInfo(string.Format("BaseLocation: {0}", blobLocation.BaseLocation));
                WriteDebugInfo(string.Format("RelativeLocation: {0}", blobLocation.RelativeLocation));
                WriteDebugInfo(string.Format("SasBlobToken: {0}", string.IsNullOrEmpty(blobLocation.SasBlobToken) ? string.Empty : "********"));
            }
        }
        #endregion

        /// <summary>
        /// Used as the key into the package's Connections collection in ExecuteTask.
        /// </summary>
        [TaskProperty]
        public string ConnectionManagerId { get; set; }

        /// <summary>
        /// The container name sent to the job along with the input and output file names.
        /// </summary>
        [TaskProperty]
        public string StorageContainer { get; set; }

        [TaskProperty]
        public string InputFile { get; set; }

        [TaskProperty]
        public string OutputFile { get; set; }

        /// <summary>
        /// The name of the web-service output that the job writes to OutputFile.
        /// </summary>
        [TaskProperty]
        public string OutputName { get; set; }

        /// <summary>
        /// Holds the XML list read by GetParametersDictionary. It may be empty.
        /// </summary>
        [TaskProperty]
        public string Parameters { get; set; }

        /// <summary>
        /// PasswordPropertyText masks the key in property grids. The key is sent to the ML service
        /// together with BaseWebServiceUrl.
        /// </summary>
        [TaskProperty]
        [PasswordPropertyText(true)]
        public string WebServiceApiKey { get; set; }

        [TaskProperty]
        public string BaseWebServiceUrl { get; set; }

        /// <summary>
        /// Given in seconds and converted to milliseconds in InvokeBatchExecutionService. Zero or
        /// less means no limit.
        /// </summary>
        [TaskProperty]
        public int JobTimeout { get; set; }

        /// <summary>
        /// Overridden only to attach TaskProperty. Both accessors forward to the base class.
        /// </summary>
        [TaskProperty]
        public override bool DebugMode
        {
            get { return base.DebugMode; }
            set { base.DebugMode = value; }
        }
    }
}
