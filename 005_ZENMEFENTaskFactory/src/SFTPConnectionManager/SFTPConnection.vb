' Wraps one backend transfer object behind a single class that picks the backend from a connection
' type, forwards settings and file operations to it, and rebuilds it on demand. Disconnect can
' discard the backend object, keeping it aside. The next operation that calls Reconnect or Connect
' then builds a fresh object of the same kind, copies every setting across from the discarded one,
' and connects it. Operations raise FireDebugInfo before they run. Backend failures while
' connecting surface as SftpConnectionException, and refused overwrites surface as
' SftpActionFailedException.
Imports ZENMEFEN.TaskFactory.SFTP
Imports System.Globalization
Imports System.IO

Namespace SFTPConnectionManager
    Public Class SFTPConnection

#Region " Events "
        ''' <summary>
        ''' Raised with a plain text message at the start of most operations; UploadFile and
        ''' DeleteRemoteFile raise none.
        ''' </summary>
        Public Event FireDebugInfo(ByVal debugInfo As String)
#End Region

#Region "Fields"
        ''' <summary>
        ''' The live backend object, which is Nothing only between a Disconnect that discards it and
        ''' the next rebuild.
        ''' </summary>
        Private WithEvents mConnection As ISftpConnection
        ''' <summary>
        ''' Holds the object discarded by Disconnect until its settings are copied onto a rebuilt one.
        ''' </summary>
        Private mDisconnectedConnection As ISftpConnection
        ''' <summary>
        ''' Remembered so that every rebuild creates the same backend kind; the only constructor
        ''' overwrites this default.
        ''' </summary>
        Private _connectionType As Enums.ConnectionTypeEnum = Enums.ConnectionTypeEnum.SFTP__SSH_FTP
#End Region

#Region "Constructors"
        ''' <summary>
        ''' The backend object exists as soon as construction finishes, so the properties can be set
        ''' before the first Connect.
        ''' </summary>
        Public Sub New(connectionType As Enums.ConnectionTypeEnum)
            _connectionType = connectionType
            SetConnectionType(_connectionType)
        End Sub
#End Region

#Region "Methods"
        ''' <summary>
        ''' SFTP__SSH_FTP selects the ChilkatSftp backend and any other value selects
        ''' EdtFtpNetProSftp, which is then told the exact type requested.
        ''' </summary>
        Private Sub SetConnectionType(type As Enums.ConnectionTypeEnum)
            If (type = Enums.ConnectionTypeEnum.SFTP__SSH_FTP) Then
                mConnection = New ChilkatSftp()
                mConnection.ConnectionType = Enums.ConnectionTypeEnum.SFTP__SSH_FTP
            Else
                mConnection = New ZENMEFEN.TaskFactory.SFTP.EdtFtpNetProSftp
                mConnection.ConnectionType = type
            End If
            ' When this is a rebuild after Disconnect, the discarded object's settings override
            ' the fresh defaults. Clearing the holder afterwards makes the copy happen once and
            ' drops the last reference to the old object.
            If (mDisconnectedConnection IsNot Nothing) Then
                CopySettings(mDisconnectedConnection, mConnection)
                mDisconnectedConnection = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Copies each configurable setting exposed by the properties of this class from one
        ''' backend object to another. Connection state and the log location are not transferred.
        ''' </summary>
        Private Sub CopySettings(source As ISftpConnection, target As ISftpConnection)
            ' The discarded object's ConnectionType replaces the one SetConnectionType just
            ' assigned, so a type changed through the ConnectionType property survives the
            ' rebuild.
            target.ConnectionType = source.ConnectionType
            target.DirectoryUponConnection = source.DirectoryUponConnection
            target.Timeout = source.Timeout
            target.Host = source.Host
            target.Port = source.Port
            target.Username = source.Username
            target.Password = source.Password
            target.AuthenticationMode = source.AuthenticationMode
            target.KeyFile = source.KeyFile
            target.KeyFilePassPhrase = source.KeyFilePassPhrase
            target.ProxyHost = source.ProxyHost
            target.ProxyPassword = source.ProxyPassword
            target.ProxyPort = source.ProxyPort
            target.ProxyType = source.ProxyType
            target.ProxyUsername = source.ProxyUsername
            target.UseProxy = source.UseProxy
            target.ReuseConnection = source.ReuseConnection
            target.DefaultDirectory = source.DefaultDirectory
            target.TransferBufferSize = source.TransferBufferSize
            target.UseBinaryTransfer = source.UseBinaryTransfer
            target.UsePassiveMode = source.UsePassiveMode
            target.IgnoreServerIP = source.IgnoreServerIP
            target.SSLVersion = source.SSLVersion
            target.MaxSSLVersion = source.MaxSSLVersion
        End Sub

        ''' <summary>
        ''' Rebuilds the backing object if Disconnect cleared it, and connects only when it is not
        ''' already connected. Settings assigned through the properties below are copied from the
        ''' discarded object onto a rebuilt object.
        ''' </summary>
        Private Sub Reconnect()
            ' Example: with ReuseConnection False, Disconnect clears mConnection. A later
            ' GetRemoteFiles("*.txt") arrives here, rebuilds the object with the old Host, Port
            ' and credentials, finds it not connected, and calls Connect.
            If (mConnection Is Nothing) Then SetConnectionType(_connectionType)
            If (mConnection.IsConnected = False) Then
                Connect()
            End If
        End Sub

        ''' <summary>
        ''' Also rebuilds a discarded backend, so it can be called directly after Disconnect. It
        ''' connects unconditionally, unlike Reconnect, which skips an object that is already
        ''' connected.
        ''' </summary>
        Public Sub Connect()
            RaiseEvent FireDebugInfo("Connect method called")
            If (mConnection Is Nothing) Then SetConnectionType(_connectionType)
            Try
                mConnection.Connect()
            Catch ex As Exception
                ' Any backend failure is rethrown as SftpConnectionException, carrying over only
                ' the message text.
                Throw New SftpConnectionException(ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' The existence check runs only when overwriting is refused. DoesRemoteFileExist calls
        ''' Reconnect again, which does nothing because the connection was just ensured.
        ''' </summary>
        Public Sub UploadFile(ByVal localFile As String, ByVal remoteFile As String, overwriteRemoteFile As Boolean)
            Reconnect()
            If overwriteRemoteFile = False Then
                If DoesRemoteFileExist(remoteFile) Then
                    ' Nothing is uploaded when this throws; the connection opened by Reconnect
                    ' stays open.
                    Throw New SftpActionFailedException("Cannot upload file " & remoteFile & " because the file already exists and the setting for Overwrite Remote Files is set to false")
                End If
            End If
            mConnection.UploadFile(localFile, remoteFile)
        End Sub

        Public Sub ChangeRemoteDirectory(remoteDirectory As String)
            RaiseEvent FireDebugInfo("Changing remote directory to '" + remoteDirectory + "'")
            Reconnect()
            mConnection.ChangeRemoteDirectory(remoteDirectory)
        End Sub

        Public Sub RenameFile(ByVal currentFileName As String, ByVal newFileName As String)
            RaiseEvent FireDebugInfo("Renaming file from '" + currentFileName + "' to '" + newFileName + "'")
            Reconnect()
            mConnection.RenameFile(currentFileName, newFileName)
        End Sub

        ''' <summary>
        ''' The connection is ensured before the local check, so a refused download still leaves the
        ''' backend connected.
        ''' </summary>
        Public Sub DownloadFile(ByVal localFile As String, ByVal remoteFile As String, ByVal overwriteLocalFile As Boolean)
            RaiseEvent FireDebugInfo("Downloading remote file '" + remoteFile + "' to '" + localFile + "'")
            Reconnect()
            ' With overwriteLocalFile True, an existing local file is passed to the backend, which
            ' decides what happens to it.
            If (File.Exists(localFile) And overwriteLocalFile = False) Then
                Throw New SftpActionFailedException("Local file " & localFile & " already exist and the setting for Overwrite Local Files is set to false")
            End If
            mConnection.DownloadFile(localFile, remoteFile)
        End Sub

        ''' <summary>
        ''' Same guard and connection handling as DownloadFile, but it delegates to the backend's
        ''' DownloadRemoteFile.
        ''' </summary>
        Public Sub DownloadRemoteFile(ByVal localFile As String, ByVal remoteFile As String, ByVal overwriteLocalFile As Boolean)
            RaiseEvent FireDebugInfo("Downloading remote file '" + remoteFile + "' to '" + localFile + "'")
            Reconnect()
            If (File.Exists(localFile) And overwriteLocalFile = False) Then
                Throw New SftpActionFailedException("Local file " & localFile & " already exist and the setting for Overwrite Local Files is set to false")
            End If
            mConnection.DownloadRemoteFile(localFile, remoteFile)
        End Sub

        ''' <summary>
        ''' True between a Disconnect that discarded the backend and the next rebuild; property
        ''' accessors fail during that window.
        ''' </summary>
        Friend ReadOnly Property IsConnectionObjectNull As Boolean
            Get
                Return (mConnection Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Does nothing when not connected or when ReuseConnection is set; in those cases the
        ''' backend stays as it is.
        ''' </summary>
        Public Sub Disconnect()
            ' AndAlso keeps the ReuseConnection getter from running when mConnection is Nothing,
            ' because IsConnected is checked first and returns False then.
            If (IsConnected AndAlso Not ReuseConnection) Then
                mConnection.Disconnect()
                ' Kept aside rather than dropped, so SetConnectionType can copy its settings onto
                ' the replacement.
                mDisconnectedConnection = mConnection
                mConnection = Nothing
            End If
        End Sub

        Public Sub CreateRemoteDirectory(ByVal remoteDirectory As String)
            RaiseEvent FireDebugInfo("Creating remote directory '" + remoteDirectory + "'")
            Reconnect()
            mConnection.CreateRemoteDirectory(remoteDirectory)
        End Sub

        ''' <summary>
        ''' Ensures a connection and deletes without any debug message or existence check.
        ''' </summary>
        Public Sub DeleteRemoteFile(ByVal remoteFile As String)
            Reconnect()
            mConnection.DeleteRemoteFile(remoteFile)
        End Sub

        ''' <summary>
        ''' The default filter "*.*" is passed through unchanged to the backend.
        ''' </summary>
        Public Sub DeleteDirectoryFiles(ByVal directory As String, Optional ByVal fileFilter As String = "*.*")
            RaiseEvent FireDebugInfo("DeleteDirectoryFiles called for '" + directory + "'" + " with filter '" + fileFilter + "'")
            ' Changing into the directory also performs the Reconnect; the same directory is still
            ' passed to the backend call below.
            ChangeRemoteDirectory(directory)
            mConnection.DeleteDirectoryFiles(directory, fileFilter)
        End Sub

        Public Sub DeleteRemoteDirectory(ByVal remoteDirectory As String)
            Reconnect()
            RaiseEvent FireDebugInfo("Deleting remote directory '" + remoteDirectory + "'")
            mConnection.DeleteRemoteDirectory(remoteDirectory)
        End Sub

        ''' <summary>
        ''' An empty filter is forwarded as is, and the backend defines what it matches.
        ''' </summary>
        Public Function GetRemoteFiles(Optional ByVal filter As String = "") As ArrayList
            RaiseEvent FireDebugInfo("GetRemoteFiles called")
            Reconnect()
            Return mConnection.GetRemoteFiles(filter)
        End Function

        ''' <summary>
        ''' Same connection handling as GetRemoteFiles, but the backend returns the listing as a
        ''' DataTable.
        ''' </summary>
        Public Function GetRemoteFilesWithMetadata(Optional ByVal filter As String = "") As DataTable
            RaiseEvent FireDebugInfo("GetRemoteFilesWithMetadata called")
            Reconnect()
            Return mConnection.GetRemoteFilesWithMetadata(filter)
        End Function

        ''' <summary>
        ''' UploadFile relies on this to enforce its no-overwrite setting.
        ''' </summary>
        Public Function DoesRemoteFileExist(ByVal remoteFile As String) As Boolean
            RaiseEvent FireDebugInfo("Does Remote File Exist called for '" + remoteFile + "'")
            Reconnect()
            Return mConnection.DoesRemoteFileExist(remoteFile)
        End Function

        ''' <summary>
        ''' Ensures a connection, then asks the backend whether the directory exists.
        ''' </summary>
        Public Function DoesRemoteDirectoryExist(ByVal remoteDirectory As String) As Boolean
            RaiseEvent FireDebugInfo("Does remote directory exist called for '" + remoteDirectory + "'")
            Reconnect()
            Return mConnection.DoesRemoteDirectoryExist(remoteDirectory)
        End Function

        ''' <summary>
        ''' Unlike most operations, the connection is ensured before the debug message is raised.
        ''' </summary>
        Public Function GetDirectoryListing(Optional ByVal filter As String = "") As IEnumerable(Of FTPFile)
            Reconnect()
            RaiseEvent FireDebugInfo("GetDirectoryListing called with filter '" + filter + "'")
            Return mConnection.GetDirectoryListing(filter)
        End Function

        ''' <summary>
        ''' Lists the given remote path rather than the current directory; the message is formatted
        ''' with the invariant culture.
        ''' </summary>
        Public Function GetRemoteDirectoryListing(ByVal remotePath As String, Optional ByVal filter As String = "") As IEnumerable(Of FTPFile)
            Reconnect()
            RaiseEvent FireDebugInfo(String.Format(CultureInfo.InvariantCulture, "GetRemoteDirectoryListing called with remote directory '{0}' and filter '{1}'", remotePath, filter))
            Return mConnection.GetRemoteDirectoryListing(remotePath, filter)
        End Function

        ''' <summary>
        ''' Ignored when the backend has been discarded. Because CopySettings does not carry the log
        ''' location, a rebuilt object only gets one if this is called again.
        ''' </summary>
        Public Sub SetLogLocation(ByVal locationPath As String)
            If (mConnection IsNot Nothing) Then mConnection.SetLogLocation(locationPath)
        End Sub

#End Region

#Region " Properties "
        ''' <summary>
        ''' This and the other settings properties read and write mConnection directly, without
        ''' rebuilding it, so they need the backend to exist. Values set here are the ones
        ''' CopySettings carries across a rebuild.
        ''' </summary>
        Public Property DirectoryUponConnection As String
            Get
                Return mConnection.DirectoryUponConnection
            End Get
            Set(value As String)
                mConnection.DirectoryUponConnection = value
            End Set
        End Property

        Public Property Timeout As Integer
            Get
                Return mConnection.Timeout
            End Get
            Set(value As Integer)
                mConnection.Timeout = value
            End Set
        End Property

        Public Property Host As String
            Get
                Return mConnection.Host
            End Get
            Set(value As String)
                mConnection.Host = value
            End Set
        End Property

        Public Property Port As Integer
            Get
                Return mConnection.Port
            End Get
            Set(value As Integer)
                mConnection.Port = value
            End Set
        End Property

        Public Property Username As String
            Get
                Return mConnection.Username
            End Get
            Set(value As String)
                mConnection.Username = value
            End Set
        End Property

        Public Property Password As String
            Get
                Return mConnection.Password
            End Get
            Set(value As String)
                mConnection.Password = value
            End Set
        End Property

        Public Property AuthenticationMode As ZENMEFEN.TaskFactory.SFTP.SFTPAuthenticationMode
            Get
                Return mConnection.AuthenticationMode
            End Get
            Set(value As ZENMEFEN.TaskFactory.SFTP.SFTPAuthenticationMode)
                mConnection.AuthenticationMode = value
            End Set
        End Property

        Public Property KeyFile As String
            Get
                Return mConnection.KeyFile
            End Get
            Set(value As String)
                mConnection.KeyFile = value
            End Set
        End Property

        Public Property KeyFilePassPhrase As String
            Get
                Return mConnection.KeyFilePassPhrase
            End Get
            Set(value As String)
                mConnection.KeyFilePassPhrase = value
            End Set
        End Property

        Public Property ProxyHost As String
            Get
                Return mConnection.ProxyHost
            End Get
            Set(value As String)
                mConnection.ProxyHost = value
            End Set
        End Property

        Public Property ProxyPassword As String
            Get
                Return mConnection.ProxyPassword
            End Get
            Set(value As String)
                mConnection.ProxyPassword = value
            End Set
        End Property

        Public Property ProxyPort As Integer
            Get
                Return mConnection.ProxyPort
            End Get
            Set(value As Integer)
                mConnection.ProxyPort = value
            End Set
        End Property

        Public Property ProxyType As ZENMEFEN.TaskFactory.SFTP.ProxyType
            Get
                Return mConnection.ProxyType
            End Get
            Set(value As ZENMEFEN.TaskFactory.SFTP.ProxyType)
                mConnection.ProxyType = value
            End Set
        End Property

        Public Property ProxyUsername As String
            Get
                Return mConnection.ProxyUsername
            End Get
            Set(value As String)
                mConnection.ProxyUsername = value
            End Set
        End Property

        Public Property UseProxy As Boolean
            Get
                Return mConnection.UseProxy
            End Get
            Set(value As Boolean)
                mConnection.UseProxy = value
            End Set
        End Property

        ''' <summary>
        ''' When True, Disconnect leaves the backend connected and in place, so later operations
        ''' reuse the same session.
        ''' </summary>
        Public Property ReuseConnection As Boolean
            Get
                Return mConnection.ReuseConnection
            End Get
            Set(value As Boolean)
                mConnection.ReuseConnection = value
            End Set
        End Property

        Public Property DefaultDirectory As String
            Get
                Return mConnection.DefaultDirectory
            End Get
            Set(value As String)
                mConnection.DefaultDirectory = value
            End Set
        End Property

        ''' <summary>
        ''' Changes only the value held by the current backend object. The backend class chosen by
        ''' the constructor stays the same, and rebuilds still use the constructor's type to pick
        ''' it.
        ''' </summary>
        Public Property ConnectionType As ZENMEFEN.TaskFactory.SFTP.ConnectionType
            Get
                Return mConnection.ConnectionType
            End Get
            Set(value As ZENMEFEN.TaskFactory.SFTP.ConnectionType)
                mConnection.ConnectionType = value
            End Set
        End Property

        Public Property TransferBufferSize As Integer
            Get
                Return mConnection.TransferBufferSize
            End Get
            Set(value As Integer)
                mConnection.TransferBufferSize = value
            End Set
        End Property

        Public Property UseBinaryTransfer As Boolean
            Get
                Return mConnection.UseBinaryTransfer
            End Get
            Set(value As Boolean)
                mConnection.UseBinaryTransfer = value
            End Set
        End Property

        Public Property UsePassiveMode As Boolean
            Get
                Return mConnection.UsePassiveMode
            End Get
            Set(value As Boolean)
                mConnection.UsePassiveMode = value
            End Set
        End Property

        Public Property IgnoreServerIP As Boolean
            Get
                Return mConnection.IgnoreServerIP
            End Get
            Set(value As Boolean)
                mConnection.IgnoreServerIP = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other properties, this one is safe to read after Disconnect and returns False
        ''' while no backend exists.
        ''' </summary>
        Public ReadOnly Property IsConnected As Boolean
            Get
                Return If(mConnection IsNot Nothing, mConnection.IsConnected, False)
            End Get
        End Property

        Public Property SSLVersion() As SFTPSSLVersion
            Get
                Return mConnection.SSLVersion()
            End Get
            Set(value As SFTPSSLVersion)
                mConnection.SSLVersion = value
            End Set
        End Property

        Public Property MaxSSLVersion() As SFTPSSLVersion
            Get
                Return mConnection.MaxSSLVersion()
            End Get
            Set(value As SFTPSSLVersion)
                mConnection.MaxSSLVersion = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Returns an empty string both when no backend exists and when it is not connected, so
        ''' callers cannot tell those cases apart from an empty remote path.
        ''' </summary>
        Public ReadOnly Property WorkingDirectory As String
            Get
                If mConnection Is Nothing Then
                    Return String.Empty
                ElseIf mConnection.IsConnected = False Then
                    Return String.Empty
                Else
                    Return mConnection.WorkingDirectory
                End If
            End Get
        End Property

    End Class
End Namespace
