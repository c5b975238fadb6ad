/*
 * Wraps a SharePointConnection with path handling for single-file and whole-folder transfers
 * against a document list. Each method checks its arguments and turns a list-relative path into a
 * location by reading the list's RootFolder attribute and, for most methods, the connection's
 * BaseURL. It then hands the transfer to the connection. Progress messages raised by the
 * connection are re-raised through this object's own ActionOccurred event, so a caller subscribes
 * here rather than to the connection.
 */
using System;
using System.IO;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;

namespace GarbeNix.TaskFactory.Tasks.SharepointDocumentsTask
{
    public class SharepointDocuments
    {
        private readonly SharePointConnection _connection;
        public event ActionOccurredEventHandler ActionOccurred;

        public delegate void ActionOccurredEventHandler(object sender, DocumentActionEventArgs e);

        protected virtual void OnActionOccurred(DocumentActionEventArgs args)
        {
            ActionOccurred?.Invoke(this, args);
        }

        /// <summary>
        /// A null connection is rejected. The handler added here is never removed, so the
        /// connection keeps this object reachable for as long as the connection lives.
        /// </summary>
        public SharepointDocuments(SharePointConnection connection)
        {
            if (connection == null)
                throw new ArgumentNullException("connection");

            _connection = connection;
            _connection.ActionOccurred += _connection_ActionOccurred;
        }

        void _connection_ActionOccurred(object sender, DocumentActionEventArgs e)
        {
            OnActionOccurred(e);
        }

        public void DownloadFile(string localFilePath, string remoteFileUrlAndPath, string documentsList, bool checkOutFile = false)
        {
            if (string.IsNullOrEmpty(localFilePath))
                throw new ArgumentNullException("localFilePath");            

            if (string.IsNullOrEmpty(remoteFileUrlAndPath))
                throw new ArgumentNullException("remoteFileUrlAndPath");

            if (string.IsNullOrEmpty(documentsList))
                throw new ArgumentNullException("documentsList");

            // A path not starting with "http" is taken as relative to the list. With BaseURL B and
            // RootFolder R, "Reports/a.xlsx" becomes B + R + "/Reports/a.xlsx", while any http or
            // https URL passes through unchanged.
            if (!remoteFileUrlAndPath.StartsWith("http"))
            {
                string directory = _connection.GetList(documentsList).Attributes["RootFolder"].Value.ToString();
                remoteFileUrlAndPath = _connection.BaseURL + directory + "/" + remoteFileUrlAndPath;                
            }

             _connection.DownloadFile(localFilePath, remoteFileUrlAndPath, checkOutFile);
        }

        public void UploadFile(string remoteFileUrl, string localFileToUpload, string documentsList, bool checkInFile = true)
        {  
            if (string.IsNullOrEmpty(localFileToUpload))
                throw new ArgumentNullException("localFileToUpload");

            if (string.IsNullOrEmpty(documentsList))
                throw new ArgumentNullException("documentsList");

            if (!File.Exists(localFileToUpload))
                throw new FileNotFoundException(localFileToUpload);

            // A target without an extension is treated as a folder and gets the local file name
            // appended. "Folder/Sub" with "C:\data\a.txt" gives "Folder/Sub/a.txt", and an empty
            // or null target gives just "a.txt", because Path.GetExtension returns null for null.
            if (string.IsNullOrEmpty(Path.GetExtension(remoteFileUrl)))
            {
                if (!string.IsNullOrEmpty(remoteFileUrl))
                    remoteFileUrl = remoteFileUrl + "/" + Path.GetFileName(localFileToUpload);
                else
                    remoteFileUrl = Path.GetFileName(localFileToUpload);
            }

            if (!remoteFileUrl.StartsWith("http"))
            {
                string directory = _connection.GetList(documentsList).Attributes["RootFolder"].Value.ToString();
                remoteFileUrl = _connection.BaseURL + directory + "/" + remoteFileUrl;
            }

            _connection.UploadFile(localFileToUpload, remoteFileUrl, checkInFile);
        }

        public void DownloadDirectory(string documentsList, string localDirectory, string subFolder, bool getSubFolders = false, bool checkoutFiles = false)
        {
            if (string.IsNullOrEmpty(localDirectory))
                throw new ArgumentNullException("localDirectory");

            if (string.IsNullOrEmpty(documentsList))
                throw new ArgumentNullException("documentsList");

            if (!Directory.Exists(localDirectory))
                throw new DirectoryNotFoundException(localDirectory);

            // Normalises the local directory to end in a backslash, so "C:\out" is passed on as
            // "C:\out\".
            if (!localDirectory.EndsWith("\\"))
                localDirectory += "\\";

            // A subfolder is prefixed with the list's RootFolder but not with BaseURL; an empty
            // subfolder is passed on unchanged.
            if (!string.IsNullOrEmpty(subFolder))
                subFolder = _connection.GetList(documentsList).Attributes["RootFolder"].Value + "/" + subFolder;

            _connection.DownloadDirectory(documentsList, localDirectory, subFolder, getSubFolders, checkoutFiles);
        }

        public void UploadDirectory(string documentsList, string subFolder, string localDirectory, string localFileFilter, bool checkInFiles = true)
        {
            if (string.IsNullOrEmpty(localDirectory))
                throw new ArgumentNullException("localDirectory");

            if (string.IsNullOrEmpty(documentsList))
                throw new ArgumentNullException("documentsList");

            if (!Directory.Exists(localDirectory))
                throw new DirectoryNotFoundException(localDirectory);

            if (!localDirectory.EndsWith("\\"))
                localDirectory += "\\";

            // Unlike the download path, the remote folder here is always a full URL: BaseURL +
            // RootFolder, plus "/" + subFolder when one is given.
            string subFolderPath = _connection.GetList(documentsList).Attributes["RootFolder"].Value;

            if (!string.IsNullOrEmpty(subFolder))
                subFolderPath = subFolderPath + "/" + subFolder;
                        
            string remoteFolderPath = _connection.BaseURL + subFolderPath;
            _connection.UploadDirectory(localDirectory, remoteFolderPath, localFileFilter, checkInFiles);
        }
    }
}
