/*
 * Implements an SSIS control-flow task that uploads or downloads a single file or a whole folder
 * between the local machine and a SharePoint document list. Validation checks that the connection
 * manager, list and paths are set. Execution acquires the SharePoint connection, connects, and
 * dispatches on TaskAction to a SharepointDocuments helper. The helper's progress messages are
 * relayed as SSIS information events through the component events stored during execution.
 * Failures are reported as SSIS errors, and StopPackageOnFailure decides whether they also fail
 * the task.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Web.Services.Protocols;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;

namespace GarbeNix.TaskFactory.Tasks.SharepointDocumentsTask
{
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Guid("19B4EB84-ACF5-4DAA-AFFD-92AF1658BB84")]
    [DtsTask(DisplayName = "TF Sharepoint Documents Task",
        Description = "Upload and Download Documents from Sharepoint",
        TaskContact = "TF Sharepoint Documents Task;Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
        IconResource =
            "GarbeNix.TaskFactory.Tasks.Resources.SharePointDocuments.ico",
        TaskType = "DTS100",
        UITypeName =
            Constants.PROPERTY_FILE_UI_DESCRIPTION)]
    public class SharepointDocumentsTask : TaskBase
    {
        private Connections _connections;
        /// <summary>
        /// Set at the start of ExecuteTask; docs_ActionOccurred reads it, so the relay works only
        /// after that assignment.
        /// </summary>
        private IDTSComponentEvents _events;
        private SharepointDocumentsTaskActionEnum _taskAction;
        [TaskProperty]
        public string ConnectionManagerId { get; set; }
        [TaskProperty]
        public string RemotePath { get; set; }
        [TaskProperty]
        public string LocalPath { get; set; }
        [TaskProperty]
        public bool StopPackageOnFailure { get; set; }
        [TaskProperty]
        public bool CheckInOutSetting { get; set; }

        /// <summary>
        /// Selects the transfer that ExecuteTask performs; the default is Download_File, the enum's
        /// first member.
        /// </summary>
        [TaskProperty]
        public SharepointDocumentsTaskActionEnum TaskAction
        {
            get
            {
                return _taskAction;
            }
            set
            {
                _taskAction = value;
            }
        }

        [TaskProperty]
        public string DocumentsList { get; set; }

        public enum SharepointDocumentsTaskActionEnum
        {
	        Download_File,
            Download_Directory,
            Upload_File,
            Upload_Directory
        }

        /// <summary>
        /// Checks run in order and stop at the first failure, firing one error each time:
        /// connection manager, documents list, remote path (required only for Download_File), then
        /// local path. Licensing.CheckLicense runs before any of them.
        /// </summary>
        internal override DTSExecResult ValidateTask(Connections connections, VariableDispenser variableDispenser,
            IDTSComponentEvents componentEvents, IDTSLogging log)
        {
            Licensing.CheckLicense("IsSharepointDocumentsTaskEnabled");
            _connections = connections;

            if (string.IsNullOrEmpty(ConnectionManagerId))
            {
                componentEvents.FireError(0, "Validate", "Please select a connection manager", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            if (string.IsNullOrEmpty(DocumentsList))
            {
                componentEvents.FireError(0, "Validate", "Please select the documents list", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            if (TaskAction == SharepointDocumentsTaskActionEnum.Download_File && string.IsNullOrEmpty(RemotePath))
            {
                componentEvents.FireError(0, "Validate", "Please enter the path to the file or folder on the sharepoint server", string.Empty, 0);
                return DTSExecResult.Failure;
            }

            if (string.IsNullOrEmpty(LocalPath))
            {
                componentEvents.FireError(0, "Validate", "Please enter the path to the file or folder on the local machine", string.Empty, 0);
                return DTSExecResult.Failure;
            }            

            return DTSExecResult.Success;
        }

        /// <summary>
        /// All work, including acquiring the connection, runs inside the try, so any exception ends
        /// in FireErrorAndReturnStatus instead of reaching SSIS.
        /// </summary>
        internal override DTSExecResult ExecuteTask(Connections connections, VariableDispenser variableDispenser,
            IDTSComponentEvents componentEvents, IDTSLogging log, object transaction)
        {
            try
            {
                _events = componentEvents;
                bool fireAgain = false;

                // The connection manager must produce a SharePointConnection; any other type makes
                // the cast throw, and the general catch reports it.
                var sharePointConn = (SharePointConnection)connections[ConnectionManagerId].AcquireConnection(transaction);

                if (!sharePointConn.Connect())
                    throw new Exception(string.Format("Could not connect to sharepoint server. Error was '{0}'", sharePointConn.ConnectionError));

                SharepointDocuments docs = new SharepointDocuments(sharePointConn);
                docs.ActionOccurred += docs_ActionOccurred;

                switch (TaskAction)
                {
                    case SharepointDocumentsTaskActionEnum.Download_File:
                        componentEvents.FireInformation(0, "Execute", string.Format("Downloading '{0}' to '{1}'", RemotePath, LocalPath), "", 0, ref fireAgain);
                        docs.DownloadFile(LocalPath, RemotePath, DocumentsList, CheckInOutSetting);
                        // Success is confirmed only by the local file existing afterwards, so a
                        // file already present at LocalPath also passes.
                        if (!File.Exists(LocalPath))
                            throw new Exception(string.Format("File '{0}' was not downloaded successfully.", RemotePath));
                        break;
                    case SharepointDocumentsTaskActionEnum.Download_Directory:
                        componentEvents.FireInformation(0, "Execute", string.Format("Download Directory '{0}' to '{1}'", DocumentsList, LocalPath), "", 0, ref fireAgain);
                        // Subfolders are never requested here, and RemotePath serves as the
                        // subfolder inside the list.
                        docs.DownloadDirectory(DocumentsList, LocalPath, RemotePath, false, CheckInOutSetting);
                        break;
                    case SharepointDocumentsTaskActionEnum.Upload_File:
                        if (!File.Exists(LocalPath))
                            throw new FileNotFoundException(LocalPath);
                        componentEvents.FireInformation(0, "Execute", string.Format("Upload '{0}' to '{1}'/{2}", LocalPath, DocumentsList, RemotePath), "", 0, ref fireAgain);
                        docs.UploadFile(RemotePath, LocalPath, DocumentsList, CheckInOutSetting);
                        break;
                    case SharepointDocumentsTaskActionEnum.Upload_Directory:

                        // A LocalPath with an extension is split into a folder and a file filter:
                        // "C:\in\*.csv" gives directory "C:\in" and filter "*.csv", while "C:\in"
                        // gives its full path and an empty filter. A folder whose name contains a
                        // dot is split the same way as a file.
                        string directory = string.Empty;
                        string localFileFilter = string.Empty;
                        if (Path.HasExtension(LocalPath))
                        {
                            directory = LocalPath.Substring(0, LocalPath.LastIndexOf("\\"));
                            localFileFilter = Path.GetFileName(LocalPath);
                        }
                        else
                        {
                            directory = Path.GetFullPath(LocalPath);
                        }

                        if (!Directory.Exists(directory))
                            throw new DirectoryNotFoundException(directory);

                        componentEvents.FireInformation(0, "Execute", string.Format("Upload Directory '{0}' to '{1}'", LocalPath, DocumentsList), "", 0, ref fireAgain);
                        docs.UploadDirectory(DocumentsList, RemotePath, directory, localFileFilter, CheckInOutSetting);
                        break;
                }

                return DTSExecResult.Success;
            }
            catch (SoapException ex)
            {
                // Joins the SOAP message and the detail element's text with a period, so "Server
                // error" and "List not found" become "Server error.List not found"; if only one
                // part is present, it is used alone.
                string realMessage = string.Empty;
                if (!String.IsNullOrEmpty(ex.Message))
                    realMessage = ex.Message;

                if (ex.Detail != null && !String.IsNullOrEmpty(ex.Detail.InnerText))
                {
                    if (!String.IsNullOrEmpty(realMessage))
                        realMessage = realMessage + "." + ex.Detail.InnerText;
                    else
                        realMessage = ex.Detail.InnerText;
                }
                return FireErrorAndReturnStatus(componentEvents, realMessage);

            }
            catch (Exception ex)
            {
                return FireErrorAndReturnStatus(componentEvents, ex.Message);
            }
        }

        /// <summary>
        /// Fires an error in every case but returns Success when StopPackageOnFailure is false, so
        /// the package continues past a failed transfer.
        /// </summary>
        private DTSExecResult FireErrorAndReturnStatus(IDTSComponentEvents componentEvents, string message)
        {
            componentEvents.FireError(0, "ExecuteTask Failed:", message, "", 0);

            return StopPackageOnFailure ? DTSExecResult.Failure : DTSExecResult.Success;
        }

        /// <summary>
        /// Relays the helper's progress text as an information event; the host's fire-again answer
        /// is ignored, so every message is fired.
        /// </summary>
        void docs_ActionOccurred(object sender, DocumentActionEventArgs e)
        {
            var fireInfoAgain = false;

            _events.FireInformation(0, "Execute", e.Action, "", 0, ref fireInfoAgain);
        }
    }
}
