// Stand-in for edtFTPnet/PRO's FTPConnection / ExFTPConnection: the connection settings and file operations
// its callers use, handed on to a protocol back end (SSH.NET for SFTP, FluentFTP for FTP and FTPS).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using EnterpriseDT.Util.Debug;

namespace EnterpriseDT.Net.Ftp
{
    public class FTPConnection : IDisposable
    {
        private static readonly object LogLock = new object();

        /// <summary>Process-wide log file; lines are appended while LogLevel is not Off.</summary>
        public static string LogFile { get; set; }

        public static LogLevel LogLevel { get; set; } = LogLevel.Off;

        internal static void Log(LogLevel level, string message)
        {
            if (LogLevel == LogLevel.Off || level > LogLevel || string.IsNullOrEmpty(LogFile))
                return;
            lock (LogLock)
            {
                File.AppendAllText(LogFile, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " " + level + " " + message + Environment.NewLine);
            }
        }

        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }

        /// <summary>Timeout in milliseconds; 0 leaves the back end's default.</summary>
        public int Timeout { get; set; }

        public FTPConnectMode ConnectMode { get; set; } = FTPConnectMode.PASV;
        public FTPTransferType TransferType { get; set; } = FTPTransferType.BINARY;
        public Encoding CommandEncoding { get; set; } = Encoding.UTF8;
        public int TransferBufferSize { get; set; } = 4096;
        public PortRange ActivePortRange { get; } = new PortRange();
        public bool AutoPassiveIPSubstitution { get; set; }
        public bool EventsEnabled { get; set; } = true;

        public event BytesTransferredHandler BytesTransferred;

        internal void OnBytesTransferred(string remoteFile, long byteCount)
        {
            if (EventsEnabled)
                BytesTransferred?.Invoke(this, new BytesTransferredEventArgs(remoteFile, byteCount));
        }

        internal IFtpBackend Backend;

        public bool IsConnected => Backend != null && Backend.IsConnected;

        /// <summary>Current remote working directory.</summary>
        public string ServerDirectory => RequireConnection().WorkingDirectory;

        internal virtual IFtpBackend CreateBackend() => new FluentFtpBackend(this, FileTransferProtocol.FTP);

        public virtual void Connect()
        {
            if (string.IsNullOrEmpty(ServerAddress))
                throw new FTPException("ServerAddress is not set");
            Close();
            Log(LogLevel.Information, "Connecting to " + ServerAddress + ":" + ServerPort);
            var backend = CreateBackend();
            backend.Connect();
            Backend = backend;
            Log(LogLevel.Information, "Connected, working directory " + backend.WorkingDirectory);
        }

        public virtual void Close()
        {
            if (Backend == null)
                return;
            try { Backend.Dispose(); }
            finally { Backend = null; }
            Log(LogLevel.Information, "Closed connection to " + ServerAddress);
        }

        internal IFtpBackend RequireConnection()
        {
            if (Backend == null || !Backend.IsConnected)
                throw new FTPException("The connection to " + ServerAddress + " is not open");
            return Backend;
        }

        public void Dispose() => Close();
    }

    public class ExFTPConnection : FTPConnection
    {
        private bool _resumeNext;

        public Proxy.ProxySettings ProxySettings { get; } = new Proxy.ProxySettings();

        /// <summary>The next upload continues the remote file from its current length.</summary>
        public void ResumeNextTransfer() => _resumeNext = true;

        public void UploadFile(string localPath, string remoteFile)
        {
            var backend = RequireConnection();
            bool resume = _resumeNext;
            _resumeNext = false;
            Log(LogLevel.Information, (resume ? "Resuming upload of " : "Uploading ") + localPath + " to " + remoteFile);
            backend.Upload(localPath, remoteFile, resume, n => OnBytesTransferred(remoteFile, n));
        }

        public void DownloadFile(string localPath, string remoteFile)
        {
            var backend = RequireConnection();
            Log(LogLevel.Information, "Downloading " + remoteFile + " to " + localPath);
            backend.Download(localPath, remoteFile, n => OnBytesTransferred(remoteFile, n));
        }

        public void ChangeWorkingDirectory(string directory) => RequireConnection().ChangeDirectory(directory);

        public void ChangeWorkingDirectoryUp() => RequireConnection().ChangeDirectory("..");

        public void RenameFile(string from, string to) => RequireConnection().Rename(from, to);

        public void CreateDirectory(string directory) => RequireConnection().CreateDirectory(directory);

        public void DeleteFile(string remoteFile) => RequireConnection().DeleteFile(remoteFile);

        /// <summary>Deletes a directory with everything below it.</summary>
        public void DeleteDirectoryTree(string directory)
        {
            var backend = RequireConnection();
            string root = directory.TrimEnd('/');
            if (root.Length == 0)
                root = "/";
            foreach (var entry in backend.List(root))
            {
                string child = root == "/" ? "/" + entry.Name : root + "/" + entry.Name;
                if (entry.Dir && !entry.Link)
                    DeleteDirectoryTree(child);
                else
                    backend.DeleteFile(child);
            }
            backend.DeleteDirectory(root);
        }

        public bool DirectoryExists(string directory) => RequireConnection().DirectoryExists(directory);

        /// <summary>Entries of the working directory, without "." and "..".</summary>
        public FTPFile[] GetFileInfos() => RequireConnection().List(".").ToArray();

        public FTPFile[] GetFileInfos(string directory) => RequireConnection().List(directory).ToArray();

        /// <summary>Names of the entries of the working directory.</summary>
        public string[] GetFiles() => GetFileInfos().Select(f => f.Name).ToArray();
    }

    public class FTPException : Exception
    {
        public FTPException(string message) : base(message) { }
        public FTPException(string message, Exception inner) : base(message, inner) { }
    }

    internal interface IFtpBackend : IDisposable
    {
        void Connect();
        bool IsConnected { get; }
        string WorkingDirectory { get; }
        void ChangeDirectory(string directory);
        void Upload(string localPath, string remoteFile, bool resume, Action<long> progress);
        void Download(string localPath, string remoteFile, Action<long> progress);
        void Rename(string from, string to);
        void CreateDirectory(string directory);
        void DeleteFile(string remoteFile);
        void DeleteDirectory(string directory);
        bool DirectoryExists(string directory);
        IList<FTPFile> List(string directory);
    }
}
