namespace GarbeNix.TaskFactory.ConnectionManagers.Hadoop
{
    using System;
    using System.IO;

    /// <summary>
    /// A class for communicating to the WebHDFS
    /// </summary>
    public interface IHadoopConnection
    {
        /// <summary>
        /// Connects to the Server using the given server and username
        /// Password is not necessary but is used if provided
        /// </summary>
        /// <returns>
        /// The connect.
        /// </returns>
        bool Connect(Uri url, string userName);

        /// <summary>
        /// Gets the files in a directory by creating a listing
        /// </summary>
        /// <returns>
        /// Returns the Directory listing object of all the specified files and folders
        /// </returns>
        /// <param name="path">The path.</param>
        GarbeNix.TaskFactory.Hadoop.DirectoryListing GetDirectoryFiles(string path);

        /// <summary>
        /// opens the file and returns a stream object
        /// </summary>
        /// <returns>
        /// Returns an opened file stream
        /// </returns>
        /// <param name="path">The remote directory path.</param>
        Stream OpenFile(string path);

        /// <summary>
        /// adds the file to the remote server
        /// </summary>
        /// <param name="localPath">The local path.</param>
        /// <param name="remotePath">The remote path.</param>
        string AddFile(string localPath, string remotePath);

        /// <summary>
        /// Adds the specified file stream to the remote server
        /// </summary>
        /// <param name="content">The file stream to upload</param>
        /// <param name="remotePath">The remote path.</param>
        string AddFile(Stream content, string remotePath);

        /// <summary>
        /// Deletes a file and returns a bool value indicating status true for success
        /// </summary>
        /// <param name="remotePath">The remote path.</param>
        bool DeleteFile(string remotePath);

        /// <summary>
        /// Creates a directory on the remote server if and only if the directory does not exist on the remote server
        /// </summary>
        /// <returns>
        /// Returns a boolean indicating whether the creation was successful on the server
        /// </returns>
        /// <param name="path">The path.</param>
        bool CreateDirectory(string path);

        /// <summary>
        /// Deletes a directory on the remote server
        /// </summary>
        /// <returns>
        /// Returns the boolean indicating whether the deletion was successful or not
        /// </returns>
        /// <param name="path">The path.</param>
        bool DeleteDirectory(string path);
    }
}
