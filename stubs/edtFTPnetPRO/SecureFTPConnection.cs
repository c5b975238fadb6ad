// Stand-in for edtFTPnet/PRO's SecureFTPConnection: picks the protocol back end (SSH.NET for SFTP,
// FluentFTP for FTP, explicit FTPS and implicit FTPS) and holds the SSH/SSL settings its callers set.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Authentication;
using EnterpriseDT.Net.Ssh;
using FluentFTP;
using FluentFTP.Proxy.SyncProxy;
using Renci.SshNet;

namespace EnterpriseDT.Net.Ftp
{
    public class SecureFTPConnection : ExFTPConnection
    {
        public FileTransferProtocol Protocol { get; set; } = FileTransferProtocol.FTP;

        /// <summary>The library's own licence fields; the stand-in keeps them and needs none.</summary>
        public string LicenseKey { get; set; }
        public string LicenseOwner { get; set; }

        public int SSHMaxPacketSize { get; set; } = 32768;
        public string ClientPrivateKeyFile { get; set; }
        public string ClientPrivateKeyPassphrase { get; set; }
        public AuthenticationType AuthenticationMethod { get; set; } = AuthenticationType.Password;
        public SSLFTPSSLVersion MinSSLVersion { get; set; } = SSLFTPSSLVersion.AutoDetect;
        public SSLFTPSSLVersion MaxSSLVersion { get; set; } = SSLFTPSSLVersion.AutoDetect;

        internal override IFtpBackend CreateBackend()
        {
            if (Protocol == FileTransferProtocol.SFTP)
                return new SshNetSftpBackend(this);
            return new FluentFtpBackend(this, Protocol);
        }

        internal SslProtocols GetSslProtocols()
        {
            if (MinSSLVersion == SSLFTPSSLVersion.AutoDetect && MaxSSLVersion == SSLFTPSSLVersion.AutoDetect)
                return SslProtocols.None;
            var order = new[] { SSLFTPSSLVersion.SSL3, SSLFTPSSLVersion.TLS1, SSLFTPSSLVersion.TLS11, SSLFTPSSLVersion.TLS12 };
            var flags = new[] { SslProtocols.Ssl3, SslProtocols.Tls, SslProtocols.Tls11, SslProtocols.Tls12 };
            int low = MinSSLVersion == SSLFTPSSLVersion.AutoDetect ? 0 : Array.IndexOf(order, MinSSLVersion);
            int high = MaxSSLVersion == SSLFTPSSLVersion.AutoDetect ? order.Length - 1 : Array.IndexOf(order, MaxSSLVersion);
            var result = SslProtocols.None;
            for (int i = Math.Max(0, low); i <= high; i++)
                result |= flags[i];
            return result;
        }
    }

    /// <summary>SFTP over SSH.NET.</summary>
    internal sealed class SshNetSftpBackend : IFtpBackend
    {
        private readonly SecureFTPConnection _settings;
        private SftpClient _client;

        public SshNetSftpBackend(SecureFTPConnection settings) => _settings = settings;

        public void Connect()
        {
            var s = _settings;
            var methods = new List<AuthenticationMethod>();
            if (s.AuthenticationMethod == AuthenticationType.PublicKey || s.AuthenticationMethod == AuthenticationType.PublicKeyAndPassword)
            {
                var key = string.IsNullOrEmpty(s.ClientPrivateKeyPassphrase)
                    ? new PrivateKeyFile(s.ClientPrivateKeyFile)
                    : new PrivateKeyFile(s.ClientPrivateKeyFile, s.ClientPrivateKeyPassphrase);
                methods.Add(new PrivateKeyAuthenticationMethod(s.UserName, key));
            }
            if (s.AuthenticationMethod != AuthenticationType.PublicKey)
                methods.Add(new PasswordAuthenticationMethod(s.UserName, s.Password ?? string.Empty));

            int port = s.ServerPort > 0 ? s.ServerPort : 22;
            var proxy = s.ProxySettings;
            ConnectionInfo info;
            if (proxy.ProxyType != Proxy.ProxyType.None && !string.IsNullOrEmpty(proxy.ProxyAddress))
            {
                ProxyTypes type = proxy.ProxyType == Proxy.ProxyType.HTTP ? ProxyTypes.Http
                    : proxy.ProxyType == Proxy.ProxyType.SOCKS5 ? ProxyTypes.Socks5 : ProxyTypes.Socks4;
                info = new ConnectionInfo(s.ServerAddress, port, s.UserName, type, proxy.ProxyAddress, proxy.ProxyPort,
                    proxy.UserName, proxy.Password, methods.ToArray());
            }
            else
            {
                info = new ConnectionInfo(s.ServerAddress, port, s.UserName, methods.ToArray());
            }
            if (s.Timeout > 0)
                info.Timeout = TimeSpan.FromMilliseconds(s.Timeout);
            if (s.CommandEncoding != null)
                info.Encoding = s.CommandEncoding;

            var client = new SftpClient(info);
            if (s.SSHMaxPacketSize > 0)
                client.BufferSize = (uint)s.SSHMaxPacketSize;
            if (s.Timeout > 0)
                client.OperationTimeout = TimeSpan.FromMilliseconds(s.Timeout);
            client.Connect();
            _client = client;
        }

