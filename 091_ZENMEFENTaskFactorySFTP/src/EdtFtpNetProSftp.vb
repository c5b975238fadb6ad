' Wraps one secure FTP client behind the ISftpConnection interface. Connect picks SFTP, explicit
' or implicit FTPS, or plain FTP from ConnectionType, then applies the proxy, authentication,
' transfer mode and directory settings held in the properties below. Most public operations begin
' with Reconnect, which calls Connect only when the client is not connected, so callers can set
' properties and go straight to an operation. Connect runs under a lock and finishes by recording
' the login directory and moving to DefaultDirectory. Uploads retry through WaitAndResumeTransfer,
' which reconnects and asks the client to resume. The Text compare option makes the Like filters
' and string equality tests here case-insensitive.
Option Compare Text
#Region "Imports directives"
Imports ZENMEFEN.TaskFactory
Imports EnterpriseDT.Net.Ftp
Imports System
Imports System.Collections.Generic
Imports System.Collections
Imports System.Data
Imports System.Linq
Imports System.Reflection
Imports System.Security.Cryptography

#End Region

#Region "Namespace"
''' <summary>
''' 	EdtFtpNetProSftp Class inherits base ISftpConnection Class
''' </summary>
''' <remarks></remarks>
<System.Reflection.Obfuscation(Exclude:=True)> _
Public Class EdtFtpNetProSftp
    Implements ISftpConnection


#Region "Custom Events"
    ''' <summary>
    ''' Carries diagnostic and progress text to whatever handles it; it is raised at the start of
    ''' most remote operations and by the byte-transfer handler.
    ''' </summary>
    Public Event FireDebugInfo(ByVal debugInfo As String)
#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Single client shared by every method; WithEvents wires its BytesTransferred event to the
    ''' handler below. Disconnect may set it to Nothing, and InstantiateConnectionObject then
    ''' creates a new one on the next Connect.
    ''' </summary>
    Private WithEvents _secureFtpConnection As New SecureFTPConnection
    ''' <summary>
    ''' Serialises Connect so two callers cannot configure and open the shared client at once; the
    ''' other operations do not take this lock.
    ''' </summary>
    Private ReadOnly _connectionLock As New Object
    ''' <summary>
    ''' Licence values are copied onto the client each time InstantiateConnectionObject runs.
    ''' </summary>
    Private ReadOnly EdtFtpNetProKey As String = "YOUR-LICENSE-KEY"
    Private ReadOnly EdtFtpNetProOwner As String = "GarbeNix"

#End Region

