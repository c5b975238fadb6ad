/*
 * Holds the string keys and fixed values for the SharePoint documents task: the type name of its
 * editor UI, the task type and icon resource name that the task's DtsTask attribute also spells
 * out literally, and the names of its configurable settings.
 */
using System;
using System.Threading.Tasks;

namespace GarbeNix.TaskFactory.Tasks.SharepointDocumentsTask
{
    public class Constants
    {
        /// <summary>
        /// Assembly-qualified type name used as the UITypeName of the task's DtsTask attribute; its
        /// version and public key token must match the UI assembly that is deployed, or the editor
        /// type cannot be loaded.
        /// </summary>
        public const string PROPERTY_FILE_UI_DESCRIPTION = "GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask.SharepointDocumentsTaskUI, GarbeNix.TaskFactory.Tasks140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
        public const string TASK_TYPE = "DTS100";
        /// <summary>
        /// These names equal the task's property names ConnectionManagerId, RemotePath, LocalPath,
        /// TaskAction and DocumentsList, so renaming only one side breaks the match.
        /// </summary>
        public const string CONNECTION_MANAGER_ID = "ConnectionManagerId";
        public const string REMOTE_PATH = "RemotePath";
        public const string LOCAL_PATH = "LocalPath";        
        public const string TASK_ACTION = "TaskAction";
        public const string DOCUMENTS_LIST = "DocumentsList";
        public const string CheckInOutSetting = "CheckInOutSetting";
        public const string ICON_FILE = "GarbeNix.TaskFactory.Tasks.Resources.SharePointDocuments.ico";
        public const string STOP_PACKAGE_ON_FAILURE = "StopPackageOnFailure";

        public const string FILE_FILTER = "FileFilter";
        public const string RESULT_VARIABLE = "ResultVariable";

        public const string LOCAL_PATH_STORED_IN_VARIABLE = "LocalPathStoredInVariable"; 
        public const string LOCAL_CONNECTION_MANAGER_NAME = "LocalConnectionManagerName";
        public const string OVERWRITE_LOCAL_FILE = "OverwriteLocalFile";
       
        public const string REMOTE_FTP_CONNECTION_NAME = "RemoteFTPConnectionName";
        public const string REMOTE_PATH_STORED_IN_VARIABLE = "RemotePathStoredInVariable";
        public const string REMOTE_DIRECTORY_OR_FILE = "RemoteDirectoryOrFile";
        public const string OVERWRITE_REMOTE_FILE = "OverwriteRemoteFile";
        public const string LOCAL_FILE_VARIABLE_NAME = "LocalFileVariableName";
        public const string INCLUDE_SUBDIRECTORIES = "IncludeSubdirectories";
        public const string LOCAL_FILE_FILTER = "LocalFileFilter";
    }
}
