' Wraps one SFTP or FTP backend behind a single class: the constructor picks the backend
' implementation from the connection type, nearly every property reads or writes straight through
' to that backend, and each remote operation first runs MakeSureConnectionIsSetup, so it connects
' only when needed. Disconnect, unless the connection is marked for reuse, closes the backend and
' parks it in mDroppedConnection. The next operation restores that same object, so settings
' applied before the disconnect carry over. Properties therefore need a backend to be present,
' that is after construction and before a Disconnect. FireDebugInfo reports a short trace message
' before most operations.
Imports System.IO
Imports crypto
Imports ZENMEFEN.TaskFactory.SFTPConnectionManager
Imports ZENMEFEN.TaskFactory.SFTP


Namespace SFTPConnectionManager
Public Class SFTPConnection

#Region "Members"
    ''' <summary>
    ''' The active backend; it is Nothing only after Disconnect has closed and parked it.
    ''' </summary>
    Private WithEvents mConnection As ZENMEFEN.TaskFactory.SFTP.ISftpConnection
    ''' <summary>
    ''' Chooses the backend class in SetupConnectionObject; the constructor overwrites this default,
    ''' and later rebuilds reuse the dropped backend instead of reading this value.
    ''' </summary>
    Private mConnectionType As Enums.ConnectionTypeEnum = Enums.ConnectionTypeEnum.SFTP__SSH_FTP
    ''' <summary>
    ''' Backend dropped by Disconnect, kept so a rebuild restores it with its settings.
    ''' </summary>
    Private mDroppedConnection As ZENMEFEN.TaskFactory.SFTP.ISftpConnection

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised with a readable trace line before most operations; Connect raises it on every call,
    ''' even when the connect then fails.
    ''' </summary>
    Public Event FireDebugInfo(ByVal debugInfo As String)

#End Region

#Region "Contructors"


    ''' <summary>
    ''' Builds the backend at once, so properties can be set right after construction without
    ''' connecting first.
    ''' </summary>
    Sub New(ByVal connectionType As Enums.ConnectionTypeEnum)
        mConnectionType = connectionType
        SetupConnectionObject(mConnectionType)
    End Sub

#End Region