        public bool IsConnected => _client != null && _client.IsConnected;

        public string WorkingDirectory => _client.WorkingDirectory;

        public void ChangeDirectory(string directory) => _client.ChangeDirectory(directory);

        public void Upload(string localPath, string remoteFile, bool resume, Action<long> progress)
        {
            using (var local = File.OpenRead(localPath))
            {
                if (resume && _client.Exists(remoteFile))
                {
                    long offset = _client.GetAttributes(remoteFile).Size;
                    local.Seek(offset, SeekOrigin.Begin);
                    using (var remote = _client.Open(remoteFile, FileMode.Open, FileAccess.Write))
                    {
                        remote.Seek(offset, SeekOrigin.Begin);
                        var buffer = new byte[Math.Max(4096, _settings.TransferBufferSize)];
                        long total = offset;
                        int read;
                        while ((read = local.Read(buffer, 0, buffer.Length)) > 0)
                        {
                            remote.Write(buffer, 0, read);
                            total += read;
                            progress(total);
                        }
                    }
                    return;
                }
                _client.UploadFile(local, remoteFile, true, n => progress((long)n));
            }
        }

        public void Download(string localPath, string remoteFile, Action<long> progress)
        {
            using (var local = File.Create(localPath))
                _client.DownloadFile(remoteFile, local, n => progress((long)n));
        }

        public void Rename(string from, string to) => _client.RenameFile(from, to);

        public void CreateDirectory(string directory) => _client.CreateDirectory(directory);

        public void DeleteFile(string remoteFile) => _client.DeleteFile(remoteFile);

        public void DeleteDirectory(string directory) => _client.DeleteDirectory(directory);

        public bool DirectoryExists(string directory) =>
            _client.Exists(directory) && _client.GetAttributes(directory).IsDirectory;

        public IList<FTPFile> List(string directory) =>
            _client.ListDirectory(directory)
                .Where(f => f.Name != "." && f.Name != "..")
                .Select(f => new FTPFile(f.Name, f.IsDirectory, f.IsSymbolicLink, f.Length, f.LastWriteTime))
                .ToList();

        public void Dispose()
        {
            if (_client == null)
                return;
            if (_client.IsConnected)
                _client.Disconnect();
            _client.Dispose();
            _client = null;
        }
    }

    /// <summary>FTP, explicit FTPS and implicit FTPS over FluentFTP.</summary>
    internal sealed class FluentFtpBackend : IFtpBackend
    {
        private readonly FTPConnection _settings;
        private readonly FileTransferProtocol _protocol;
        private FtpClient _client;

        public FluentFtpBackend(FTPConnection settings, FileTransferProtocol protocol)
        {
            _settings = settings;
            _protocol = protocol;
        }

