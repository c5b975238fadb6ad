/*
 * Uploads data to one block blob in pieces. Each WriteChunk call splits the given stream into
 * blocks of at most 256 KiB, uploads each block with an MD5 checksum and records its id. Close
 * then commits the recorded ids as the blob's block list. Block numbering continues across
 * WriteChunk calls, so several chunks can be sent before one Close, and after Close the list and
 * counter start over.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Security.Cryptography;
    using System.Text;
    using Microsoft.WindowsAzure.Storage.Blob;

    public class AzureStorageUploader
    {
        private CloudBlockBlob blockBlob;
        private List<string> blockIdList;
        private int blockNumber;
        /// <summary>
        /// 262144 bytes is 256 KiB per uploaded block.
        /// </summary>
        private int chunkSize = 262144;

        public AzureStorageUploader(IAzureStorageConnection connection, string containerName, string nameOfFileOnAzure)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            if (string.IsNullOrEmpty(containerName))
            {
                throw new ArgumentNullException("containerName");
            }

            if (string.IsNullOrEmpty(nameOfFileOnAzure))
            {
                throw new ArgumentNullException("nameOfFileOnAzure");
            }

            this.blockIdList = new List<string>();
            this.blockBlob = connection.GetCloudBlockBlob(containerName, nameOfFileOnAzure);
            this.blockNumber = 0;
        }

        public void WriteChunk(MemoryStream stream)
        {
            if (this.blockBlob == null)
            {
                throw new Exception("Upload not initalized");
            }

            if (stream == null)
            {
                throw new ArgumentNullException("stream");
            }

            long snapshotLength;

            // Block sizes come from the full length while reading starts at the stream's current
            // position, so the stream should be positioned at zero.
            snapshotLength = stream.Length;

            int sentData = 0;

            //reads while there is still data in the stream
            while (snapshotLength > 0)
            {
                //updates the block number or the id for each block
                this.blockNumber++;

                int size;

                //determines the next block size or length
                if (snapshotLength >= this.chunkSize)
                {
                    size = this.chunkSize;
                }
                else
                {
                    // Only the last block is shorter: a 600000-byte stream gives blocks of 262144,
                    // 262144 and 75712 bytes.
                    size = (int)snapshotLength;
                }

                //updates the block id for the block
                string blockId = Convert.ToBase64String(Encoding.ASCII.GetBytes(string.Format(CultureInfo.InvariantCulture, "{0}", new object[] { this.blockNumber.ToString("D10", CultureInfo.InvariantCulture) })));
                this.blockIdList.Add(blockId);

                //reads the block size amount of data from the stream
                var data = new byte[size];
                stream.Read(data, 0, size);
    
                //uploads the block to the indiivdual file created for this snapshot
                string md5 = ComputeMd5Hash(data);
                // The checksum lets the service reject a block whose bytes changed in transit.
                this.blockBlob.PutBlock(blockId, new MemoryStream(data), md5);

                sentData += size;
                snapshotLength -= size;
            }
        }

        public void Close()
        {
            // Blocks are committed in the order their ids were recorded; blocks that were uploaded
            // but never committed do not become part of the blob.
            this.blockBlob.PutBlockList(this.blockIdList);

            this.blockIdList = new List<string>();
            this.blockNumber = 0;
        }

        private static string ComputeMd5Hash(byte[] inputBytes)
        {
            var provider = new MD5CryptoServiceProvider();
            // An MD5 digest is 16 bytes, so the whole hash is encoded.
            return Convert.ToBase64String(provider.ComputeHash(inputBytes), 0, 16);
        }
    }
}
