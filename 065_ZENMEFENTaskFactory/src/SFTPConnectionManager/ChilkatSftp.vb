Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.IO
Imports ZENMEFEN.TaskFactory.SFTP

Namespace SFTPConnectionManager
    ''' <summary>
    ''' Wraps a Chilkat SFtp session behind ISftpConnection. It keeps its own notion of the current
    ''' remote directory, and most file and directory members resolve the names they are given
    ''' against that path. Each public operation first calls EnsureConnected, so a dropped session
    ''' is reopened on demand.
    ''' </summary>
    Public Class ChilkatSftp
        Implements ZENMEFEN.TaskFactory.SFTP.ISftpConnection

        ''' <summary>
        ''' The single Chilkat session this object owns. It is created in the constructor and never
        ''' replaced, so every member below works on the same connection.
        ''' </summary>
        Private _sftp As Chilkat.SFtp
        ''' <summary>
        ''' Raised with human-readable progress text by directory changes, renames and bulk deletes.
        ''' </summary>
        Public Event FireDebugInfo(ByVal debugInfo As String)
        ''' <summary>
        ''' Client-side remote path prefix. It is either empty or ends in "/", because
        ''' ChangeRemoteDirectory always leaves a trailing slash. Members concatenate it directly
        ''' with names, so "/in/" plus "a.txt" gives "/in/a.txt", and an empty value passes names
        ''' through unchanged.
        ''' </summary>
        Private _currentWorkingDirectory As String = String.Empty

#Region "properties"

        Public Property DirectoryUponConnection As String Implements ISftpConnection.DirectoryUponConnection

        ''' <summary>
        ''' Exposed in seconds, stored in milliseconds on the session. Setting 30 stores 30000.
        ''' Reading 1500 ms gives 1.5, which Convert.ToInt32 rounds to even, so the result is 2;
        ''' 2500 ms also gives 2.
        ''' </summary>
        Public Property Timeout As Integer Implements ISftpConnection.Timeout
            Get
                ' A zero or negative millisecond value reads back as 0 seconds.
                If _sftp.ConnectTimeoutMs > 0 Then
                    Return Convert.ToInt32(_sftp.ConnectTimeoutMs / 1000)
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                _sftp.ConnectTimeoutMs = value * 1000
            End Set
        End Property
        Public Property Host As String Implements ISftpConnection.Host
        Public Property Port As Integer Implements ISftpConnection.Port
        Public Property Username As String Implements ISftpConnection.Username
        Public Property Password As String Implements ISftpConnection.Password
        Public Property AuthenticationMode As SFTPAuthenticationMode Implements ISftpConnection.AuthenticationMode
        Public Property KeyFile As String Implements ISftpConnection.KeyFile
        Public Property KeyFilePassPhrase As String Implements ISftpConnection.KeyFilePassPhrase
        Public Property ProxyPassword As String Implements ISftpConnection.ProxyPassword
        Public Property ProxyPort As Integer Implements ISftpConnection.ProxyPort
        Public Property ProxyType As ProxyType Implements ISftpConnection.ProxyType
        Public Property ProxyUsername As String Implements ISftpConnection.ProxyUsername
        Public Property ProxyHost As String Implements ISftpConnection.ProxyHost
        Public Property UseProxy As Boolean Implements ISftpConnection.UseProxy
        Public Property ReuseConnection As Boolean Implements ISftpConnection.ReuseConnection
        Public Property DefaultDirectory As String Implements ISftpConnection.DefaultDirectory
        Public Property ConnectionType As ZENMEFEN.TaskFactory.SFTP.ConnectionType Implements ISftpConnection.ConnectionType
        Public Property TransferBufferSize As Integer Implements ISftpConnection.TransferBufferSize
        Public Property UseBinaryTransfer As Boolean Implements ISftpConnection.UseBinaryTransfer
        Public Property UsePassiveMode As Boolean Implements ISftpConnection.UsePassiveMode
        Public Property IgnoreServerIP As Boolean Implements ISftpConnection.IgnoreServerIP
        Public ReadOnly Property IsConnected As Boolean Implements ISftpConnection.IsConnected
            Get
                ' Reports False instead of failing when no session object exists.
                If _sftp IsNot Nothing Then
                    Return _sftp.IsConnected
                Else
                    Return False
                End If
            End Get
        End Property
        Public Property SSLVersion As SFTPSSLVersion Implements ISftpConnection.SSLVersion
        Public Property MaxSSLVersion As SFTPSSLVersion Implements ISftpConnection.MaxSSLVersion
        Public ReadOnly Property WorkingDirectory As String Implements ISftpConnection.WorkingDirectory
            Get
                Return _currentWorkingDirectory
            End Get
        End Property
