using System;
using System.IO;
using GarbeNix.TaskFactory.ConnectionManagers.Hadoop;
using GarbeNix.TaskFactory.Hadoop;
using GarbeNix.TaskFactory.Hadoop.FilesContracts;
using GarbeNix.TaskFactory.Hadoop.WebClient.WebHDFSClient;

namespace GarbeNix.TaskFactory.ConnectionManagers.Hadoop
{
    /// <summary>
    /// Hadoop File system connection
    /// </summary>
    /// <remarks>
    /// this is a thin wrapper around the hadoop commands - all of the work is done by the Hadoop library
    /// this wrapper doesn't need to implement all of the methos 
    /// </remarks>
    public class HadoopConnection : IHadoopConnection
    {   
        /// <summary>
        /// This stays null until Connect runs. GuardMissingConnection relies on that.
        /// </summary>
        private WebHDFSClient _client;
        private string _homeDir = string.Empty;

        public HadoopConnection()
        {
            
        }

        /// <summary>
        /// Connect to the host and
        /// validate that the host is a valid hadoop server
        /// </summary>
        /// <param name="url">the URL</param>
        /// <param name="userName">username</param>
        public bool Connect(Uri url, string userName)
        {
            _client = new WebHDFSClient(url, userName);
            // The home directory lookup doubles as the check that the server answers as WebHDFS.
            _client.Connect();

            var homeDir = _client.GetHomeDirectory();
            // The home directory is stored even when empty. The guard then treats an empty value
            // as not connected.
            _homeDir = homeDir; 
            return !string.IsNullOrEmpty(homeDir);
        }

        /// <summary>
        /// Get the directory listing
        /// </summary>
        /// <param name="path">the path to get the directory listing for</param>
        public DirectoryListing GetDirectoryFiles(string path)
        {
            GuardMissingConnection();
            return _client.GetDirectoryStatus(path);
        }

        /// <summary>
        /// Create the directory
        /// </summary>
        /// <param name="path">path</param>
        public bool CreateDirectory(string path)
        {
            GuardMissingConnection();
            return _client.CreateDirectory(path);
        }

        /// <summary>
        /// delete a directory
        /// </summary>
        /// <param name="path">path of the directory to delete</param>
        public bool DeleteDirectory(string path)
        {
            GuardMissingConnection();
            return _client.DeleteDirectory(path);
        }

        private void GuardMissingConnection()
        {
            // Both a missing client and an empty home directory count as not connected, so a
            // failed Connect still blocks every file operation.
            if(_client == null || string.IsNullOrEmpty(_homeDir))
                throw new NotConnectedException();
        }

        public Stream OpenFile(string path)
        {
            GuardMissingConnection();
            return _client.OpenFileStream(path);
        }

        public string AddFile(string localPath, string remotePath)
        {
            GuardMissingConnection();
            return _client.CreateFile(localPath, remotePath);
        }

        public string AddFile(Stream content, string remotePath)
        {
            GuardMissingConnection();
            return _client.CreateFile(content, remotePath);
        }

        public bool DeleteFile(string remotePath)
        {
            GuardMissingConnection();
            // Files are removed through the directory delete call with the flag set to false.
            return _client.DeleteDirectory(remotePath, false);
        }
    }
}
