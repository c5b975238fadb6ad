' Defines one remote file-transfer session for every protocol in ConnectionType. Properties carry
' the host, port, credentials, key file, proxy, TLS version range and transfer options. Methods
' connect, disconnect, move between remote directories, and transfer, rename and delete files and
' directories. Listings come back in three shapes: a plain ArrayList, a DataTable with metadata,
' or typed FTPFile entries.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data

Public Interface ISftpConnection

#Region " Methods "
    Sub Connect()
    Sub UploadFile(ByVal localFile As String, ByVal remoteFile As String)
    Sub ChangeRemoteDirectory(ByVal remoteDirectory As String)
    Sub DownloadFile(ByVal localFile As String, ByVal remoteFile As String)
    Sub DownloadRemoteFile(ByVal localFile As String, ByVal remoteFile As String)
    Sub Disconnect()
    Sub CreateRemoteDirectory(ByVal remoteDirectory As String)
    Sub DeleteRemoteFile(ByVal remoteFile As String)
    ''' <summary>
    ''' Its filter defaults to "*", while the listing methods below default to an empty string.
    ''' </summary>
    Sub DeleteDirectoryFiles(ByVal directory As String, Optional ByVal fileFilter As String = "*")
    Sub DeleteRemoteDirectory(ByVal remoteDirectory As String)
    Sub RenameFile(ByVal currentFileName As String, ByVal newFileName As String)
    Function GetRemoteFiles(Optional ByVal filter As String = "") As ArrayList
    Function GetRemoteFilesWithMetadata(Optional ByVal filter As String = "") As DataTable
    Function DoesRemoteFileExist(ByVal remoteFile As String) As Boolean
    Function DoesRemoteDirectoryExist(ByVal remoteDirectory As String) As Boolean
    ''' <summary>
    ''' Takes no directory argument, unlike GetRemoteDirectoryListing, which names the directory to
    ''' list.
    ''' </summary>
    Function GetDirectoryListing(Optional ByVal filter As String = "") As IList(Of FTPFile)
    Function GetRemoteDirectoryListing(ByVal remoteDirectory As String, Optional ByVal filter As String = "") As IList(Of FTPFile)
    Sub SetLogLocation(ByVal locationPath As String)

#End Region

#Region " Properties "
    Property DirectoryUponConnection() As String
    Property Timeout() As Integer
    Property Host() As String
    Property Port() As Integer
    Property Username() As String
    Property Password() As String
    ''' <summary>
    ''' Typed by SFTPAuthenticationMode, so the only named choices are ByPassword and ByKeyFile.
    ''' </summary>
    Property AuthenticationMode() As SFTPAuthenticationMode
    Property KeyFile() As String
    Property KeyFilePassPhrase() As String
    Property ProxyPassword() As String
    Property ProxyPort() As Integer
    Property ProxyType() As ProxyType
    Property ProxyUsername() As String
    Property ProxyHost() As String
    Property UseProxy() As Boolean
    Property ReuseConnection() As Boolean
    Property DefaultDirectory() As String
    Property ConnectionType() As ConnectionType
    Property TransferBufferSize() As Integer
    Property UseBinaryTransfer() As Boolean
    Property UsePassiveMode() As Boolean
    Property IgnoreServerIP() As Boolean
    ''' <summary>
    ''' Read-only, like WorkingDirectory, so callers can only observe the session state and never
    ''' set it.
    ''' </summary>
    ReadOnly Property IsConnected As Boolean
    ''' <summary>
    ''' SSLVersion and MaxSSLVersion share the SFTPSSLVersion type, whose numeric values do not
    ''' follow TLS order.
    ''' </summary>
    Property SSLVersion() As SFTPSSLVersion
    Property MaxSSLVersion() As SFTPSSLVersion
    ReadOnly Property WorkingDirectory As String

#End Region

End Interface
