// Stand-in for Chilkat.SFtp, Chilkat.SFtpDir, Chilkat.SFtpFile and Chilkat.SshKey: an SFTP session with
// handle-based file and directory calls, handed on to SSH.NET.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using Renci.SshNet;
using Renci.SshNet.Sftp;

namespace Chilkat
{
    public class SshKey : ChilkatBase
    {
        internal PrivateKeyFile Key;

        /// <summary>Passphrase of an encrypted private key.</summary>
        public string Password { get; set; }

        /// <summary>Returns the text of a file, or null when it cannot be read.</summary>
        public string LoadText(string path)
        {
            try
            {
                string text = File.ReadAllText(path);
                Succeed("LoadText");
                return text;
            }
            catch (Exception ex)
            {
                Fail("LoadText", ex);
                return null;
            }
        }

        public bool FromOpenSshPrivateKey(string keyText)
        {
            try
            {
                var stream = new MemoryStream(Encoding.ASCII.GetBytes(keyText ?? string.Empty));
                Key = string.IsNullOrEmpty(Password) ? new PrivateKeyFile(stream) : new PrivateKeyFile(stream, Password);
                return Succeed("FromOpenSshPrivateKey");
            }
            catch (Exception ex)
            {
                return Fail("FromOpenSshPrivateKey", ex);
            }
        }

        public override void Dispose()
        {
            Key?.Dispose();
            Key = null;
        }
    }

    public class SFtpFile
    {
        internal SFtpFile(ISftpFile file)
        {
            Filename = file.Name;
            IsDirectory = file.IsDirectory;
            IsSymLink = file.IsSymbolicLink;
            Size64 = file.Length;
            LastModifiedTime = file.LastWriteTime;
        }

        public string Filename { get; }
        public bool IsDirectory { get; }
        public bool IsSymLink { get; }
        public long Size64 { get; }
        public string SizeStr => Size64.ToString(CultureInfo.InvariantCulture);
        public DateTime LastModifiedTime { get; }

        /// <summary>Last write time in invariant sortable form (yyyy-MM-ddTHH:mm:ss).</summary>
        public string LastModifiedTimeStr => LastModifiedTime.ToString("s", CultureInfo.InvariantCulture);
    }

    public class SFtpDir
    {
        private readonly List<SFtpFile> _files;

        internal SFtpDir(List<SFtpFile> files) => _files = files;

        public int NumFilesAndDirs => _files.Count;

        public SFtpFile GetFileObject(int index) => index >= 0 && index < _files.Count ? _files[index] : null;
    }

    public class SFtp : ChilkatBase
    {
        private sealed class OpenHandle
        {
            public string Path;
            public bool IsDirectory;
        }

        private readonly Dictionary<string, OpenHandle> _handles = new Dictionary<string, OpenHandle>();
        private SftpClient _client;
        private string _host;
        private int _port;
        private bool _transportOpen;
        private readonly StringBuilder _sessionLog = new StringBuilder();

        public int ConnectTimeoutMs { get; set; } = 30000;
        public int MaxPacketSize { get; set; } = 32768;
        public string HttpProxyHostname { get; set; }
        public int HttpProxyPort { get; set; }
        public string HttpProxyUsername { get; set; }
        public string HttpProxyPassword { get; set; }
        public string SocksHostname { get; set; }
        public int SocksPort { get; set; }
        public string SocksUsername { get; set; }
        public string SocksPassword { get; set; }
        public int SocksVersion { get; set; }
        public bool KeepSessionLog { get; set; }
        public bool VerboseLogging { get; set; }
        public string DebugLogFilePath { get; set; }
        public string SessionLog => _sessionLog.ToString();

        public bool IsConnected => _client != null ? _client.IsConnected : _transportOpen;

        private void Log(string line)
        {
            if (KeepSessionLog)
                _sessionLog.AppendLine(line);
            if (!string.IsNullOrEmpty(DebugLogFilePath))
            {
                try { File.AppendAllText(DebugLogFilePath, DateTime.Now.ToString("s", CultureInfo.InvariantCulture) + " " + line + Environment.NewLine); }
                catch (IOException) { }
            }
        }