#Region "Private methods"
    ''' <summary>
    ''' Gathers every failed check into one exception, one per line; the only check is that
    ''' ConnectionType is set, so None stops Connect before the client is created or changed.
    ''' </summary>
    Private Sub ValidateObject()

        Dim returnError As String = String.Empty

        If Me.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.None Then
            returnError &= "Connection type is not set" & Environment.NewLine
        End If

        If returnError.Length > 0 Then
            Throw New Exception("Validation failed: " & vbCrLf & returnError)
        End If
    End Sub

    ''' <summary>
    ''' Makes sure a client exists, then maps ConnectionType onto its protocol: both SFTP variants
    ''' become SFTP, the two FTPS variants become explicit or implicit FTPS, and any other value
    ''' falls through to plain FTP.
    ''' </summary>
    Private Sub InstantiateConnectionObject()

        If _secureFtpConnection Is Nothing Then
            _secureFtpConnection = New SecureFTPConnection
        End If

        If Me.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.SFTP__SSH_FTP Or _
           Me.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.SFTP__SSH_FTP_LEGACY Then
            _secureFtpConnection.Protocol = FileTransferProtocol.SFTP
        ElseIf Me.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.FTPES__FTP_over_explicit_TLS_or_SSL Then
            _secureFtpConnection.Protocol = FileTransferProtocol.FTPSExplicit
        ElseIf Me.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.FTPS__FTP_over_implicit_TLS_or_SSL Then
            _secureFtpConnection.Protocol = FileTransferProtocol.FTPSImplicit
        Else
            _secureFtpConnection.Protocol = FileTransferProtocol.FTP
        End If

        _secureFtpConnection.LicenseKey = Me.EdtFtpNetProKey
        _secureFtpConnection.LicenseOwner = Me.EdtFtpNetProOwner
    End Sub

    ''' <summary>
    ''' Lazy connect used by the operations; when already connected it does nothing, so settings
    ''' changed after connecting only take effect after the client is dropped and Connect runs
    ''' again.
    ''' </summary>
    Private Sub Reconnect()
        If Not Me.IsConnected Then
            Connect()
        End If
    End Sub

    ''' <summary>
    ''' Reports progress only when the running byte count is an exact multiple of ten SSH packets;
    ''' with a 32768-byte packet that is every 327680 bytes, shown as 327680 / 1048576 = 0.3125 MB.
    ''' </summary>
    Private Sub SecureFtpConnection_BytesTransferred(ByVal sender As Object, ByVal e As BytesTransferredEventArgs) Handles _secureFtpConnection.BytesTransferred
        If (e.ByteCount Mod (_secureFtpConnection.SSHMaxPacketSize * 10)) = 0 Then
            RaiseEvent FireDebugInfo(String.Format("{0} MB transferred for {1}", (e.ByteCount / 1048576), e.RemoteFile))
        End If
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Connects to remote site
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Connect() Implements ISftpConnection.Connect
        RaiseEvent FireDebugInfo("Connect method called")
        ' Holding the lock through the whole setup means a second caller waits, then finds
        ' IsConnected true and returns at once.
        SyncLock _connectionLock
            If Me.IsConnected Then
                Exit Sub
            End If


            ValidateObject()
            InstantiateConnectionObject()

            _secureFtpConnection.Timeout = Me.Timeout

            'Use proxy
            If (Me.UseProxy = True) Then
                ' Proxy settings are copied only when UseProxy is set; a ProxyType outside the
                ' four cases below leaves the client's proxy type as it was.
                _secureFtpConnection.ProxySettings.ProxyAddress = Me.ProxyHost
                _secureFtpConnection.ProxySettings.Password = Me.ProxyPassword
                _secureFtpConnection.ProxySettings.ProxyPort = Me.ProxyPort
                _secureFtpConnection.ProxySettings.UserName = Me.ProxyUsername

                Select Case Me.ProxyType
                    Case ZENMEFEN.TaskFactory.SFTP.ProxyType.HTTP
                        _secureFtpConnection.ProxySettings.ProxyType = EnterpriseDT.Net.Proxy.ProxyType.HTTP

                    Case ZENMEFEN.TaskFactory.SFTP.ProxyType.SOCKS4
                        _secureFtpConnection.ProxySettings.ProxyType = EnterpriseDT.Net.Proxy.ProxyType.SOCKS4

                    Case ZENMEFEN.TaskFactory.SFTP.ProxyType.SOCKS4A
                        _secureFtpConnection.ProxySettings.ProxyType = EnterpriseDT.Net.Proxy.ProxyType.SOCKS4A

                    Case ZENMEFEN.TaskFactory.SFTP.ProxyType.SOCKS5
                        _secureFtpConnection.ProxySettings.ProxyType = EnterpriseDT.Net.Proxy.ProxyType.SOCKS5

                End Select
            End If

            ' The value that stays on the client is the millisecond field, replacing the earlier
            ' assignment; the default 60000 gives 60 seconds, and setting Timeout to 30 stores
            ' 30000.
            _secureFtpConnection.Timeout = _timeout
            ' Active-mode data connections use local ports 10000 to 11000 only, 1001 ports in all.
            _secureFtpConnection.ActivePortRange.LowPort = 10000
            _secureFtpConnection.ActivePortRange.HighPort = 11000

            'set max packet size for ssh
            If Me.TransferBufferSize > 0 Then
                ' A zero or negative TransferBufferSize keeps the client's own sizes; a positive
                ' value sets the SSH packet size and the transfer buffer to the same number.
                _secureFtpConnection.SSHMaxPacketSize = Me.TransferBufferSize
                _secureFtpConnection.TransferBufferSize = Me.TransferBufferSize
            End If

            'Disable events
            _secureFtpConnection.EventsEnabled = False

            ' LogFile and LogLevel are shared on the FTPConnection class, so once SetLogLocation
            ' has set a file, logging stays on here for every connection in the process.
            If String.IsNullOrEmpty(FTPConnection.LogFile) Then
                FTPConnection.LogLevel = EnterpriseDT.Util.Debug.LogLevel.Off
            End If

            _secureFtpConnection.ServerAddress = Me.Host
            _secureFtpConnection.ServerPort = Me.Port
            _secureFtpConnection.UserName = Me.Username

            ' With key-file authentication, the passphrase only decrypts the key. An empty
            ' password means public key only; otherwise both the key and the account password
            ' are used.
            If Me.AuthenticationMode = SFTPAuthenticationMode.ByPassword Then
                ' Password mode sends only the password; key-file settings are left untouched.
                _secureFtpConnection.Password = Me.Password
            Else
                _secureFtpConnection.ClientPrivateKeyFile = Me.KeyFile
                _secureFtpConnection.ClientPrivateKeyPassphrase = Me.KeyFilePassPhrase
                _secureFtpConnection.Password = Me.Password
                If String.IsNullOrEmpty(Me.Password) Then
                    _secureFtpConnection.AuthenticationMethod = EnterpriseDT.Net.Ssh.AuthenticationType.PublicKey
                Else
                    _secureFtpConnection.AuthenticationMethod = EnterpriseDT.Net.Ssh.AuthenticationType.PublicKeyAndPassword
                End If
            End If

            'comapatibility relates to whether or not we should use PASV
            _secureFtpConnection.AutoPassiveIPSubstitution = Me.IgnoreServerIP

            ' Both bounds default to AutoDetect.
            _secureFtpConnection.MinSSLVersion = Me.SSLVersion
            _secureFtpConnection.MaxSSLVersion = Me.MaxSSLVersion

            If Not Me.UsePassiveMode Then
                ' Passive mode is the default; active mode relies on the port range set above.
                _secureFtpConnection.ConnectMode = FTPConnectMode.ACTIVE
            Else
                _secureFtpConnection.ConnectMode = FTPConnectMode.PASV
            End If

            If Not Me.UseBinaryTransfer Then
                ' ASCII mode is only used when UseBinaryTransfer is cleared, and it makes
                ' WaitAndResumeTransfer refuse to resume.
                _secureFtpConnection.TransferType = FTPTransferType.ASCII
            Else
                _secureFtpConnection.TransferType = FTPTransferType.BINARY
            End If

            If _secureFtpConnection.IsConnected Then
                _secureFtpConnection.Close()
            End If

            ' UTF-8 command encoding lets file and directory names outside ASCII reach the server
            ' unchanged.
            _secureFtpConnection.CommandEncoding = New System.Text.UTF8Encoding
            Try
                ' A host-not-found error caused by a trailing slash or backslash in Host is
                ' retried once with those characters trimmed, so "host/" becomes "host"; any other
                ' socket error, or a failure of that second attempt, propagates.
                _secureFtpConnection.Connect()
            Catch ex As System.Net.Sockets.SocketException
                If ex.SocketErrorCode = Net.Sockets.SocketError.HostNotFound Then
                    If _secureFtpConnection.ServerAddress.EndsWith("/") OrElse _secureFtpConnection.ServerAddress.EndsWith("\") Then
                        _secureFtpConnection.ServerAddress = _secureFtpConnection.ServerAddress.TrimEnd("\"c, "/"c)
                        _secureFtpConnection.Connect()
                    Else
                        Throw
                    End If
                Else
                    Throw
                End If
            End Try

            'Working directory upon login
            DirectoryUponConnection = _secureFtpConnection.ServerDirectory
            ' A non-empty login directory always ends with a slash, so "/home/user" becomes
            ' "/home/user/" and "/" stays "/"; an empty one stays empty.
            If DirectoryUponConnection.Length > 0 Then
                If Not DirectoryUponConnection.EndsWith("/") Then
                    DirectoryUponConnection &= "/"
                End If
            End If

            'set default directory
            If Me.DefaultDirectory.Length > 0 Then
                ' ChangeRemoteDirectory calls Reconnect, which finds the new session open and does
                ' nothing, so this cannot recurse; a missing default directory throws
                ' SftpActionFailedException out of Connect with the session left open.
                ChangeRemoteDirectory(DefaultDirectory)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Repeats the upload until it returns. A disposed client, a forcibly closed connection, or an
    ''' IO error while the local file can still be opened leads to a wait, reconnect and resume, and
    ''' the loop goes on for as long as each failure is one of these kinds. An IO error on an
    ''' unreadable local file and every other exception are rethrown.
    ''' </summary>
    Public Sub UploadFile(ByVal localFile As String, ByVal remoteFile As String) Implements ISftpConnection.UploadFile
        Me.Reconnect()
        Dim success As Boolean = False

        While Not success
            Try
                _secureFtpConnection.UploadFile(localFile, remoteFile)
                success = True
            Catch ex As ObjectDisposedException
                Me.WaitAndResumeTransfer(ex)
            Catch ex As System.IO.IOException
                If Not IsLocalFileReadable(localFile) Then
                    Throw
                End If
                Me.WaitAndResumeTransfer(ex)
            Catch ex As Exception
                If ex.Message.Contains("An existing connection was forcibly closed") Then
                    Me.WaitAndResumeTransfer(ex)
                Else
                    Throw
                End If
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Opens and at once closes the file, telling a local read problem such as a missing or locked
    ''' file apart from a network IO error; any exception counts as unreadable.
    ''' </summary>
    Private Shared Function IsLocalFileReadable(ByVal localFile As String) As Boolean
        Try
            Using stream As System.IO.FileStream = System.IO.File.OpenRead(localFile)
            End Using
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rejects ASCII transfers before any wait. Otherwise it waits ten seconds, closes a half-open
    ''' session, reconnects with the settings already on the client and flags the next transfer to
    ''' resume. The connect here is the client's own, so the lock, login directory and
    ''' DefaultDirectory steps of this class's Connect are not repeated.
    ''' </summary>
    Private Sub WaitAndResumeTransfer(ex As Exception)
        'Make it know that you cannot resume ASCII transfers so just throw an exception
        If (_secureFtpConnection.TransferType = FTPTransferType.ASCII) Then
            Throw New SftpActionFailedException(ex.Message & ". An attempt to resume the transfer was tried but cannot be resumed because the transfer type is ASCII. Only BINARY transfers support resuming transfer. Check the 'Use Binary Transfer' checkbox in the SFTP Connection Manager'")
        End If

        System.Threading.Thread.Sleep(10000)
        If _secureFtpConnection.IsConnected Then
            _secureFtpConnection.Close()
        End If
        _secureFtpConnection.Connect()
        CType(_secureFtpConnection, ExFTPConnection).ResumeNextTransfer()
    End Sub

    ''' <summary>
    ''' Changes to a specified remote directory. Specify ".." as the remote directory to move up remote folder level
    ''' </summary>
    ''' <param name="remoteDirectory">Directory to change to</param>
    ''' <remarks></remarks>
    Public Sub ChangeRemoteDirectory(ByVal remoteDirectory As String) Implements ISftpConnection.ChangeRemoteDirectory
        'Reconnect if needed
        RaiseEvent FireDebugInfo("Changing remote directory to '" & remoteDirectory & "'")
        Me.Reconnect()
        ' ".." moves up one level and returns without the wrapping below; any other directory that
        ' cannot be entered is rethrown as SftpActionFailedException naming that directory.
        If remoteDirectory = ".." Then
            CType(_secureFtpConnection, ExFTPConnection).ChangeWorkingDirectoryUp()
            Exit Sub
        End If
        Try
            CType(_secureFtpConnection, ExFTPConnection).ChangeWorkingDirectory(remoteDirectory)
        Catch ex As Exception
            Throw New SftpActionFailedException(remoteDirectory & " does not exist. " & "Error was " & ex.Message)
        End Try
    End Sub

    Public Sub DownloadFile(ByVal localFile As String, ByVal remoteFile As String) Implements ISftpConnection.DownloadFile
        RaiseEvent FireDebugInfo("Downloading remote file '" & remoteFile & "' to '" & localFile & "'")

        Me.Reconnect()
        ' Unlike UploadFile there is no retry or resume; errors propagate as the client raises
        ' them.
        CType(_secureFtpConnection, ExFTPConnection).DownloadFile(localFile, remoteFile)
    End Sub

    Public Sub RenameFile(ByVal currentFileName As String, ByVal newFileName As String) Implements ISftpConnection.RenameFile
        RaiseEvent FireDebugInfo("Renaming file from '" & currentFileName & "' to '" & newFileName & "'")

        ' DoesRemoteFileExist reconnects and restores the working directory itself, so a missing
        ' source gives SftpActionFailedException instead of a server error.
        If Me.DoesRemoteFileExist(currentFileName) Then
            CType(_secureFtpConnection, ExFTPConnection).RenameFile(currentFileName, newFileName)
        Else
            Throw New SftpActionFailedException("File " & currentFileName & " doesn't exist on the server. Cannot be renamed.")
        End If

    End Sub

    Public Sub DownloadRemoteFile(ByVal localFile As String, ByVal remoteFile As String) Implements ISftpConnection.DownloadRemoteFile
        ' Same behaviour as DownloadFile, kept to satisfy the interface.
        Me.DownloadFile(localFile, remoteFile)
    End Sub

    ''' <summary>
    ''' Disconnects from remote site
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Disconnect() Implements ISftpConnection.Disconnect
        ' With ReuseConnection set the session stays open for the next caller; otherwise the
        ' client is closed and dropped, and the next Connect builds a fresh one and applies every
        ' setting again.
        If Me.IsConnected And Not Me.ReuseConnection Then
            _secureFtpConnection.Close()
            _secureFtpConnection = Nothing
        End If
    End Sub

    Public Sub CreateRemoteDirectory(ByVal remoteDirectory As String) Implements ISftpConnection.CreateRemoteDirectory
        RaiseEvent FireDebugInfo("Creating remote directory '" & remoteDirectory & "'")
        Me.Reconnect()
        Try
            ' Any failure is only reported through FireDebugInfo and never thrown, so callers
            ' cannot tell success from failure here.
            CType(_secureFtpConnection, ExFTPConnection).CreateDirectory(remoteDirectory)
        Catch ex As Exception
            RaiseEvent FireDebugInfo("Could not create directory. Error is : " & ex.Message)
        End Try
    End Sub

    Public Sub DeleteRemoteFile(ByVal remoteFile As String) Implements ISftpConnection.DeleteRemoteFile
        Me.Reconnect()
        ' No existence check; a missing file raises the client's own error.
        CType(_secureFtpConnection, ExFTPConnection).DeleteFile(remoteFile)
    End Sub

    Public Sub DeleteDirectoryFiles(ByVal directory As String, Optional ByVal fileFilter As String = "*") Implements ISftpConnection.DeleteDirectoryFiles
        RaiseEvent FireDebugInfo("DeleteDirectoryFiles called for '" & directory & "' with filter '" & fileFilter & "'")

        ' The working directory stays at directory after this method returns.
        Me.ChangeRemoteDirectory(directory)

        Dim files As ArrayList = Me.GetRemoteFiles(fileFilter)
        ' Each file is deleted on its own, and a failure is reported and skipped so the rest are
        ' still tried; subdirectories are never touched because GetRemoteFiles leaves them out,
        ' and the default filter "*" matches every file.
        For Each fileItem As String In files
            RaiseEvent FireDebugInfo("Deleting file '" & fileItem & "'")
            Try
                CType(_secureFtpConnection, ExFTPConnection).DeleteFile(fileItem)
            Catch ex As Exception
                RaiseEvent FireDebugInfo("Could not delete file '" & fileItem & "'. Error was " & ex.Message & "'")
            End Try
        Next
    End Sub

    Public Sub DeleteRemoteDirectory(ByVal remoteDirectory As String) Implements ISftpConnection.DeleteRemoteDirectory
        Me.Reconnect()
        RaiseEvent FireDebugInfo("Deleting remote directory '" & remoteDirectory & "'")
        ' Does nothing when the directory is missing; otherwise the directory is deleted together
        ' with everything under it.
        If Me.DoesRemoteDirectoryExist(remoteDirectory) Then
            CType(_secureFtpConnection, ExFTPConnection).DeleteDirectoryTree(remoteDirectory)
        End If
    End Sub

    ''' <summary>
    ''' Returns an arraylist of the files in the current working directory
    ''' </summary>
    ''' <param name="filter">Option filter for the files returned</param>
    ''' <returns>ArrayList of filter files found</returns>
    ''' <remarks></remarks>
    Public Function GetRemoteFiles(Optional ByVal filter As String = "") As ArrayList Implements ISftpConnection.GetRemoteFiles
        RaiseEvent FireDebugInfo("GetRemoteFiles called")

        Me.Reconnect()
        Dim fileAL As New ArrayList
        ' Lists the current working directory and skips directories; an empty filter keeps every
        ' file name, otherwise Like matches without regard to case, so "*.CSV" keeps "report.csv"
        ' and "?" stands for one character.
        For Each item As EnterpriseDT.Net.Ftp.FTPFile In CType(_secureFtpConnection, ExFTPConnection).GetFileInfos
            If Not item.Dir Then
                If filter.Length > 0 Then
                    If item.Name Like filter Then
                        fileAL.Add(item.Name)
                    End If
                Else
                    fileAL.Add(item.Name)
                End If
            End If
        Next

        Return fileAL
    End Function

    ''' <summary>
    ''' Retrieves a datatable from the remote directory
    ''' </summary>
    ''' <param name="filter">Filter string for file filter</param>
    ''' <returns>DataTable containing folder contents</returns>
    ''' <remarks></remarks>
    Public Function GetRemoteFilesWithMetadata(Optional ByVal filter As String = "") As DataTable Implements ISftpConnection.GetRemoteFilesWithMetadata
        RaiseEvent FireDebugInfo("GetRemoteFilesWithMetadata called")

        Me.Reconnect()
        ' The three columns are always present, even when no row is added.
        Dim myDatatable As New DataTable
        Dim column As DataColumn

        column = New DataColumn("FileName")
        myDatatable.Columns.Add(column)

        column = New DataColumn("ModifiedDate", Type.GetType("System.DateTime"))
        myDatatable.Columns.Add(column)

        column = New DataColumn("FileSize", Type.GetType("System.Int64"))
        myDatatable.Columns.Add(column)

        For Each item As EnterpriseDT.Net.Ftp.FTPFile In CType(_secureFtpConnection, ExFTPConnection).GetFileInfos
            ' A row is built for every entry, but NewRow does not attach it; only file rows that
            ' pass the filter are added to the table, and the rest are discarded.
            Dim row As DataRow = myDatatable.NewRow
            row("FileName") = item.Name
            row("ModifiedDate") = Convert.ToDateTime(item.LastModified)
            row("FileSize") = Convert.ToInt64(item.Size)

            If Not item.Dir Then
                If filter.Length > 0 Then
                    If item.Name Like filter Then
                        myDatatable.Rows.Add(row)
                    End If
                Else
                    myDatatable.Rows.Add(row)
                End If
            End If
        Next


        Return myDatatable
    End Function

    Public Function DoesRemoteFileExist(ByVal remoteFile As String) As Boolean Implements ISftpConnection.DoesRemoteFileExist
        RaiseEvent FireDebugInfo("Does Remote File Exist called for '" & remoteFile & "'")

        Me.Reconnect()
        Dim ReturningDir As String = String.Empty
        Dim FullRemoteFile As String
        ' Splits at the last slash: "in/data/a.txt" moves into "in/data", looks for "a.txt" and
        ' remembers the current directory to return to. In "/a.txt" the only slash is at index 0,
        ' so it is dropped and "a.txt" is looked for in the current directory. A directory that
        ' cannot be entered gives False.
        If (remoteFile.Contains("/")) Then
            If (remoteFile.LastIndexOf("/"c) > 0) Then
                'get current dir
                ReturningDir = _secureFtpConnection.ServerDirectory
                Dim remoteDir As String
                remoteDir = remoteFile.Substring(0, remoteFile.LastIndexOf("/"c))
                FullRemoteFile = remoteFile.Substring(remoteFile.LastIndexOf("/"c) + 1)
                RaiseEvent FireDebugInfo("Remote file path contained directory - Changing directory to '" & remoteDir & "'")
                RaiseEvent FireDebugInfo("Remote file path contained directory - Remote file without directory is '" & FullRemoteFile & "'")

                Try
                    'change remote dir into the one specified
                    CType(_secureFtpConnection, ExFTPConnection).ChangeWorkingDirectory(remoteDir)
                Catch ex As Exception
                    Return False
                End Try
            Else
                FullRemoteFile = remoteFile.Substring(1)
            End If
        Else

            FullRemoteFile = remoteFile
        End If

        Dim remoteFileExists As Boolean = False
        ' Names match without regard to case, and the whole listing is scanned even after a match.
        For Each item As String In CType(_secureFtpConnection, ExFTPConnection).GetFiles
            If String.Compare(item, FullRemoteFile, True) = 0 Then
                remoteFileExists = True
            End If
        Next

        ' Returns to the directory saved before the change, so callers see no side effect;
        ' ReturningDir stays empty when the path held no directory, and nothing moves.
        If ReturningDir.Length > 0 Then
            RaiseEvent FireDebugInfo("Changing remote directory to '" & ReturningDir & "'")
            CType(_secureFtpConnection, ExFTPConnection).ChangeWorkingDirectory(ReturningDir)
        End If

        Return remoteFileExists
    End Function

    Public Function DoesRemoteDirectoryExist(ByVal remoteDirectory As String) As Boolean Implements ISftpConnection.DoesRemoteDirectoryExist
        RaiseEvent FireDebugInfo("Does remote directory exist called for '" & remoteDirectory & "'")


        Me.Reconnect()
        ' Any error during the check is swallowed and reported as False, so a lost connection
        ' looks the same as a missing directory.
        Try
            Return CType(_secureFtpConnection, ExFTPConnection).DirectoryExists(remoteDirectory)
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function GetDirectoryListing(Optional ByVal filter As String = "") As IList(Of FTPFile) Implements ISftpConnection.GetDirectoryListing
        Me.Reconnect()
        RaiseEvent FireDebugInfo("GetDirectoryListing called with filter '" & filter & "'")

        Dim dirAl As New List(Of FTPFile)
        For Each item As EnterpriseDT.Net.Ftp.FTPFile In CType(_secureFtpConnection, ExFTPConnection).GetFileInfos()
            ' Unlike GetRemoteFiles, directories are always kept and the filter applies only to
            ' files; each entry is copied into the task factory's own FTPFile type with name,
            ' directory flag, link and size.
            If Not item.Dir AndAlso filter.Length > 0 Then
                If item.Name Like filter Then
                    dirAl.Add(New ZENMEFEN.TaskFactory.SFTP.FTPFile(item.Name, item.Dir, item.Link, item.Size))
                End If
            Else
                dirAl.Add(New ZENMEFEN.TaskFactory.SFTP.FTPFile(item.Name, item.Dir, item.Link, item.Size))
            End If
        Next

        Return dirAl
    End Function

    Public Function GetRemoteDirectoryListing(ByVal remoteDirectory As String, Optional ByVal filter As String = "") As IList(Of FTPFile) Implements ISftpConnection.GetRemoteDirectoryListing
        Me.Reconnect()
        RaiseEvent FireDebugInfo("GetDirectoryListing called with filter '" & filter & "'")

        Dim dirAl As New List(Of FTPFile)
        ' Leaves the working directory at remoteDirectory afterwards; a directory that cannot be
        ' entered raises the client's error without wrapping.
        CType(_secureFtpConnection, ExFTPConnection).ChangeWorkingDirectory(remoteDirectory)
        For Each item As EnterpriseDT.Net.Ftp.FTPFile In CType(_secureFtpConnection, ExFTPConnection).GetFileInfos()
            If Not item.Dir AndAlso filter.Length > 0 Then
                If item.Name Like filter Then
                    dirAl.Add(New ZENMEFEN.TaskFactory.SFTP.FTPFile(item.Name, item.Dir, item.Link, item.Size))
                End If
            Else
                dirAl.Add(New ZENMEFEN.TaskFactory.SFTP.FTPFile(item.Name, item.Dir, item.Link, item.Size))
            End If
        Next

        Return dirAl
    End Function

    ''' <summary>
    ''' Sets the location of the log file
    ''' </summary>
    ''' <param name="locationPath">
    ''' Folder location and file name of where to create the log file
    ''' </param>
    ''' <remarks></remarks>
    Public Sub SetLogLocation(ByVal locationPath As String) Implements ISftpConnection.SetLogLocation
        'tell framework to create log
        If _secureFtpConnection IsNot Nothing Then
            ' Creates an empty log file when none exists; a failure is only reported and the path
            ' is still assigned. Does nothing at all after Disconnect has dropped the client, and
            ' the shared log settings then apply to every connection in the process.
            If Not System.IO.File.Exists(locationPath) Then
                Try
                    System.IO.File.CreateText(locationPath).Close()
                Catch ex As Exception
                    RaiseEvent FireDebugInfo("Failed to setup log file '" & locationPath & "'. Error is : " & ex.ToString())
                End Try
            End If
            FTPConnection.LogFile = locationPath
            FTPConnection.LogLevel = EnterpriseDT.Util.Debug.LogLevel.All
        End If
    End Sub
#End Region

#Region "Public properties"

    ''' <summary>
    ''' Set by Connect to the login directory with a trailing slash; empty until the first connect.
    ''' </summary>
    Public Property DirectoryUponConnection As String = String.Empty Implements ISftpConnection.DirectoryUponConnection
    ''' <summary>
    ''' Exposed in seconds but stored in milliseconds: setting 45 stores 45000 and reading gives 45
    ''' back; a stored value of zero or less reads as 0.
    ''' </summary>
    Public Property Timeout() As Integer Implements ISftpConnection.Timeout
        Get
            If _timeout > 0 Then
                Return CInt(_timeout / 1000)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            _timeout = Value * 1000
        End Set
    End Property
    Private _timeout As Integer = 60000
    Public Property Host() As String Implements ISftpConnection.Host
    Public Property Port() As Integer = 0 Implements ISftpConnection.Port
    Public Property Username() As String = String.Empty Implements ISftpConnection.Username
    Public Property Password() As String = String.Empty Implements ISftpConnection.Password
    Public Property AuthenticationMode() As SFTPAuthenticationMode = SFTPAuthenticationMode.ByPassword Implements ISftpConnection.AuthenticationMode
    Public Property KeyFile() As String = String.Empty Implements ISftpConnection.KeyFile
    Public Property KeyFilePassPhrase() As String = String.Empty Implements ISftpConnection.KeyFilePassPhrase
    Public Property ProxyHost() As String = String.Empty Implements ISftpConnection.ProxyHost
    Public Property ProxyPassword() As String = String.Empty Implements ISftpConnection.ProxyPassword
    Public Property ProxyPort() As Integer = 0 Implements ISftpConnection.ProxyPort
    Public Property ProxyType() As ProxyType Implements ISftpConnection.ProxyType
    Public Property ProxyUsername() As String = String.Empty Implements ISftpConnection.ProxyUsername
    Public Property UseProxy() As Boolean = False Implements ISftpConnection.UseProxy
    Public Property ReuseConnection() As Boolean = False Implements ISftpConnection.ReuseConnection
    Public Property DefaultDirectory() As String = String.Empty Implements ISftpConnection.DefaultDirectory
    Public Property ConnectionType() As ConnectionType Implements ISftpConnection.ConnectionType
    ''' <summary>
    ''' Zero keeps the client's own packet and buffer sizes, as Connect only applies positive
    ''' values.
    ''' </summary>
    Public Property TransferBufferSize() As Integer = 0 Implements ISftpConnection.TransferBufferSize
    Public Property UseBinaryTransfer() As Boolean = True Implements ISftpConnection.UseBinaryTransfer
    Public Property UsePassiveMode() As Boolean = True Implements ISftpConnection.UsePassiveMode
    ''' <summary>
    ''' Copied to the client's AutoPassiveIPSubstitution setting during Connect.
    ''' </summary>
    Public Property IgnoreServerIP() As Boolean = True Implements ISftpConnection.IgnoreServerIP
    Public ReadOnly Property IsConnected() As Boolean Implements ISftpConnection.IsConnected
        Get
            ' False both before the first connect and after Disconnect has dropped the client.
            If _secureFtpConnection IsNot Nothing AndAlso _secureFtpConnection.IsConnected Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property SSLVersion() As SFTPSSLVersion = SFTPSSLVersion.AutoDetect Implements ISftpConnection.SSLVersion
    Public Property MaxSSLVersion() As SFTPSSLVersion = SFTPSSLVersion.AutoDetect Implements ISftpConnection.MaxSSLVersion
    Public ReadOnly Property WorkingDirectory() As String Implements ISftpConnection.WorkingDirectory
        Get
            ' Empty when there is no client or no open session; otherwise the server's current
            ' directory is returned as is, without the trailing slash added to
            ' DirectoryUponConnection.
            If _secureFtpConnection Is Nothing Then
                Return String.Empty
            Else
                If Not _secureFtpConnection.IsConnected Then
                    Return String.Empty
                Else
                    Return _secureFtpConnection.ServerDirectory
                End If
            End If
        End Get
    End Property
#End Region

End Class
#End Region
