// Stand-in for edtFTPnet/PRO: the enums and settings types its callers set (protocol, modes, proxy, logging).
using System;
using System.Text;

namespace EnterpriseDT.Net.Ftp
{
    public enum FileTransferProtocol { FTP, FTPSExplicit, FTPSImplicit, SFTP }

    public enum FTPConnectMode { ACTIVE, PASV }

    public enum FTPTransferType { ASCII, BINARY }

    /// <summary>SSL/TLS levels for FTPS; the numbers follow the callers' own SSL version setting.</summary>
    public enum SSLFTPSSLVersion { SSL3 = 0, TLS1 = 1, AutoDetect = 2, TLS11 = 3, TLS12 = 4 }

    public class PortRange
    {
        public int LowPort { get; set; }
        public int HighPort { get; set; }
    }

    public class BytesTransferredEventArgs : EventArgs
    {
        public BytesTransferredEventArgs(string remoteFile, long byteCount)
        {
            RemoteFile = remoteFile;
            ByteCount = byteCount;
        }

        public string RemoteFile { get; }
        public long ByteCount { get; }
    }

    public delegate void BytesTransferredHandler(object sender, BytesTransferredEventArgs e);

    /// <summary>One entry of a remote directory listing.</summary>
    public class FTPFile
    {
        public FTPFile(string name, bool dir, bool link, long size, DateTime lastModified)
        {
            Name = name;
            Dir = dir;
            Link = link;
            Size = size;
            LastModified = lastModified;
        }

        public string Name { get; }
        public bool Dir { get; }
        public bool Link { get; }
        public long Size { get; }
        public DateTime LastModified { get; }

        public override string ToString() => Name;
    }
}

namespace EnterpriseDT.Net.Proxy
{
    public enum ProxyType { None, SOCKS4, SOCKS4A, SOCKS5, HTTP }

    public class ProxySettings
    {
        public string ProxyAddress { get; set; }
        public int ProxyPort { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public ProxyType ProxyType { get; set; }
    }
}

namespace EnterpriseDT.Net.Ssh
{
    public enum AuthenticationType { Password, PublicKey, PublicKeyAndPassword }
}

namespace EnterpriseDT.Util.Debug
{
    public enum LogLevel { Off = 0, Fatal = 1, Error = 2, Warning = 3, Information = 4, Debug = 5, All = 6 }
}