#End Region 'properties

        ''' <summary>
        ''' The session object is created here and unlocked before anything else can use it. If the
        ''' unlock fails, construction throws and no instance is returned.
        ''' </summary>
        Public Sub New()
            _sftp = New Chilkat.SFtp()
            If Not _sftp.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE") Then

                Throw New Exception("Could not unlock chilkat component")

            End If
        End Sub

        ''' <summary>
        ''' Copies the proxy settings onto the session. Http and None both fill the HTTP proxy
        ''' fields. Every other type fills the SOCKS fields, with version 4 for Socks4 and Socks4A
        ''' and version 5 for Socks5. Any further type leaves SocksVersion at whatever the session
        ''' already had.
        ''' </summary>
        Private Sub ChooseProxy()
            If Me.ProxyType = ProxyType.Http OrElse Me.ProxyType = ProxyType.None Then
                _sftp.HttpProxyHostname = Me.ProxyHost
                _sftp.HttpProxyPort = Me.ProxyPort
                _sftp.HttpProxyPassword = Me.ProxyPassword
                _sftp.HttpProxyUsername = Me.ProxyUsername
            Else
                _sftp.SocksHostname = Me.ProxyHost
                _sftp.SocksPort = Me.ProxyPort
                _sftp.SocksPassword = Me.ProxyPassword
                _sftp.SocksUsername = Me.ProxyUsername
                If Me.ProxyType = ProxyType.Socks4 OrElse Me.ProxyType = ProxyType.Socks4A Then
                    _sftp.SocksVersion = 4
                ElseIf Me.ProxyType = ProxyType.Socks5 Then
                    _sftp.SocksVersion = 5
                End If

            End If
        End Sub

        ''' <summary>
        ''' Becomes True once the default directory has been applied after a full connect, and is
        ''' never cleared in this class. It only matters in the reuse test inside Connect.
        ''' </summary>
        Private _isAlreadyConnected As Boolean
        Public Sub Connect() Implements ISftpConnection.Connect
            ' Clearing the path first means the default directory, not a stale path from an
            ' earlier session, becomes the base for later calls.
            _currentWorkingDirectory = String.Empty 'reset current dir
            ' On a live session with ReuseConnection set, proxy, packet size, authentication and
            ' SFTP initialisation are all skipped. Only the default directory is reapplied.
            ' ChangeRemoteDirectory's own EnsureConnected sees the live session, so it does not
            ' re-enter Connect.
            If _sftp.IsConnected Then
                If ReuseConnection Then
                    If DefaultDirectory IsNot Nothing AndAlso DefaultDirectory.Length > 0 Then
                        ChangeRemoteDirectory(DefaultDirectory)
                    End If
                    Exit Sub
                End If
            End If

            If Me.UseProxy Then
                ChooseProxy()
            End If

            ' Zero or a negative value leaves the session's packet size at its current setting.
            If Me.TransferBufferSize > 0 Then
                _sftp.MaxPacketSize = Me.TransferBufferSize
            End If
            ' A live session reaching this point is disconnected when reuse is off, so Connect
            ' starts fresh. With reuse on, the method has already exited above.
            If _sftp.IsConnected Then
                If Not ReuseConnection Then
                    _sftp.Disconnect()
                End If
            End If

            ' The steps must run in this order: TCP/SSH connect, then authentication, then
            ' InitializeSftp. Each step throws SftpConnectionFailedException on failure, so a
            ' partly opened session is never returned as ready.
            If Not _sftp.Connect(Host, Port) Then
                Throw New SftpConnectionFailedException(String.Format(CultureInfo.InvariantCulture, "Could not connect to {0} on port {1}. Error was '{2}", Host, Port, _sftp.LastErrorText))
            End If

            ' Any mode other than ByPassword goes through key-file authentication.
            If AuthenticationMode = SFTPAuthenticationMode.ByPassword Then
                If Not _sftp.AuthenticatePw(Username, Password) Then
                    Throw New SftpConnectionFailedException(String.Format(CultureInfo.InvariantCulture, "Could not authenticate user {0}", Username))
                End If
            Else
                ConnectWithKey()
            End If

            If Not _sftp.InitializeSftp Then
                Throw New SftpConnectionFailedException(String.Format(CultureInfo.InvariantCulture, "Could not initialize SFTP session on {0}. Error was '{1}'", Host, _sftp.LastErrorText))
            End If
            If DefaultDirectory IsNot Nothing Then
                If DefaultDirectory.Length > 0 Then
                    ' AuthenticatePw/AuthenticatePk style precedence applies here too: AndAlso
                    ' binds tighter than OrElse. The path was cleared at entry and nothing in
                    ' between sets it, so the IsNullOrEmpty clause holds and a non-empty
                    ' DefaultDirectory is applied after each full connect.
                    If ReuseConnection AndAlso Not _isAlreadyConnected OrElse Not ReuseConnection OrElse String.IsNullOrEmpty(_currentWorkingDirectory) Then
                        ChangeRemoteDirectory(DefaultDirectory)
                        _isAlreadyConnected = True
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Loads the key file's text, parses it as an OpenSSH private key decrypted with
        ''' KeyFilePassPhrase, then authenticates. Key only is used when Password is empty, and
        ''' password plus key otherwise. The key object is disposed on every exit path, including
        ''' each throw.
        ''' </summary>
        Private Sub ConnectWithKey()
            Dim chilkatKey As New Chilkat.SshKey
            chilkatKey.Password = KeyFilePassPhrase

            Dim mySshKey As String = chilkatKey.LoadText(KeyFile)
            If String.IsNullOrEmpty(mySshKey) Then
                chilkatKey.Dispose()
                Throw New SftpConnectionFailedException(String.Format(CultureInfo.InvariantCulture, "Could not open private key file '{0}'. Error was '{1}'", KeyFile, chilkatKey.LastErrorText))
            End If

            Dim success As Boolean = chilkatKey.FromOpenSshPrivateKey(mySshKey)
            If Not success Then
                chilkatKey.Dispose()
                Throw New SftpConnectionFailedException(String.Format(CultureInfo.CurrentCulture, "Could not open private key ssh file '{0}'. Error was '{1}'", KeyFile, chilkatKey.LastErrorText))
            End If
            If String.IsNullOrEmpty(Password) Then
                success = _sftp.AuthenticatePk(Username, chilkatKey)
            Else
                success = _sftp.AuthenticatePwPk(Username, Password, chilkatKey)
            End If

            If Not success Then
                chilkatKey.Dispose()
                Throw New SftpConnectionFailedException(String.Format(CultureInfo.CurrentCulture, "Could not connect to the server using private key authentication. Error was '{0}'", chilkatKey.LastErrorText))
            End If
            chilkatKey.Dispose()
        End Sub

        ''' <summary>
        ''' Lazy reconnect used at the start of most operations. Because it runs the whole of
        ''' Connect, the working directory is reset to DefaultDirectory, or to empty when no default
        ''' is set.
        ''' </summary>
        Private Sub EnsureConnected()
            If _sftp.IsConnected = False Then
                Connect()
            End If
        End Sub

        Public Sub UploadFile(ByVal localFile As String, ByVal remoteFile As String) Implements ISftpConnection.UploadFile
            EnsureConnected()
            ' The remote name is relative to the tracked path. Chilkat's argument order is remote
            ' path first, then local path.
            If Not _sftp.UploadFileByName(_currentWorkingDirectory & remoteFile, localFile) Then
                Throw New SftpActionFailedException(_sftp.LastErrorText)
            End If
        End Sub
        ''' <summary>
        ''' Only updates the client-side path; no server request checks that the directory exists.
        ''' Examples: from "/a/b/", ".." gives "/a/"; from "/a/", ".." gives "/"; from "/a/", "c"
        ''' gives "/a/c/"; "/x" replaces the path with "/x/". With an empty path, ".." takes the
        ''' else branch and becomes "../".
        ''' </summary>
        Public Sub ChangeRemoteDirectory(ByVal remoteDirectory As String) Implements ISftpConnection.ChangeRemoteDirectory
            RaiseEvent FireDebugInfo("Changing remote directory to '" & remoteDirectory & "'")
            EnsureConnected()
            ' Blank or whitespace-only input leaves the path unchanged. It still connects first
            ' and raises the first debug message.
            If Trim(remoteDirectory) = "" Then Exit Sub
            If remoteDirectory = ".." AndAlso _currentWorkingDirectory.Length > 0 Then
                If _currentWorkingDirectory = "/" Then Exit Sub 'can't go higher than the root directory
                Dim newDir As String
                ' Drops the trailing slash so the last remaining "/" marks the parent. Index 0
                ' means only the root slash is left, which the else branch handles.
                newDir = Left(_currentWorkingDirectory, _currentWorkingDirectory.Length - 1)
                If newDir.LastIndexOf("/", StringComparison.Ordinal) > 0 Then
                    _currentWorkingDirectory = Left(newDir, newDir.LastIndexOf("/", StringComparison.Ordinal) + 1)
                Else
                    _currentWorkingDirectory = "/"
                End If
            Else
                If Not Right(remoteDirectory, 1) = "/" Then
                    remoteDirectory = remoteDirectory & "/"
                End If
                ' A relative name is appended to the current path. An absolute name, or any name
                ' given while the path is empty, replaces it.
                If Not String.IsNullOrEmpty(_currentWorkingDirectory) AndAlso Not remoteDirectory.StartsWith("/", StringComparison.Ordinal) Then
                    _currentWorkingDirectory &= remoteDirectory
                Else
                    _currentWorkingDirectory = remoteDirectory
                End If
            End If
            RaiseEvent FireDebugInfo("Changed remote directory to '" & _currentWorkingDirectory & "'")

        End Sub

        Public Sub RenameFile(ByVal currentFileName As String, ByVal newFileName As String) Implements ISftpConnection.RenameFile
            RaiseEvent FireDebugInfo("Renaming file from '" & currentFileName & "' to '" & newFileName & "'")
            ' The existence check also performs the EnsureConnected for this method. Both old and
            ' new names are resolved against the same tracked directory.
            If DoesRemoteFileExist(currentFileName) Then
                Dim success As Boolean = _sftp.RenameFileOrDir(_currentWorkingDirectory & currentFileName, _currentWorkingDirectory & newFileName)
                If Not success Then
                    Throw New SftpActionFailedException("Could not rename file '" & currentFileName & "' to '" & newFileName & "': " & _sftp.LastErrorText)
                End If
            Else
                Throw New SftpActionFailedException("File " & currentFileName & " doesn't exist on the server. Cannot be renamed.")
            End If
        End Sub

        Public Sub DownloadRemoteFile(ByVal localFile As String, ByVal remoteFile As String) Implements ISftpConnection.DownloadRemoteFile
            EnsureConnected()
            ' Unlike DownloadFile, the remote path is used exactly as given and is not prefixed
            ' with the tracked directory.
            Dim hFile As String = _sftp.OpenFile(remoteFile, "readOnly", "openExisting")
            If hFile Is Nothing Then
                Throw New SftpActionFailedException("File " & remoteFile & " doesn't exist on the server")
            End If

            ' The error text is captured before CloseHandle, because the close call can replace
            ' LastErrorText. The handle is closed on both the failure and the success path.
            If Not _sftp.DownloadFile(hFile, localFile) Then
                Dim err As String = _sftp.LastErrorText
                Dim success As Boolean = _sftp.CloseHandle(hFile)
                Throw New SftpActionFailedException(err)
            End If
            Dim success2 As Boolean = _sftp.CloseHandle(hFile)
        End Sub

        Public Sub DownloadFile(ByVal localFile As String, ByVal remoteFile As String) Implements ISftpConnection.DownloadFile
            EnsureConnected()
            ' Opening with openExisting doubles as the existence check. A missing handle is
            ' reported as a missing file.
            Dim hFile As String = _sftp.OpenFile(_currentWorkingDirectory & remoteFile, "readOnly", "openExisting")
            If hFile Is Nothing Then
                Throw New SftpActionFailedException("File " & _currentWorkingDirectory & remoteFile & " doesn't exist on the server")
            End If
            ' When the local target is an existing directory, the remote file's name is appended.
            ' For example, "C:\in" with "data/x.csv" becomes "C:\in\x.csv". A path that does not
            ' exist yet is used as the file name.
            If File.Exists(localFile) OrElse Directory.Exists(localFile) Then
                If (File.GetAttributes(localFile) And FileAttributes.Directory) = FileAttributes.Directory Then
                    Dim fileName As String = Path.GetFileName(remoteFile)
                    localFile = Path.Combine(localFile, fileName)
                End If
            End If
            If Not _sftp.DownloadFile(hFile, localFile) Then
                Dim err As String = _sftp.LastErrorText
                Dim success As Boolean = _sftp.CloseHandle(hFile)
                Throw New SftpActionFailedException(err)
            End If
            Dim success2 As Boolean = _sftp.CloseHandle(hFile)
        End Sub

        ''' <summary>
        ''' With ReuseConnection set the session is deliberately left open, so a later Connect can
        ''' take the reuse path.
        ''' </summary>
        Public Sub Disconnect() Implements ISftpConnection.Disconnect
            If _sftp IsNot Nothing Then
                If _sftp.IsConnected Then

                    If Not ReuseConnection Then
                        _sftp.Disconnect()
                    End If
                End If
            End If
        End Sub

        Public Sub CreateRemoteDirectory(ByVal remoteDirectory As String) Implements ISftpConnection.CreateRemoteDirectory
            EnsureConnected()
            ' Opening the path as a directory tests whether it exists. An existing directory is
            ' left untouched, so repeated calls do not fail.
            Dim handle As String = _sftp.OpenDir(_currentWorkingDirectory & remoteDirectory)
            If handle Is Nothing Then
                If Not _sftp.CreateDir(_currentWorkingDirectory & remoteDirectory) Then
                    _sftp.CloseHandle(handle)
                    Throw New SftpActionFailedException("Could not create remote directory '" & _currentWorkingDirectory & remoteDirectory & "': " & _sftp.LastErrorText)
                End If
                _sftp.CloseHandle(handle)
            Else
                _sftp.CloseHandle(handle)
            End If
        End Sub

        Public Sub DeleteRemoteFile(ByVal remoteFile As String) Implements ISftpConnection.DeleteRemoteFile
            EnsureConnected()

            ' The file is opened only to prove it exists, and the handle is closed before
            ' RemoveFile runs.
            Dim hFile As String = _sftp.OpenFile(_currentWorkingDirectory & remoteFile, "readOnly", "openExisting")
            If hFile IsNot Nothing Then
                _sftp.CloseHandle(hFile)
                If Not _sftp.RemoveFile(_currentWorkingDirectory & remoteFile) Then
                    Throw New SftpActionFailedException("Could not remove file '" & _currentWorkingDirectory & remoteFile & "': " & _sftp.LastErrorText)
                End If
            Else
                Throw New SftpActionFailedException(String.Format(CultureInfo.InvariantCulture, "Cannot find file '{0}' to delete. Verify this file exists.", _currentWorkingDirectory & remoteFile))
            End If
        End Sub

        ''' <summary>
        ''' Temporarily moves to the given directory, which is resolved by ChangeRemoteDirectory's
        ''' rules, and deletes each matching plain file found there. The Finally block restores the
        ''' previous path even when a delete fails.
        ''' </summary>
        Public Sub DeleteDirectoryFiles(ByVal directory As String, Optional ByVal fileFilter As String = "*") Implements ISftpConnection.DeleteDirectoryFiles
            EnsureConnected()
            RaiseEvent FireDebugInfo("DeleteDirectoryFiles called for '" & directory & "' with filter '" & fileFilter & "'")
            Dim previousDirectory As String = _currentWorkingDirectory
            ChangeRemoteDirectory(directory)
            Try
                ' The filter uses VB Like syntax, so "*.csv" matches "a.csv". The default "*"
                ' matches every file; subdirectories are excluded by GetRemoteFiles.
                Dim list As ArrayList = GetRemoteFiles(fileFilter)
                For Each fileName As String In list
                    RaiseEvent FireDebugInfo("Deleting file '" & _currentWorkingDirectory & fileName & "'")
                    ' Any failure, including the throw just below, is rewrapped with the bare file
                    ' name. The loop stops at the first failure, and files removed before it stay
                    ' removed.
                    Try
                        If Not _sftp.RemoveFile(_currentWorkingDirectory & fileName) Then
                            Throw New SftpActionFailedException("Could not remove file '" & _currentWorkingDirectory & fileName & "': " & _sftp.LastErrorText)
                        End If

                    Catch ex As Exception
                        Throw New SftpActionFailedException("Could not delete file '" & fileName & "'. Error was " & ex.Message & "'")
                    End Try
                Next
            Finally
                _currentWorkingDirectory = previousDirectory
            End Try

        End Sub

        Public Sub DeleteRemoteDirectory(ByVal remoteDirectory As String) Implements ISftpConnection.DeleteRemoteDirectory
            EnsureConnected()

            Dim hDir As String = _sftp.OpenDir(_currentWorkingDirectory & remoteDirectory)
            If hDir IsNot Nothing Then
                ' RemoveDir is attempted while the probe handle is still open, and the error text
                ' is read before that handle is closed.
                If Not _sftp.RemoveDir(_currentWorkingDirectory & remoteDirectory) Then
                    Dim err As String = _sftp.LastErrorText
                    _sftp.CloseHandle(hDir)
                    Throw New SftpActionFailedException("Could not remove remote directory '" & _currentWorkingDirectory & remoteDirectory & "': " & err)
                End If
                Dim success2 As Boolean = _sftp.CloseHandle(hDir)
                ' Clearing the session cache after removal keeps later lookups from relying on
                ' cached entries for the removed directory.
                _sftp.ClearCache()
            Else
                Throw New SftpActionFailedException(String.Format(CultureInfo.InvariantCulture, "Cannot find directory '{0}' to delete. Verify this directory exists.", _currentWorkingDirectory & remoteDirectory))
            End If
        End Sub

        ''' <summary>
        ''' Builds on GetDirectoryListing, which lists the tracked directory and filters files but
        ''' not directories, then keeps only the non-directory names. A missing directory therefore
        ''' surfaces as DirectoryNotFoundException.
        ''' </summary>
        Public Function GetRemoteFiles(Optional ByVal filter As String = "") As ArrayList Implements ISftpConnection.GetRemoteFiles
            EnsureConnected()
            Dim dirListing As IList(Of SFTP.FTPFile) = GetDirectoryListing(filter)
            Dim files As New ArrayList()
            For Each listedFile As SFTP.FTPFile In dirListing
                If Not listedFile.IsDirectory Then
                    files.Add(listedFile.FileName)
                End If
            Next

            Return files
        End Function

        ''' <summary>
        ''' Returns a table with FileName, ModifiedDate and FileSize for plain files in the tracked
        ''' directory. If the directory cannot be opened, the table comes back with its columns but
        ''' no rows instead of throwing.
        ''' </summary>
        Public Function GetRemoteFilesWithMetadata(Optional ByVal filter As String = "") As System.Data.DataTable Implements ISftpConnection.GetRemoteFilesWithMetadata
            EnsureConnected()
            Dim hDir As String = _sftp.OpenDir(_currentWorkingDirectory)
            Dim table As New DataTable
            Dim column As DataColumn
            column = New DataColumn("FileName")
            table.Columns.Add(column)
            column = New DataColumn("ModifiedDate", Type.GetType("System.DateTime"))
            table.Columns.Add(column)
            column = New DataColumn("FileSize", Type.GetType("System.Int64"))
            table.Columns.Add(column)
            If hDir IsNot Nothing Then

                Dim dirListing As Chilkat.SFtpDir = _sftp.ReadDir(hDir)
                If dirListing Is Nothing Then
                    _sftp.CloseHandle(hDir)
                    Throw New SftpActionFailedException("Could not get the files for " & _currentWorkingDirectory & " - " & _sftp.LastErrorText)
                End If

                Dim i As Integer = 0
                Dim n As Integer = dirListing.NumFilesAndDirs - 1
                While i <= n
                    Dim sftpFile As Chilkat.SFtpFile = dirListing.GetFileObject(i)
                    If Not sftpFile.IsDirectory Then
                        ' An empty or Nothing filter takes every file; otherwise names are tested
                        ' with VB Like.
                        If String.IsNullOrEmpty(filter) Then
                            table.Rows.Add(CreateDataRow(table, sftpFile))
                        Else
                            If sftpFile.Filename Like filter Then
                                table.Rows.Add(CreateDataRow(table, sftpFile))
                            End If
                        End If

                    End If
                    i += 1
                End While

                Dim success2 As Boolean = _sftp.CloseHandle(hDir)
            End If

            Return table
        End Function

        ''' <summary>
        ''' Fills one row from the entry's string fields, parsed with the invariant culture. A date
        ''' or size string that does not parse makes Convert throw, which aborts the whole listing.
        ''' </summary>
        Private Shared Function CreateDataRow(ByVal dataTable As DataTable, ByVal sftpFile As Chilkat.SFtpFile) As DataRow
            Dim row As DataRow = dataTable.NewRow
            row("FileName") = sftpFile.Filename
            row("ModifiedDate") = Convert.ToDateTime(sftpFile.LastModifiedTimeStr, CultureInfo.InvariantCulture)
            row("FileSize") = Convert.ToInt64(sftpFile.SizeStr, CultureInfo.InvariantCulture)
            Return row
        End Function

        Public Function DoesRemoteFileExist(ByVal remoteFile As String) As Boolean Implements ISftpConnection.DoesRemoteFileExist
            EnsureConnected()
            ' A successful openExisting open means the file exists. The probe handle is closed
            ' immediately. Any failure to open, whatever its cause, reports False.
            Dim hFile As String = _sftp.OpenFile(_currentWorkingDirectory & remoteFile, "readOnly", "openExisting")
            If hFile IsNot Nothing Then
                Dim success As Boolean = _sftp.CloseHandle(hFile)
            End If
            Return hFile IsNot Nothing
        End Function
        Public Function DoesRemoteDirectoryExist(ByVal remoteDirectory As String) As Boolean Implements ISftpConnection.DoesRemoteDirectoryExist
            EnsureConnected()
            ' Same probe as DoesRemoteFileExist but with OpenDir, resolved against the tracked
            ' directory.
            Dim hDir As String = _sftp.OpenDir(_currentWorkingDirectory & remoteDirectory)
            If hDir IsNot Nothing Then
                Dim success As Boolean = _sftp.CloseHandle(hDir)
            End If
            Return hDir IsNot Nothing
        End Function

        ''' <summary>
        ''' Lists the tracked directory. Files are kept only if they match the Like filter, while
        ''' directories are always included unfiltered. An unopenable directory throws
        ''' DirectoryNotFoundException.
        ''' </summary>
        Public Function GetDirectoryListing(Optional filter As String = "") As IList(Of FTPFile) Implements ISftpConnection.GetDirectoryListing
            EnsureConnected()

            ' Nothing is normalised to an empty string because filter.Length is read below.
            If filter Is Nothing Then
                filter = ""
            End If
            Dim hDir As String = _sftp.OpenDir(_currentWorkingDirectory)
            Dim filesDirsList As New List(Of FTPFile)
            If hDir IsNot Nothing Then
                Dim dirListing As Chilkat.SFtpDir = _sftp.ReadDir(hDir)
                If dirListing Is Nothing Then
                    _sftp.CloseHandle(hDir)
                    Throw New SftpActionFailedException("Could not get the directory listing for " & _currentWorkingDirectory & " - " & _sftp.LastErrorText)
                End If

                Dim i As Integer = 0
                Dim n As Integer = dirListing.NumFilesAndDirs - 1
                While i <= n
                    Dim sftpFile As Chilkat.SFtpFile = dirListing.GetFileObject(i)
                    If Not sftpFile.IsDirectory Then

                        If filter.Length > 0 Then
                            If sftpFile.Filename Like filter Then
                                filesDirsList.Add(New FTPFile(sftpFile.Filename, sftpFile.IsDirectory, sftpFile.IsSymLink, sftpFile.Size64))
                            End If
                        Else
                            filesDirsList.Add(New FTPFile(sftpFile.Filename, sftpFile.IsDirectory, sftpFile.IsSymLink, sftpFile.Size64))

                        End If

                    Else
                        filesDirsList.Add(New FTPFile(sftpFile.Filename, sftpFile.IsDirectory, sftpFile.IsSymLink, sftpFile.Size64))
                    End If
                    i += 1
                End While

                Dim success2 As Boolean = _sftp.CloseHandle(hDir)
            Else
                Throw New DirectoryNotFoundException("Could not find the directory " & _currentWorkingDirectory & ". Error was " & _sftp.LastErrorText)
            End If

            Return filesDirsList

        End Function

        ''' <summary>
        ''' Same listing rules as GetDirectoryListing, but the directory path is used exactly as
        ''' given rather than joined to the tracked path. When it cannot be opened, an empty list is
        ''' returned instead of an exception.
        ''' </summary>
        Public Function GetRemoteDirectoryListing(ByVal remoteDirectory As String, Optional ByVal filter As String = "") As System.Collections.Generic.IList(Of ZENMEFEN.TaskFactory.SFTP.FTPFile) Implements ISftpConnection.GetRemoteDirectoryListing
            EnsureConnected()
            If filter Is Nothing Then
                filter = ""
            End If

            Dim hDir As String = _sftp.OpenDir(remoteDirectory)
            Dim filesDirsList As New List(Of FTPFile)
            If hDir IsNot Nothing Then
                Dim dirListing As Chilkat.SFtpDir = _sftp.ReadDir(hDir)
                If dirListing Is Nothing Then
                    _sftp.CloseHandle(hDir)
                    Throw New SftpActionFailedException("Could not get the directory listing for " & _currentWorkingDirectory & " - " & _sftp.LastErrorText)
                End If

                Dim j As Integer = 0
                Dim numberFiles As Integer = dirListing.NumFilesAndDirs - 1
                While j <= numberFiles
                    Dim sftpFile As Chilkat.SFtpFile = dirListing.GetFileObject(j)
                    If Not sftpFile.IsDirectory Then

                        If filter.Length > 0 Then
                            If sftpFile.Filename Like filter Then
                                filesDirsList.Add(New FTPFile(sftpFile.Filename, sftpFile.IsDirectory, sftpFile.IsSymLink, sftpFile.Size64))
                            End If
                        Else
                            filesDirsList.Add(New FTPFile(sftpFile.Filename, sftpFile.IsDirectory, sftpFile.IsSymLink, sftpFile.Size64))

                        End If

                    Else
                        filesDirsList.Add(New FTPFile(sftpFile.Filename, sftpFile.IsDirectory, sftpFile.IsSymLink, sftpFile.Size64))
                    End If
                    j += 1
                End While

                Dim success2 As Boolean = _sftp.CloseHandle(hDir)
            End If

            Return filesDirsList
        End Function

        ''' <summary>
        ''' Ensures the log file exists, then turns on the session log, the debug log file and
        ''' verbose logging. Errors while creating the file are swallowed, so logging is still
        ''' enabled with that path.
        ''' </summary>
        Public Sub SetLogLocation(locationPath As String) Implements ISftpConnection.SetLogLocation
            If _sftp IsNot Nothing Then
                If Not File.Exists(locationPath) Then

                    Try

                        ' CreateText makes an empty file, and Close releases it at once so the
                        ' session can write to it.
                        File.CreateText(locationPath).Close()

                    Catch
                    End Try
                End If
                _sftp.KeepSessionLog = True
                _sftp.DebugLogFilePath = locationPath
                _sftp.VerboseLogging = True
            End If
        End Sub


    End Class
End Namespace
