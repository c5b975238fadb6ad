/*
 * Contract for opening a readable stream over a named blob in a container.
 */
namespace GarbeNix.TaskFactory.ConnectionManagers.AzureStorage
{
    using System.IO;

    public interface IAzureStorageStreamDownload
    {
        Stream GetDownloadStream(string containerName, string nameOfFileOnAzure);
    }
}