        private bool Failed(string method, string message)
        {
            Log(method + " failed: " + message);
            return Fail(method, message);
        }

        /// <summary>Checks that the SSH server answers on host:port; authentication opens the session.</summary>
        public bool Connect(string hostname, int port)
        {
            Disconnect();
            _host = hostname;
            _port = port > 0 ? port : 22;
            try
            {
                using (var tcp = new TcpClient())
                {
                    var pending = tcp.BeginConnect(ProxyHostOr(hostname), ProxyPortOr(_port), null, null);
                    if (!pending.AsyncWaitHandle.WaitOne(ConnectTimeoutMs > 0 ? ConnectTimeoutMs : 30000))
                        return Failed("Connect", "Timed out connecting to " + hostname + ":" + _port);
                    tcp.EndConnect(pending);
                }
                _transportOpen = true;
                Log("Connected to " + hostname + ":" + _port);
                return Succeed("Connect");
            }
            catch (Exception ex)
            {
                return Failed("Connect", ex.Message);
            }
        }

        private string ProxyHostOr(string host) =>
            !string.IsNullOrEmpty(HttpProxyHostname) ? HttpProxyHostname : !string.IsNullOrEmpty(SocksHostname) ? SocksHostname : host;

        private int ProxyPortOr(int port) =>
            !string.IsNullOrEmpty(HttpProxyHostname) ? HttpProxyPort : !string.IsNullOrEmpty(SocksHostname) ? SocksPort : port;

        public bool AuthenticatePw(string login, string password) =>
            Authenticate("AuthenticatePw", login, new PasswordAuthenticationMethod(login, password ?? string.Empty));

        public bool AuthenticatePk(string username, SshKey privateKey)
        {
            if (privateKey?.Key == null)
                return Failed("AuthenticatePk", "No private key loaded");
            return Authenticate("AuthenticatePk", username, new PrivateKeyAuthenticationMethod(username, privateKey.Key));
        }

        public bool AuthenticatePwPk(string username, string password, SshKey privateKey)
        {
            if (privateKey?.Key == null)
                return Failed("AuthenticatePwPk", "No private key loaded");
            return Authenticate("AuthenticatePwPk", username,
                new PrivateKeyAuthenticationMethod(username, privateKey.Key),
                new PasswordAuthenticationMethod(username, password ?? string.Empty));
        }

        private bool Authenticate(string method, string user, params AuthenticationMethod[] methods)
        {
            if (!_transportOpen)
                return Failed(method, "Not connected; call Connect first");
            try
            {
                ConnectionInfo info;
                if (!string.IsNullOrEmpty(HttpProxyHostname))
                    info = new ConnectionInfo(_host, _port, user, ProxyTypes.Http, HttpProxyHostname, HttpProxyPort, HttpProxyUsername, HttpProxyPassword, methods);
                else if (!string.IsNullOrEmpty(SocksHostname))
                    info = new ConnectionInfo(_host, _port, user, SocksVersion == 5 ? ProxyTypes.Socks5 : ProxyTypes.Socks4, SocksHostname, SocksPort, SocksUsername, SocksPassword, methods);
                else
                    info = new ConnectionInfo(_host, _port, user, methods);
                if (ConnectTimeoutMs > 0)
                    info.Timeout = TimeSpan.FromMilliseconds(ConnectTimeoutMs);
                var client = new SftpClient(info);
                if (MaxPacketSize > 0)
                    client.BufferSize = (uint)MaxPacketSize;
                client.Connect();
                _client = client;
                Log("Authenticated as " + user);
                return Succeed(method);
            }
            catch (Exception ex)
            {
                return Failed(method, ex.Message);
            }
        }

        /// <summary>The SFTP subsystem is opened by authentication; this reports whether it is ready.</summary>
        public bool InitializeSftp() =>
            _client != null && _client.IsConnected ? Succeed("InitializeSftp") : Failed("InitializeSftp", "Not authenticated");

        private string Remote(string path) => string.IsNullOrEmpty(path) ? "." : path;