#Region "Methods"



    ''' <summary>
    ''' Restoring a dropped backend takes priority over connType, so the same object and its
    ''' settings come back rather than a fresh default one. Example: after Disconnect on an SFTP
    ''' connection, the next call gets back the parked ChilkatSftp and clears mDroppedConnection, so
    ''' a later Disconnect can park it again.
    ''' </summary>
    Private Sub SetupConnectionObject(ByVal connType As Enums.ConnectionTypeEnum)
        If mDroppedConnection IsNot Nothing Then
            mConnection = mDroppedConnection
            mDroppedConnection = Nothing
            Return
        End If
        ' Only the SFTP type selects ChilkatSftp; every other enum value goes to EdtFtpNetProSftp,
        ' which receives connType as its ConnectionType.
        If connType = Enums.ConnectionTypeEnum.SFTP__SSH_FTP Then
            mConnection = New ChilkatSftp()
            mConnection.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.SFTP__SSH_FTP
        Else
            mConnection = New ZENMEFEN.TaskFactory.SFTP.EdtFtpNetProSftp()
            mConnection.ConnectionType = connType
        End If

    End Sub

    ''' <summary>
    ''' Precondition for each remote operation. It rebuilds a dropped backend and connects if not
    ''' connected. A rebuilt backend is the one dropped by Disconnect, with the settings earlier
    ''' applied through this class's properties.
    ''' </summary>
    Private Sub MakeSureConnectionIsSetup()

        ' Nothing here means Disconnect parked the backend, so this restores it rather than
        ' building a new one.
        If mConnection Is Nothing Then
            SetupConnectionObject(mConnectionType)

        End If

        ' A backend that is present but closed, such as one just restored, is connected here, so
        ' callers never need to call Connect themselves.
        If Not mConnection.IsConnected Then
            Connect()
        End If
    End Sub

    ''' <summary>
    ''' Opens the backend connection; calling it while already connected still calls the backend's
    ''' Connect, and the outcome depends on that backend.
    ''' </summary>
    Public Sub Connect()

        RaiseEvent FireDebugInfo("Connect method called")


        ' set up connection object if it's gone missing
        If mConnection Is Nothing Then
            SetupConnectionObject(mConnectionType)
        End If

        ' Any backend failure is rethrown as SftpConnectionException carrying only the original
        ' message; the original exception type and stack trace are not kept.
        Try
            mConnection.Connect()
        Catch ex As Exception
            Throw New SftpConnectionException(ex.Message)
        End Try
    End Sub


    Public Sub UploadFile(ByVal localFile As String, ByVal remoteFile As String, ByVal overwriteRemoteFile As Boolean)
        ' Ensures a live connection first, because the upload needs one whatever the overwrite
        ' flag is.
        MakeSureConnectionIsSetup()

        ' With overwriting off, an existing remote file stops the upload with
        ' SftpActionFailedException before any data is sent; with it on, no existence check is
        ' made and the backend's upload handles the old file.
        If Not overwriteRemoteFile Then
            If DoesRemoteFileExist(remoteFile) Then
                Throw New ZENMEFEN.TaskFactory.SFTP.SftpActionFailedException("Cannot upload file " & remoteFile & " because the file already exists and the setting for Overwrite Remote Files is set to false")
            End If
        End If

        mConnection.UploadFile(localFile, remoteFile)
    End Sub

    Public Sub ChangeRemoteDirectory(ByVal remoteDirectory As String)
        RaiseEvent FireDebugInfo("Changing remote directory to '" & remoteDirectory & "'")

        MakeSureConnectionIsSetup()

        mConnection.ChangeRemoteDirectory(remoteDirectory)
    End Sub

    Public Sub RenameFile(ByVal currentFileName As String, ByVal newFileName As String)
        RaiseEvent FireDebugInfo("Renaming file from '" & currentFileName & "' to '" & newFileName & "'")
        MakeSureConnectionIsSetup()

        mConnection.RenameFile(currentFileName, newFileName)
    End Sub

    Public Sub DownloadFile(ByVal localFile As String, ByVal remoteFile As String, ByVal overwriteLocalFile As Boolean)
        RaiseEvent FireDebugInfo("Downloading remote file '" & remoteFile & "' to '" & localFile & "'")

        MakeSureConnectionIsSetup()

        ' Uses non-short-circuit And, so File.Exists runs even when overwriting is allowed.
        ' Example: if the local file exists and overwrite is False, this throws; if it exists and
        ' overwrite is True, or the file is absent, the download goes on to the backend.
        If File.Exists(localFile) And Not overwriteLocalFile Then
            Throw New ZENMEFEN.TaskFactory.SFTP.SftpActionFailedException("Local file " & localFile & " already exist and the setting for Overwrite Local Files is set to false")
        End If


        mConnection.DownloadFile(localFile, remoteFile)
    End Sub

    ''' <summary>
    ''' Same guard and checks as DownloadFile; only the backend method called differs.
    ''' </summary>
    Public Sub DownloadRemoteFile(ByVal localFile As String, ByVal remoteFile As String, ByVal overwriteLocalFile As Boolean)
        RaiseEvent FireDebugInfo("Downloading remote file '" & remoteFile & "' to '" & localFile & "'")
        MakeSureConnectionIsSetup()
        If File.Exists(localFile) And Not overwriteLocalFile Then
            Throw New ZENMEFEN.TaskFactory.SFTP.SftpActionFailedException("Local file " & localFile & " already exist and the setting for Overwrite Local Files is set to false")
        End If


        mConnection.DownloadRemoteFile(localFile, remoteFile)
    End Sub

    ''' <summary>
    ''' True between a Disconnect that closed the backend and the next call that restores it;
    ''' visible only within the assembly.
    ''' </summary>
    Friend ReadOnly Property IsNull() As Boolean

        Get
            Return Me.mConnection Is Nothing
        End Get
    End Property

    Public Sub Disconnect()
        ' Does nothing when not connected or when ReuseConnection is True, so a reused connection
        ' stays open; AndAlso means ReuseConnection is read only while a backend exists.
        If IsConnected AndAlso (Not ReuseConnection) Then
            mConnection.Disconnect()
            ' Parks the backend instead of discarding it, so its host, credentials and other
            ' settings are in place again when MakeSureConnectionIsSetup restores it.
            mDroppedConnection = mConnection
            ' Until the next remote operation restores the backend, only IsConnected,
            ' WorkingDirectory, IsNull and SetLogLocation handle the missing backend; the other
            ' properties read mConnection directly.
            mConnection = Nothing
        End If
    End Sub

    Public Sub CreateRemoteDirectory(ByVal remoteDirectory As String)
        RaiseEvent FireDebugInfo("Creating remote directory '" & remoteDirectory & "'")
        MakeSureConnectionIsSetup()

        mConnection.CreateRemoteDirectory(remoteDirectory)
    End Sub

    Public Sub DeleteRemoteFile(ByVal remoteFile As String)
        MakeSureConnectionIsSetup()

        mConnection.DeleteRemoteFile(remoteFile)
    End Sub

    Public Sub DeleteDirectoryFiles(directory As String, Optional fileFilter As String = "*.*")
        RaiseEvent FireDebugInfo("DeleteDirectoryFiles called for '" & directory & "' with filter '" & fileFilter & "'")

        ' ChangeRemoteDirectory both makes sure the connection is up and switches into the
        ' directory; the same directory is still passed to the backend along with the filter,
        ' which defaults to *.*.
        ChangeRemoteDirectory(directory)
        mConnection.DeleteDirectoryFiles(directory, fileFilter)

    End Sub

    Public Sub DeleteRemoteDirectory(ByVal remoteDirectory As String)
        MakeSureConnectionIsSetup()
        RaiseEvent FireDebugInfo("Deleting remote directory '" & remoteDirectory & "'")
        mConnection.DeleteRemoteDirectory(remoteDirectory)
    End Sub

    Public Function GetRemoteFiles(Optional ByVal filter As String = "") As ArrayList
        RaiseEvent FireDebugInfo("GetRemoteFiles called")
        MakeSureConnectionIsSetup()
        Return mConnection.GetRemoteFiles(filter)
    End Function

    Public Function GetRemoteFilesWithMetadata(Optional ByVal filter As String = "") As DataTable
        RaiseEvent FireDebugInfo("GetRemoteFilesWithMetadata called")
        MakeSureConnectionIsSetup()
        Return mConnection.GetRemoteFilesWithMetadata(filter)
    End Function

    Public Function DoesRemoteFileExist(ByVal remoteFile As String) As Boolean
        ' Each call raises its own debug message, so an upload with overwriting off logs this
        ' check as well.
        RaiseEvent FireDebugInfo("Does Remote File Exist called for '" & remoteFile & "'")
        MakeSureConnectionIsSetup()

        Return mConnection.DoesRemoteFileExist(remoteFile)
    End Function

    Public Function DoesRemoteDirectoryExist(ByVal remoteDirectory As String) As Boolean
        RaiseEvent FireDebugInfo("Does remote directory exist called for '" & remoteDirectory & "'")
        MakeSureConnectionIsSetup()
        Return mConnection.DoesRemoteDirectoryExist(remoteDirectory)
    End Function

    Public Function GetDirectoryListing(Optional ByVal filter As String = "") As IEnumerable(Of FTPFile)
        MakeSureConnectionIsSetup()
        RaiseEvent FireDebugInfo("GetDirectoryListing called with filter '" & filter & "'")

        Return mConnection.GetDirectoryListing(filter)
    End Function

    Public Function GetRemoteDirectoryListing(ByVal remotePath As String, Optional ByVal filter As String = "") As IEnumerable(Of FTPFile)

        MakeSureConnectionIsSetup()

        ' InvariantCulture keeps the message format independent of the machine's culture settings.
        RaiseEvent FireDebugInfo(String.Format(Globalization.CultureInfo.InvariantCulture, "GetRemoteDirectoryListing called with remote directory '{0}' and filter '{1}'", remotePath, filter))

        Return mConnection.GetRemoteDirectoryListing(remotePath, filter)
    End Function

    ''' <summary>
    ''' Skips silently when no backend is present and does not rebuild one, so a path set after
    ''' Disconnect is not applied to the parked backend.
    ''' </summary>
    Public Sub SetLogLocation(ByVal locationPath As String)
        If mConnection IsNot Nothing Then
            mConnection.SetLogLocation(locationPath)
        End If

    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Like the other pass-through properties below, this reads and writes the backend directly and
    ''' needs a backend to be present; values set here live on that backend and survive a
    ''' Disconnect, because the backend is parked and not replaced.
    ''' </summary>
    Public Property DirectoryUponConnection As String
        Set(value As String)
            Me.mConnection.DirectoryUponConnection = value
        End Set
        Get
            Return Me.mConnection.DirectoryUponConnection
        End Get
    End Property

    Public Property Timeout As Integer
        Set(value As Integer)
            Me.mConnection.Timeout = value
        End Set
        Get
            Return Me.mConnection.Timeout
        End Get
    End Property

    Public Property Host As String
        Set(value As String)
            Me.mConnection.Host = value
        End Set
        Get
            Return Me.mConnection.Host
        End Get
    End Property

    Public Property Port As Integer
        Set(value As Integer)
            Me.mConnection.Port = value
        End Set
        Get
            Return Me.mConnection.Port
        End Get
    End Property

    Public Property Username As String
        Set(value As String)
            Me.mConnection.Username = value
        End Set
        Get
            Return Me.mConnection.Username
        End Get
    End Property

    Public Property Password As String
        Set(value As String)
            Me.mConnection.Password = value
        End Set
        Get
            Return Me.mConnection.Password
        End Get
    End Property

    Public Property AuthenticationMode As SFTPAuthenticationMode
        Set(value As SFTPAuthenticationMode)
            Me.mConnection.AuthenticationMode = value
        End Set
        Get
            Return Me.mConnection.AuthenticationMode
        End Get
    End Property

    Public Property KeyFile As String
        Set(value As String)
            Me.mConnection.KeyFile = value
        End Set
        Get
            Return Me.mConnection.KeyFile
        End Get
    End Property

    Public Property KeyFilePassPhrase As String
        Set(value As String)
            Me.mConnection.KeyFilePassPhrase = value
        End Set
        Get
            Return Me.mConnection.KeyFilePassPhrase
        End Get
    End Property

    Public Property ProxyHost As String
        Set(value As String)
            Me.mConnection.ProxyHost = value
        End Set
        Get
            Return Me.mConnection.ProxyHost
        End Get
    End Property

    Public Property ProxyPassword As String
        Set(value As String)
            Me.mConnection.ProxyPassword = value
        End Set
        Get
            Return Me.mConnection.ProxyPassword
        End Get
    End Property

    Public Property ProxyPort As Integer
        Set(value As Integer)
            Me.mConnection.ProxyPort = value
        End Set
        Get
            Return Me.mConnection.ProxyPort
        End Get
    End Property

    Public Property ProxyType As ProxyType
        Set(value As ProxyType)
            Me.mConnection.ProxyType = value
        End Set
        Get
            Return Me.mConnection.ProxyType
        End Get
    End Property

    Public Property ProxyUsername As String
        Set(value As String)
            Me.mConnection.ProxyUsername = value
        End Set
        Get
            Return Me.mConnection.ProxyUsername
        End Get
    End Property

    Public Property UseProxy As Boolean
        Set(value As Boolean)
            Me.mConnection.UseProxy = value
        End Set
        Get
            Return Me.mConnection.UseProxy
        End Get
    End Property

    ''' <summary>
    ''' Read by Disconnect to decide whether to close the connection; True keeps it open.
    ''' </summary>
    Public Property ReuseConnection As Boolean
        Set(value As Boolean)
            Me.mConnection.ReuseConnection = value
        End Set
        Get
            Return Me.mConnection.ReuseConnection
        End Get
    End Property

    Public Property DefaultDirectory As String
        Set(value As String)
            Me.mConnection.DefaultDirectory = value
        End Set
        Get
            Return Me.mConnection.DefaultDirectory
        End Get
    End Property

    ''' <summary>
    ''' Changes only the backend's ConnectionType value; the backend class chosen at construction
    ''' stays the same, and mConnectionType is not updated.
    ''' </summary>
    Public Property ConnectionType As ConnectionType
        Set(value As ConnectionType)
            Me.mConnection.ConnectionType = value
        End Set
        Get
            Return Me.mConnection.ConnectionType
        End Get
    End Property

    Public Property TransferBufferSize As Integer
        Set(value As Integer)
            Me.mConnection.TransferBufferSize = value
        End Set
        Get
            Return Me.mConnection.TransferBufferSize
        End Get
    End Property

    Public Property UseBinaryTransfer As Boolean
        Set(value As Boolean)
            Me.mConnection.UseBinaryTransfer = value
        End Set
        Get
            Return Me.mConnection.UseBinaryTransfer
        End Get
    End Property

    Public Property UsePassiveMode() As Boolean
        Set(ByVal value As Boolean)
            Me.mConnection.UsePassiveMode = value
        End Set
        Get
            Return Me.mConnection.UsePassiveMode
        End Get
    End Property

    Public Property IgnoreServerIP As Boolean
        Get
            Return Me.mConnection.IgnoreServerIP
        End Get
        Set(value As Boolean)
            Me.mConnection.IgnoreServerIP = value
        End Set
    End Property

    ''' <summary>
    ''' Reports False instead of failing while the backend is parked after Disconnect.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            If (mConnection IsNot Nothing) Then
                Return mConnection.IsConnected
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Enables or disables TLS/SSL ftp connections
    ''' </summary>
    Public Property SSLVersion As ZENMEFEN.TaskFactory.SFTP.SFTPSSLVersion
        Set(value As ZENMEFEN.TaskFactory.SFTP.SFTPSSLVersion)
            mConnection.SSLVersion = value
        End Set
        Get
            Return mConnection.SSLVersion
        End Get
    End Property

    Public Property MaxSSLVersion As ZENMEFEN.TaskFactory.SFTP.SFTPSSLVersion
        Set(value As ZENMEFEN.TaskFactory.SFTP.SFTPSSLVersion)
            mConnection.MaxSSLVersion = value
        End Set
        Get
            Return mConnection.MaxSSLVersion
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string, without connecting, when there is no backend or it is not
    ''' connected; only a live connection reports its working directory.
    ''' </summary>
    Public ReadOnly Property WorkingDirectory As String
        Get
            If mConnection Is Nothing Then
                Return String.Empty
            Else
                If Not mConnection.IsConnected Then
                    Return String.Empty
                Else
                    Return mConnection.WorkingDirectory
                End If
            End If

        End Get
    End Property

#End Region

End Class
End Namespace
