/*
 * Opens a read stream over a single block blob. It checks that the container and blob names are
 * not empty, then resolves the blob through the connection passed in.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    using System;
    using System.Globalization;
    using System.IO;
    using Microsoft.WindowsAzure.Storage;

    public class AzureStorageStreamDownload : IAzureStorageStreamDownload
    {
        private readonly IAzureStorageConnection connection;

        public AzureStorageStreamDownload(IAzureStorageConnection connection)
        {
            this.connection = connection;
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }
        }

        public Stream GetDownloadStream(string containerName, string nameOfFileOnAzure)
        {
            if (string.IsNullOrEmpty(containerName))
            {
                throw new ArgumentNullException("containerName");
            }

            if (string.IsNullOrEmpty(nameOfFileOnAzure))
            {
                throw new ArgumentNullException("nameOfFileOnAzure");
            }

            // Getting the reference does not contact the service, so a missing blob only shows up
            // when OpenRead runs.
            var blob = this.connection.GetCloudBlockBlob(containerName, nameOfFileOnAzure);

            if (blob == null)
            {
                throw new StorageException(string.Format(CultureInfo.InvariantCulture, "BlobFile.ToString() method received a value from an Azure blob of {0} from the container {1}.", nameOfFileOnAzure, containerName));
            }

            // The returned stream is not kept here, so the caller owns it and should dispose of
            // it.
            return blob.OpenRead();
        }
    }
}