        private bool Run(string method, Action action)
        {
            if (_client == null || !_client.IsConnected)
                return Failed(method, "Not connected");
            try
            {
                action();
                Log(method + " ok");
                return Succeed(method);
            }
            catch (Exception ex)
            {
                return Failed(method, ex.Message);
            }
        }

        private string NewHandle(string path, bool isDirectory)
        {
            string handle = Guid.NewGuid().ToString("N");
            _handles[handle] = new OpenHandle { Path = path, IsDirectory = isDirectory };
            return handle;
        }

        /// <summary>Opens a remote file; returns a handle, or null when it cannot be opened as asked.</summary>
        public string OpenFile(string remotePath, string access, string createDisposition)
        {
            string path = Remote(remotePath);
            string handle = null;
            bool ok = Run("OpenFile", () =>
            {
                bool exists = _client.Exists(path);
                if (exists && _client.GetAttributes(path).IsDirectory)
                    throw new IOException(path + " is a directory");
                string disposition = (createDisposition ?? string.Empty).ToLowerInvariant();
                if (!exists && disposition == "openexisting")
                    throw new FileNotFoundException(path + " does not exist");
                if (disposition == "createnew" && exists)
                    throw new IOException(path + " already exists");
                if (!exists || disposition == "createtruncate")
                    using (_client.Create(path)) { }
                handle = NewHandle(path, false);
            });
            return ok ? handle : null;
        }

        public string OpenDir(string remotePath)
        {
            string path = Remote(remotePath);
            string handle = null;
            bool ok = Run("OpenDir", () =>
            {
                if (!_client.Exists(path) || !_client.GetAttributes(path).IsDirectory)
                    throw new DirectoryNotFoundException(path + " is not a directory");
                handle = NewHandle(path, true);
            });
            return ok ? handle : null;
        }

        public SFtpDir ReadDir(string handle)
        {
            SFtpDir result = null;
            if (handle == null || !_handles.TryGetValue(handle, out var open) || !open.IsDirectory)
            {
                Failed("ReadDir", "Invalid directory handle");
                return null;
            }
            Run("ReadDir", () =>
            {
                result = new SFtpDir(_client.ListDirectory(open.Path)
                    .Where(f => f.Name != "." && f.Name != "..")
                    .Select(f => new SFtpFile(f)).ToList());
            });
            return result;
        }

        public bool CloseHandle(string handle)
        {
            if (handle == null || !_handles.Remove(handle))
                return Failed("CloseHandle", "Invalid handle");
            return Succeed("CloseHandle");
        }

        public bool DownloadFile(string handle, string toFilename)
        {
            if (handle == null || !_handles.TryGetValue(handle, out var open) || open.IsDirectory)
                return Failed("DownloadFile", "Invalid file handle");
            return Run("DownloadFile", () =>
            {
                using (var local = File.Create(toFilename))
                    _client.DownloadFile(open.Path, local);
            });
        }

        public bool UploadFileByName(string remoteFilePath, string localFilePath) =>
            Run("UploadFileByName", () =>
            {
                using (var local = File.OpenRead(localFilePath))
                    _client.UploadFile(local, remoteFilePath, true);
            });

        public bool RenameFileOrDir(string oldPath, string newPath) => Run("RenameFileOrDir", () => _client.RenameFile(oldPath, newPath));

        public bool CreateDir(string path) => Run("CreateDir", () => _client.CreateDirectory(path));

        public bool RemoveFile(string path) => Run("RemoveFile", () => _client.DeleteFile(path));

        public bool RemoveDir(string path) => Run("RemoveDir", () => _client.DeleteDirectory(path));

        /// <summary>No directory listing is cached here, so there is nothing to clear.</summary>
        public void ClearCache() { }

        public void Disconnect()
        {
            _handles.Clear();
            if (_client != null)
            {
                if (_client.IsConnected)
                    _client.Disconnect();
                _client.Dispose();
                _client = null;
                Log("Disconnected");
            }
            _transportOpen = false;
        }

        public override void Dispose() => Disconnect();
    }
}
