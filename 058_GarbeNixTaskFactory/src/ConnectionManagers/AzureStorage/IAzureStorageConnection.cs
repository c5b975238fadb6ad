namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    using System.Collections.Generic;
    using Microsoft.WindowsAzure.Storage.Blob;

    /// <summary>
    /// Represents a connection to storage
    /// </summary>
    public interface IAzureStorageConnection
    {
        /// <summary>
        /// Gets or sets the account name of the storage account
        /// </summary>
        string AccountName { get; set; }

        /// <summary>
        /// Gets or sets the account key of the storage account
        /// </summary>
        string AccountKey { get; set; }

        /// <summary>
        /// Gets the blobs in a requested container
        /// </summary>
        /// <param name="containerName">The name of the blob container</param>
        /// <returns>The blobs of the requested container</returns>
        IEnumerable<IListBlobItem> GetBlobsList(string containerName);

        /// <summary>
        /// Retrieves the container from the azure sdk
        /// </summary>
        /// <param name="containerName">The name of the blob container</param>
        /// <returns>Returns the requested blob container, if not exist null</returns>
        CloudBlobContainer GetCloudBlobContainer(string containerName);

        /// <summary>
        /// Retrieves a cloud blob from azure storage
        /// </summary>
        /// <param name="containerName">Name of the container to retrieve from</param>
        /// <param name="nameOfFileOnAzure">Name of file on azure</param>
        /// <returns>Retrieves the cloud block blob with the specified name</returns>
        CloudBlockBlob GetCloudBlockBlob(string containerName, string nameOfFileOnAzure);
    }
}
