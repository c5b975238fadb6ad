/*
 * Wraps an Azure Storage account name and key and hands out blob client, container and block blob
 * references built from them. Every lookup goes through GetCloudBlobClient, which builds new
 * credentials, an account and a client on each call. Nothing is cached, so a change to AccountName
 * or AccountKey takes effect on the next call. DownloadStream checks its arguments, finds the blob
 * through GetCloudBlockBlob and writes its content into the caller's stream.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using Microsoft.WindowsAzure.Storage;
    using Microsoft.WindowsAzure.Storage.Auth;
    using Microsoft.WindowsAzure.Storage.Blob;

    public class AzureStorageConnection : IAzureStorageConnection
    {
        private string accountName;
        private string accountKey;

        public AzureStorageConnection(string accountName, string accountKey)
        {
            // Both values are required, and an empty string is rejected the same way as null, with
            // ArgumentNullException.
            if (string.IsNullOrEmpty(accountName))
            {
                throw new ArgumentNullException("accountName");
            }

            if (string.IsNullOrEmpty(accountKey))
            {
                throw new ArgumentNullException("accountKey");
            }

            // The values are assigned through the properties, whose setters do no checks, so later
            // assignments can replace or clear them.
            this.AccountName = accountName;
            this.AccountKey = accountKey;
        }

        public string AccountName
        {
            get
            {
                return this.accountName;
            }

            set
            {
                this.accountName = value;
            }
        }

        public string AccountKey
        {
            get
            {
                return this.accountKey;
            }

            set
            {
                this.accountKey = value;
            }
        }

        public CloudBlockBlob GetCloudBlockBlob(string containerName, string nameOfFileOnAzure)
        {
            CloudBlobContainer container = this.GetCloudBlobContainer(containerName);
            return container.GetBlockBlobReference(nameOfFileOnAzure);
        }

        public CloudBlobClient GetCloudBlobClient()
        {
            StorageCredentials credential = new StorageCredentials(this.AccountName, this.AccountKey);
            // The second argument selects HTTPS endpoints for the account.
            CloudStorageAccount account = new CloudStorageAccount(credential, true);
            return account.CreateCloudBlobClient();
        }

        public CloudBlobContainer GetCloudBlobContainer(string containerName)
        {
            CloudBlobClient client = this.GetCloudBlobClient();
            return client.GetContainerReference(containerName);
        }

        public IEnumerable<CloudBlobContainer> GetContainersList()
        {
            CloudBlobClient client = this.GetCloudBlobClient();

            // A null prefix lists every container in the account, and each container comes back
            // with its metadata filled in.
            return client.ListContainers(null, ContainerListingDetails.Metadata);
        }

        public IEnumerable<IListBlobItem> GetBlobsList(string containerName)
        {
            CloudBlobContainer container = this.GetCloudBlobContainer(containerName);
            // True requests a flat listing, so blobs in virtual subfolders come back as individual
            // blobs rather than directory entries. The flags add snapshots, metadata, uncommitted
            // blobs and copy state.
            return container.ListBlobs(null, true, BlobListingDetails.Snapshots | BlobListingDetails.Metadata | BlobListingDetails.UncommittedBlobs | BlobListingDetails.Copy);
        }

        /// <summary>
        /// Downloads the blob file from azure into the stream
        /// </summary>
        public void DownloadStream(Stream stream, string containerName, string blobFileName)
        {
            if (stream == null)
            {
                throw new ArgumentNullException("stream");
            }

            if (string.IsNullOrEmpty(containerName))
            {
                throw new ArgumentNullException("containerName");
            }

            if (string.IsNullOrEmpty(blobFileName))
            {
                throw new ArgumentNullException("blobFileName");
            }

            CloudBlockBlob blob = this.GetCloudBlockBlob(containerName, blobFileName);
            
            //make sure the position is set to the beginning of the stream
            stream.Position = 0;
            // Content is written from offset zero, overwriting bytes already in the stream.
            // Setting Position needs a seekable stream, or the assignment above throws.
            blob.DownloadToStream(stream);
        }
    }
}
