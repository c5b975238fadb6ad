using System;
using System.IO;
using Newtonsoft.Json;
using GarbeNix.TaskFactory.Hadoop;
using HadoopClient = GarbeNix.TaskFactory.Hadoop.WebClient.WebHDFSClient.WebHDFSClient;

namespace GarbeNix.TaskFactory.ConnectionManagers.Hadoop
{
	/// <summary>
	/// Wraps the WebHDFS client; every operation requires a successful Connect first.
	/// </summary>
	public class HadoopConnection : IHadoopConnection
	{
		private HadoopClient _client;
		#region Fields

		private string _homeDirectory = string.Empty;
		#endregion //Fields
		/// <summary>
		/// The connection counts as live only if the home directory lookup returns a non-empty
		/// value; the result is kept for CheckIfConnected.
		/// </summary>
		public bool Connect(Uri url, string userName)
		{
			_client = new HadoopClient(url, userName);
			_client.Connect();
			var homeDirectory = _client.GetHomeDirectory();
			_homeDirectory = homeDirectory;
			return !string.IsNullOrEmpty(homeDirectory);
		}


		/// <summary>
		/// Gets the directory files.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns></returns>
		public DirectoryListing GetDirectoryFiles(string path)
		{
			CheckIfConnected();
			return _client.GetDirectoryStatus(path);
		}

		/// <summary>
		/// Creates the directory.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns></returns>
		public bool CreateDirectory(string path)
		{
			CheckIfConnected();
			return _client.CreateDirectory(path);
		}

		public bool DeleteDirectory(string path)
		{
			CheckIfConnected();
			return _client.DeleteDirectory(path);
		}

	    private void CheckIfConnected()
	    {
		    // A client whose home directory came back empty is treated as not connected, even
		    // though it was created.
		    if (_client == null || string.IsNullOrEmpty(_homeDirectory))
		    {
			    throw new NotConnectedException();
		    }
	    }


	    /// <summary>
		/// Opens the file.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <returns></returns>
		public Stream OpenFile(string path)
		{
			CheckIfConnected();
			return _client.OpenFileStream(path);
		}

		/// <summary>
		/// Adds the file.
		/// </summary>
		/// <param name="localPath">The local path.</param>
		/// <param name="remotePath">The remote path.</param>
		/// <returns></returns>
	    public string AddFile(string localPath, string remotePath)
	    {
		    CheckIfConnected();
		    return _client.CreateFile(localPath, remotePath);
	    }

	    /// <summary>
	    /// Adds the file.
	    /// </summary>
	    /// <param name="content">The content.</param>
	    /// <param name="remotePath">The remote path.</param>
	    /// <returns></returns>
	    public string AddFile(Stream content, string remotePath)
	    {
		    CheckIfConnected();
		    return _client.CreateFile(content, remotePath);
	    }
		public bool DeleteFile(string remotePath)
		{
			CheckIfConnected();
			// Files are removed through the directory delete call with its second argument set to
			// false.
			return _client.DeleteDirectory(remotePath, false);
		}
	}
}