        public void Connect()
        {
            var s = _settings;
            int port = s.ServerPort > 0 ? s.ServerPort : (_protocol == FileTransferProtocol.FTPSImplicit ? 990 : 21);
            var credentials = new NetworkCredential(s.UserName, s.Password);
            var proxy = (s as ExFTPConnection)?.ProxySettings;
            FtpClient client;
            if (proxy != null && proxy.ProxyType != Proxy.ProxyType.None && !string.IsNullOrEmpty(proxy.ProxyAddress))
            {
                var profile = new FtpProxyProfile
                {
                    ProxyHost = proxy.ProxyAddress,
                    ProxyPort = proxy.ProxyPort,
                    ProxyCredentials = new NetworkCredential(proxy.UserName, proxy.Password),
                    FtpHost = s.ServerAddress,
                    FtpPort = port,
                    FtpCredentials = credentials
                };
                switch (proxy.ProxyType)
                {
                    case Proxy.ProxyType.HTTP: client = new FtpClientHttp11Proxy(profile); break;
                    case Proxy.ProxyType.SOCKS4: client = new FtpClientSocks4Proxy(profile); break;
                    case Proxy.ProxyType.SOCKS4A: client = new FtpClientSocks4aProxy(profile); break;
                    default: client = new FtpClientSocks5Proxy(profile); break;
                }
            }
            else
            {
                client = new FtpClient(s.ServerAddress, credentials, port);
            }

            var config = client.Config;
            config.EncryptionMode = _protocol == FileTransferProtocol.FTPSImplicit ? FtpEncryptionMode.Implicit
                : _protocol == FileTransferProtocol.FTPSExplicit ? FtpEncryptionMode.Explicit : FtpEncryptionMode.None;
            if (s is SecureFTPConnection secure)
                config.SslProtocols = secure.GetSslProtocols();
            if (s.ConnectMode == FTPConnectMode.ACTIVE)
            {
                config.DataConnectionType = FtpDataConnectionType.PORT;
                if (s.ActivePortRange.LowPort > 0 && s.ActivePortRange.HighPort >= s.ActivePortRange.LowPort)
                    config.ActivePorts = Enumerable.Range(s.ActivePortRange.LowPort, s.ActivePortRange.HighPort - s.ActivePortRange.LowPort + 1);
            }
            else
            {
                // Substitution uses the control connection's address instead of the one the server returns.
                config.DataConnectionType = s.AutoPassiveIPSubstitution ? FtpDataConnectionType.PASVUSE : FtpDataConnectionType.PASV;
            }
            var dataType = s.TransferType == FTPTransferType.ASCII ? FtpDataType.ASCII : FtpDataType.Binary;
            config.UploadDataType = dataType;
            config.DownloadDataType = dataType;
            if (s.Timeout > 0)
            {
                config.ConnectTimeout = s.Timeout;
                config.ReadTimeout = s.Timeout;
                config.DataConnectionConnectTimeout = s.Timeout;
                config.DataConnectionReadTimeout = s.Timeout;
            }
            if (s.TransferBufferSize > 0)
                config.TransferChunkSize = s.TransferBufferSize;
            if (s.CommandEncoding != null)
                client.Encoding = s.CommandEncoding;

            client.Connect();
            _client = client;
        }

        public bool IsConnected => _client != null && _client.IsConnected;

        public string WorkingDirectory => _client.GetWorkingDirectory();

        public void ChangeDirectory(string directory) => _client.SetWorkingDirectory(directory);

        public void Upload(string localPath, string remoteFile, bool resume, Action<long> progress)
        {
            var status = _client.UploadFile(localPath, remoteFile, resume ? FtpRemoteExists.Resume : FtpRemoteExists.Overwrite,
                false, FtpVerify.None, p => progress(p.TransferredBytes));
            if (status == FtpStatus.Failed)
                throw new FTPException("Upload of " + localPath + " to " + remoteFile + " failed");
        }

        public void Download(string localPath, string remoteFile, Action<long> progress)
        {
            var status = _client.DownloadFile(localPath, remoteFile, FtpLocalExists.Overwrite, FtpVerify.None, p => progress(p.TransferredBytes));
            if (status == FtpStatus.Failed)
                throw new FTPException("Download of " + remoteFile + " to " + localPath + " failed");
        }

        public void Rename(string from, string to) => _client.Rename(from, to);

        public void CreateDirectory(string directory) => _client.CreateDirectory(directory);

        public void DeleteFile(string remoteFile) => _client.DeleteFile(remoteFile);

        public void DeleteDirectory(string directory) => _client.DeleteDirectory(directory);

        public bool DirectoryExists(string directory) => _client.DirectoryExists(directory);

        public IList<FTPFile> List(string directory) =>
            (directory == "." ? _client.GetListing() : _client.GetListing(directory))
                .Where(f => f.Name != "." && f.Name != "..")
                .Select(f => new FTPFile(f.Name, f.Type == FtpObjectType.Directory, f.Type == FtpObjectType.Link, f.Size, f.Modified))
                .ToList();

        public void Dispose()
        {
            if (_client == null)
                return;
            if (_client.IsConnected)
                _client.Disconnect();
            _client.Dispose();
            _client = null;
        }
    }
}
