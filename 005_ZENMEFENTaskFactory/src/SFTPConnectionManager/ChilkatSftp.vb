' Wraps one Chilkat SFtp object behind ISftpConnection so callers can open an SSH session,
' optionally through an HTTP or SOCKS proxy, sign in with a password or a private key, and then
' upload, download, list, rename and delete remote files. The connection settings are plain
' properties that Connect reads, so they have to be set before Connect runs. The class keeps its
' own current-directory string. ChangeRemoteDirectory edits that string without contacting the
' server, and most file and directory methods put it in front of the names they receive. Each
' public operation first calls Reconnect, which reruns Connect when the session has dropped, and
' that resets the current directory to DefaultDirectory. Connection problems raise
' SftpConnectionFailedException, and failed file actions mostly raise SftpActionFailedException
' carrying Chilkat's LastErrorText.
Imports System.Globalization
Imports ZENMEFEN.TaskFactory.SFTP
Namespace SFTPConnectionManager
    Public Class ChilkatSftp
        Implements ISftpConnection
        ''' <summary>
        ''' The single Chilkat object, created once in the constructor and kept across Disconnect
        ''' and Connect cycles, so proxy, packet-size, timeout and logging settings made on it
        ''' persist between sessions.
        ''' </summary>
        Private _connection As Chilkat.SFtp
        ''' <summary>
        ''' Records whether DefaultDirectory has been applied since the last Connect began; Connect
        ''' clears it at the start and sets it after applying the directory.
        ''' </summary>
        Private _hasSetBaseDirectory As Boolean
        ''' <summary>
        ''' Raised with plain progress text by ChangeRemoteDirectory, RenameFile and
        ''' DeleteDirectoryFiles; nothing else in the class depends on whether a handler is
        ''' attached.
        ''' </summary>
        Public Event FireDebugInfo(debugInfo As String)
        Public Sub New()
            _connection = New Chilkat.SFtp()
            ' The component must be unlocked before any other call on it; a failed unlock throws,
            ' so construction fails and no unusable instance is handed out.
            Dim success As Boolean = _connection.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
            If (Not success) Then
                Throw New System.Exception("Could not unlock chilkat component")
            End If
        End Sub
        ''' <summary>
        ''' Copies the proxy properties onto the Chilkat object; called from Connect only when
        ''' UseProxy is set, so it must run before the socket is opened at the Connect call.
        ''' </summary>
        Private Sub SetupProxy()
            ' Both HTTP proxy kinds share the same four Chilkat properties; every other ProxyType
            ' value falls through to the SOCKS settings.
            If (Me.ProxyType = ProxyType.HttpConnect Or Me.ProxyType = ProxyType.HttpTunneling) Then
                _connection.HttpProxyHostname = Me.ProxyHost
                _connection.HttpProxyPort = Me.ProxyPort
                _connection.HttpProxyPassword = Me.ProxyPassword
                _connection.HttpProxyUsername = Me.ProxyUsername
            Else
                _connection.SocksHostname = Me.ProxyHost
                _connection.SocksPort = Me.ProxyPort
                _connection.SocksPassword = Me.ProxyPassword
                _connection.SocksUsername = Me.ProxyUsername
                ' Only Socks4, Socks4a and Socks5 set SocksVersion; any other value that reaches
                ' this branch leaves SocksVersion as it was on the Chilkat object.
                If (Me.ProxyType = ProxyType.Socks4 Or Me.ProxyType = ProxyType.Socks4a) Then
                    _connection.SocksVersion = 4
                ElseIf (Me.ProxyType = ProxyType.Socks5) Then
                    _connection.SocksVersion = 5
                End If
            End If

        End Sub
        ''' <summary>
        ''' Opens the session in a fixed order: proxy and packet size, then TCP/SSH connect, then
        ''' authentication, then SFTP initialisation, then the default directory. Each failing step
        ''' throws SftpConnectionFailedException, and later steps are not attempted.
        ''' </summary>
        Public Sub Connect() Implements ISftpConnection.Connect
            ' Connect always starts from an empty working directory, so after Reconnect any
            ' earlier ChangeRemoteDirectory calls are lost and only DefaultDirectory is applied
            ' again.
            _currentDirectory = String.Empty
            _hasSetBaseDirectory = False
            ' With ReuseConnection and a live session, nothing is renegotiated; only the working
            ' directory is reset to DefaultDirectory, and proxy or buffer-size changes made since
            ' are not applied.
            If (_connection.IsConnected AndAlso Me.ReuseConnection) Then
                If (Not Me.DefaultDirectory Is Nothing AndAlso Me.DefaultDirectory.Length > 0) Then
                    ChangeRemoteDirectory(Me.DefaultDirectory)
                End If
                Return
            End If
            If (Me.UseProxy) Then
                SetupProxy()
            End If
            If (Me.TransferBufferSize > 0) Then
                ' MaxPacketSize is only overridden for a positive TransferBufferSize; zero or a
                ' negative value keeps whatever the Chilkat object already holds.
                _connection.MaxPacketSize = Me.TransferBufferSize
            End If
            ' Reaching here while connected implies ReuseConnection is off, because the reuse case
            ' returned above, so the old session is closed before a new one is opened.
            If (_connection.IsConnected AndAlso Not Me.ReuseConnection) Then
                _connection.Disconnect()
            End If
            Dim success As Boolean = _connection.Connect(Me.Host, Me.Port)
            If (Not success) Then
                Throw New SftpConnectionFailedException(
                    String.Format(System.Globalization.CultureInfo.InvariantCulture,
                        "Could not connect to {0} on port {1}. Error was '{2}",
                        Me.Host, Me.Port, _connection.LastErrorText))
            End If
            ' Every AuthenticationMode other than UsernamePassword goes down the key-file path.
            If (Me.AuthenticationMode = SFTPAuthenticationMode.UsernamePassword) Then
                success = _connection.AuthenticatePw(Me.Username, Me.Password)
                If (Not success) Then
                    Throw New SftpConnectionFailedException(
                        String.Format(System.Globalization.CultureInfo.InvariantCulture,
                            "Could not authenticate user {0}", Me.Username))

                End If
            Else
                'using a certificate
                ConnectUsingKey()
            End If
            ' The SFTP subsystem can only be initialised after successful authentication; file
            ' operations need this step to have succeeded.
            success = _connection.InitializeSftp()
            If (Not success) Then
                Throw New SftpConnectionFailedException(
                    String.Format(System.Globalization.CultureInfo.InvariantCulture,
                        "Could not initialize SFTP session on {0}. Error was '{1}'",
                        Me.Host, _connection.LastErrorText))
            End If
            ' ChangeRemoteDirectory is called while the session is already up, so its own
            ' Reconnect does nothing and cannot recurse into Connect.
            If (Not Me.DefaultDirectory Is Nothing AndAlso Me.DefaultDirectory.Length > 0) Then
                If ((Me.ReuseConnection AndAlso Not _hasSetBaseDirectory) Or Not Me.ReuseConnection) Then
                    ChangeRemoteDirectory(Me.DefaultDirectory)
                    _hasSetBaseDirectory = True
                End If
            End If
        End Sub
        ''' <summary>
        ''' Loads KeyFile as text, parses it as an OpenSSH private key and authenticates with it.
        ''' The key object is disposed before each throw and at the end, so it never outlives this
        ''' call.
        ''' </summary>
        Private Sub ConnectUsingKey()
            Dim _privateKey As New Chilkat.SshKey
            _privateKey.Password = KeyFilePassPhrase
            Dim success As Boolean
            Dim sshKey As String
            ' LoadText returns the file contents; a null or empty result is treated as an
            ' unreadable key file.
            sshKey = _privateKey.LoadText(KeyFile)
            If (String.IsNullOrEmpty(sshKey)) Then
                _privateKey.Dispose()
                Throw New SftpConnectionFailedException(
                    String.Format(System.Globalization.CultureInfo.InvariantCulture,
                        "Could not open private key file '{0}'. Error was '{1}'",
                        KeyFile, _privateKey.LastErrorText))
            End If
            success = _privateKey.FromOpenSshPrivateKey(sshKey)
            If (Not success) Then
                _privateKey.Dispose()
                Throw New SftpConnectionFailedException(
                    String.Format(System.Globalization.CultureInfo.CurrentCulture,
                        "Could not open private key ssh file '{0}'. Error was '{1}'",
                        KeyFile, _privateKey.LastErrorText))
            End If
            ' With no password only the key is offered. Otherwise the account password is also
            ' passed to AuthenticatePwPk. The passphrase is used solely to decrypt the key on load.
            If (String.IsNullOrEmpty(Password)) Then
                success = _connection.AuthenticatePk(Username, _privateKey)
            Else
                success = _connection.AuthenticatePwPk(Username, Password, _privateKey)
            End If
            If (Not success) Then
                _privateKey.Dispose()
                Throw New SftpConnectionFailedException(
                    String.Format(System.Globalization.CultureInfo.CurrentCulture,
                        "Could not connect to the server using private key authentication. Error was '{0}'",
                        _privateKey.LastErrorText))
            End If
            _privateKey.Dispose()
        End Sub
        ''' <summary>
        ''' Called first by every remote operation; it reruns the full Connect only when the session
        ''' has dropped, and does nothing while connected.
        ''' </summary>
        Private Sub Reconnect()
            If (Not _connection.IsConnected) Then
                Connect()
            End If
        End Sub
        ''' <summary>
        ''' The remote name is resolved against the working directory. For example, with the working
        ''' directory "/out/" and remoteFile "a.csv", the upload goes to "/out/a.csv".
        ''' </summary>
        Public Sub UploadFile(localFile As String, remoteFile As String) Implements ISftpConnection.UploadFile
            Reconnect()

            If (Not _connection.UploadFileByName(_currentDirectory & remoteFile, localFile)) Then
                Throw New SftpActionFailedException(_connection.LastErrorText)
            End If
        End Sub
        ''' <summary>
        ''' Client-side path prefix, either empty or ending in "/", that is concatenated directly
        ''' with file and directory names. It is reset by Connect and changed only by
        ''' ChangeRemoteDirectory or restored by DeleteDirectoryFiles.
        ''' </summary>
        Private _currentDirectory As String = String.Empty
        ''' <summary>
        ''' Only rewrites _currentDirectory; the server is never asked whether the directory exists,
        ''' so a wrong path shows up only when a later operation fails. A blank or whitespace
        ''' argument changes nothing.
        ''' </summary>
        Public Sub ChangeRemoteDirectory(remoteDirectory As String) Implements ISftpConnection.ChangeRemoteDirectory
            RaiseEvent FireDebugInfo("Changing remote directory to '" & remoteDirectory & "'")
            Reconnect()
            If (Trim(remoteDirectory) <> "") Then
                ' Going up strips the last segment. For example, "/a/b/" gives chopLast "/a/b",
                ' the last "/" is at index 2, and the result is "/a/". "/a/" gives chopLast "/a",
                ' whose last "/" is at index 0, so the result is "/". When the working directory
                ' is empty, ".." takes the else branch and becomes "../".
                If remoteDirectory = ".." AndAlso _currentDirectory.Length > 0 Then
                    If _currentDirectory = "/" Then
                        Return
                    End If
                    Dim chopLast As String = Left(_currentDirectory, _currentDirectory.Length - 1)
                    ' A separator at index 0 or none at all, as in a relative "x/", yields the
                    ' root "/".
                    If (chopLast.LastIndexOf("/", StringComparison.Ordinal) > 0) Then
                        _currentDirectory = Left(chopLast, chopLast.LastIndexOf("/", StringComparison.Ordinal) + 1)
                    Else
                        _currentDirectory = "/"
                    End If
                Else

                    ' The trailing "/" keeps the prefix ready for direct concatenation with a file
                    ' name.
                    If (Right(remoteDirectory, 1) <> "/") Then
                        remoteDirectory &= "/"
                    End If

                    ' Relative names are appended and absolute ones replace the prefix. For
                    ' example, "/in/" plus "old" gives "/in/old/", while "/in/" plus "/archive"
                    ' gives "/archive/". With an empty prefix, any name becomes the whole prefix.
                    If Not String.IsNullOrEmpty(_currentDirectory) AndAlso Not remoteDirectory.StartsWith("/", StringComparison.Ordinal) Then
                        _currentDirectory &= remoteDirectory
                    Else
                        _currentDirectory = remoteDirectory
                    End If
                End If
                RaiseEvent FireDebugInfo("Changed remote directory to '" & _currentDirectory & "'")

            End If
        End Sub
        Public Sub RenameFile(currentFileName As String, newFileName As String) Implements ISftpConnection.RenameFile
            RaiseEvent FireDebugInfo("Renaming file from '" & currentFileName & "' to '" & newFileName & "'")
            ' The existence check and the rename both resolve the names against _currentDirectory.
            If (DoesRemoteFileExist(currentFileName)) Then
                ' Both names get the same prefix, so a file can only be renamed within the working
                ' directory unless newFileName itself contains a relative path.
                If (Not _connection.RenameFileOrDir(_currentDirectory & currentFileName, _currentDirectory & newFileName)) Then
                    Throw New SftpActionFailedException(_connection.LastErrorText)
                End If
            Else
                Throw New SftpActionFailedException("File " & currentFileName & " doesn't exist on the server. Cannot be renamed.")
            End If
        End Sub
        ''' <summary>
        ''' Unlike DownloadFile, remoteFile is passed to Chilkat as given, without the
        ''' working-directory prefix, and the local path is used exactly as given.
        ''' </summary>
        Public Sub DownloadRemoteFile(localFile As String, remoteFile As String) Implements ISftpConnection.DownloadRemoteFile
            Reconnect()


            ' A null handle from opening read-only with openExisting is reported as a missing
            ' file, whatever the server's actual reason.
            Dim fileHandle As String = _connection.OpenFile(remoteFile, "readOnly", "openExisting")
            If (fileHandle Is Nothing) Then
                Throw New SftpActionFailedException("File " & remoteFile & " doesn't exist on the server")
            End If

            If (Not _connection.DownloadFile(fileHandle, localFile)) Then
                ' The error text is read before CloseHandle, which is another Chilkat call, so the
                ' message describes the failed download.
                Dim errorMessage As String = _connection.LastErrorText
                _connection.CloseHandle(fileHandle)
                Throw New SftpActionFailedException(errorMessage)
            End If
            _connection.CloseHandle(fileHandle)
        End Sub
        ''' <summary>
        ''' Opens the remote file under the working directory; if localFile names an existing
        ''' directory, the file is saved inside it under the remote file's name.
        ''' </summary>
        Public Sub DownloadFile(localFile As String, remoteFile As String) Implements ISftpConnection.DownloadFile
            Reconnect()


            Dim fileHandle As String = _connection.OpenFile(_currentDirectory & remoteFile, "readOnly", "openExisting")
            If (fileHandle Is Nothing) Then
                Throw New SftpActionFailedException("File " & _currentDirectory & remoteFile & " doesn't exist on the server")
            End If

            If (IO.File.Exists(localFile) OrElse IO.Directory.Exists(localFile)) Then
                If ((IO.File.GetAttributes(localFile) And IO.FileAttributes.Directory) = IO.FileAttributes.Directory) Then

                    ' For example, localFile "C:\in" and remoteFile "data/x.csv" give
                    ' "C:\in\x.csv", because Path.GetFileName also splits on "/".
                    Dim fileName As String = System.IO.Path.GetFileName(remoteFile)
                    localFile = IO.Path.Combine(localFile, fileName)
                End If
            End If

            If (Not _connection.DownloadFile(fileHandle, localFile)) Then
                Dim errorMessage As String = _connection.LastErrorText
                _connection.CloseHandle(fileHandle)
                Throw New SftpActionFailedException(errorMessage)
            End If
            _connection.CloseHandle(fileHandle)
        End Sub
        Public Sub Disconnect() Implements ISftpConnection.Disconnect
            ' With ReuseConnection the session stays open for the next Connect. Otherwise the
            ' session is closed and the Chilkat object is kept, so a later Connect can reopen it.
            If (_connection IsNot Nothing AndAlso IsConnected AndAlso Not ReuseConnection) Then
                _connection.Disconnect()
            End If

        End Sub
        ''' <summary>
        ''' Succeeds quietly when the directory already opens, so calling it for an existing
        ''' directory is harmless; the directory is only created when OpenDir fails.
        ''' </summary>
        Public Sub CreateRemoteDirectory(remoteDirectory As String) Implements ISftpConnection.CreateRemoteDirectory
            Reconnect()

            Dim dirHandle As String = _connection.OpenDir(_currentDirectory & remoteDirectory)
            If (dirHandle Is Nothing) Then
                If (Not _connection.CreateDir(_currentDirectory & remoteDirectory)) Then
                    _connection.CloseHandle(dirHandle)
                    Throw New SftpActionFailedException("Could not create remote directory '" & _currentDirectory & remoteDirectory & "': " & _connection.LastErrorText)
                Else
                    _connection.CloseHandle(dirHandle)
                End If
            Else
                _connection.CloseHandle(dirHandle)
            End If
        End Sub
        ''' <summary>
        ''' Checks existence by opening the file read-only, and closes that handle before RemoveFile
        ''' so no open handle remains on the file being removed.
        ''' </summary>
        Public Sub DeleteRemoteFile(remoteFile As String) Implements ISftpConnection.DeleteRemoteFile
            Reconnect()

            Dim fileHandle As String = _connection.OpenFile(_currentDirectory & remoteFile, "readOnly", "openExisting")
            If (Not fileHandle Is Nothing) Then
                _connection.CloseHandle(fileHandle)
                If (Not _connection.RemoveFile(_currentDirectory & remoteFile)) Then
                    Throw New SftpActionFailedException("Could not remove file '" & _currentDirectory & remoteFile & "': " & _connection.LastErrorText)
                End If
            Else
                Throw New SftpActionFailedException(String.Format(System.Globalization.CultureInfo.InvariantCulture,
                "Cannot find file '{0}' to delete. Verify this file exists.", _currentDirectory & remoteFile))
            End If
        End Sub

        ''' <summary>
        ''' The filter uses the VB Like syntax through GetRemoteFiles, so the default "*" removes
        ''' every file in the directory.
        ''' </summary>
        Public Sub DeleteDirectoryFiles(directory As String, Optional fileFilter As String = "*") Implements ISftpConnection.DeleteDirectoryFiles
            Reconnect()
            RaiseEvent FireDebugInfo("DeleteDirectoryFiles called for '" & directory & "' with filter '" & fileFilter & "'")
            ' Files are listed and removed in the given directory, resolved against the current
            ' directory, and subdirectories are never touched. The current directory is restored
            ' afterwards. The first failure stops the loop, and files already deleted stay deleted.
            Dim savedDirectory As String = _currentDirectory
            ' This call is outside the Try, so the working directory has been changed before any
            ' listing or deletion that might fail, and the Finally block restores it.
            ChangeRemoteDirectory(directory)
            Try
                Dim remoteFileList As ArrayList = GetRemoteFiles(fileFilter)
                For Each remoteFile As String In remoteFileList
                    RaiseEvent FireDebugInfo("Deleting file '" & _currentDirectory & remoteFile & "'")
                    Try
                        If (Not _connection.RemoveFile(_currentDirectory & remoteFile)) Then
                            Throw New SftpActionFailedException("Could not remove file '" & _currentDirectory & remoteFile & "': " & _connection.LastErrorText)
                        End If
                    Catch ex As Exception
                        ' Each failure is wrapped again here, so the final message holds the file
                        ' name and the inner message that already holds the full path and
                        ' Chilkat's error text.
                        Throw New SftpActionFailedException("Could not delete file '" & remoteFile & "'. Error was " & ex.Message & "'")
                    End Try
                Next
            Finally
                ' Restoring directly bypasses ChangeRemoteDirectory, so no debug event is raised
                ' for going back.
                _currentDirectory = savedDirectory
            End Try
        End Sub
        Public Sub DeleteRemoteDirectory(remoteDirectory As String) Implements ISftpConnection.DeleteRemoteDirectory
            Reconnect()

            ' Opening the directory serves as the existence check; a missing directory gives a
            ' null handle and the "Cannot find" message below.
            Dim dirHandle As String = _connection.OpenDir(_currentDirectory & remoteDirectory)

            If (Not dirHandle Is Nothing) Then
                If (Not _connection.RemoveDir(_currentDirectory & remoteDirectory)) Then
                    Dim errorMessage As String = _connection.LastErrorText
                    _connection.CloseHandle(dirHandle)
                    Throw New SftpActionFailedException("Could not remove remote directory '" & _currentDirectory & remoteDirectory & "': " & errorMessage)
                Else
                    _connection.CloseHandle(dirHandle)
                    ' Clears the Chilkat object's cache after a successful removal, so later
                    ' lookups do not rely on cached information about the deleted directory.
                    _connection.ClearCache()
                End If
            Else
                Throw New SftpActionFailedException(String.Format(System.Globalization.CultureInfo.InvariantCulture,
                "Cannot find directory '{0}' to delete. Verify this directory exists.", _currentDirectory & remoteDirectory))
            End If

        End Sub

        ''' <summary>
        ''' Builds on GetDirectoryListing with the same filter and keeps only the names of
        ''' non-directory entries. A missing working directory therefore surfaces as
        ''' DirectoryNotFoundException.
        ''' </summary>
        Public Function GetRemoteFiles(Optional filter As String = "") As ArrayList Implements ISftpConnection.GetRemoteFiles
            Reconnect()
            Dim directoryListing As IList(Of FTPFile) = GetDirectoryListing(filter)
            Dim retval As New ArrayList()
            For Each ftpFile As FTPFile In directoryListing
                If (Not ftpFile.IsDirectory) Then retval.Add(ftpFile.FileName)
            Next

            Return retval
        End Function
        ''' <summary>
        ''' Returns one row per file in the working directory that matches the filter, with columns
        ''' FileName, ModifiedDate and FileSize. Unlike GetDirectoryListing, a directory that cannot
        ''' be opened gives an empty table instead of an exception.
        ''' </summary>
        Public Function GetRemoteFilesWithMetadata(Optional filter As String = "") As DataTable Implements ISftpConnection.GetRemoteFilesWithMetadata
            Reconnect()

            Dim dirHandle As String = _connection.OpenDir(_currentDirectory)

            Dim retval As New DataTable()
            Dim col As New DataColumn("FileName")
            retval.Columns.Add(col)

            ' The typed columns make DataTable reject values that cannot be stored as DateTime or
            ' Int64, so GetDataRow converts them first.
            col = New DataColumn("ModifiedDate", System.Type.GetType("System.DateTime"))
            retval.Columns.Add(col)

            col = New DataColumn("FileSize", System.Type.GetType("System.Int64"))
            retval.Columns.Add(col)

            If (dirHandle IsNot Nothing) Then
                Dim remoteDir As Chilkat.SFtpDir = _connection.ReadDir(dirHandle)
                If (remoteDir Is Nothing) Then
                    _connection.CloseHandle(dirHandle)
                    Throw New SftpActionFailedException("Could not get the files for " & _currentDirectory & " - " & _connection.LastErrorText)
                End If

                For i As Integer = 0 To remoteDir.NumFilesAndDirs - 1
                    Dim file As Chilkat.SFtpFile = remoteDir.GetFileObject(i)
                    If (Not file.IsDirectory) Then
                        ' A null or empty filter keeps every file; otherwise the name must match
                        ' the Like pattern, for example "*.csv".
                        If String.IsNullOrEmpty(filter) Then
                            retval.Rows.Add(GetDataRow(retval, file))
                        ElseIf file.Filename Like filter Then
                            retval.Rows.Add(GetDataRow(retval, file))
                        End If
                    End If
                Next
                _connection.CloseHandle(dirHandle)
            Else
                'return no results, nothing/directory doesn't exist on server
            End If

            Return retval
        End Function
        ''' <summary>
        ''' Converts Chilkat's string forms of the timestamp and size with the invariant culture; a
        ''' string that does not parse makes Convert throw, and that exception leaves the listing
        ''' call.
        ''' </summary>
        Private Shared Function GetDataRow(table As DataTable, file As Chilkat.SFtpFile) As DataRow
            Dim dataRow As DataRow = table.NewRow
            dataRow.Item("FileName") = file.Filename
            dataRow.Item("ModifiedDate") = Convert.ToDateTime(file.LastModifiedTimeStr, CultureInfo.InvariantCulture)
            dataRow.Item("FileSize") = Convert.ToInt64(file.SizeStr, CultureInfo.InvariantCulture)
            Return dataRow
        End Function
        ''' <summary>
        ''' Any failure to open the file read-only counts as absent, so a file the account cannot
        ''' read is reported as missing. The handle is closed straight away.
        ''' </summary>
        Public Function DoesRemoteFileExist(remoteFile As String) As Boolean Implements ISftpConnection.DoesRemoteFileExist
            Reconnect()

            Dim fileHandle As String = _connection.OpenFile(_currentDirectory & remoteFile, "readOnly", "openExisting")
            If (Not fileHandle Is Nothing) Then
                _connection.CloseHandle(fileHandle)
            End If

            Return (fileHandle IsNot Nothing)
        End Function
        ''' <summary>
        ''' Same open-and-close probe as DoesRemoteFileExist, but with OpenDir; any open failure
        ''' gives False.
        ''' </summary>
        Public Function DoesRemoteDirectoryExist(remoteDirectory As String) As Boolean Implements ISftpConnection.DoesRemoteDirectoryExist
            Reconnect()

            Dim dirHandle As String = _connection.OpenDir(_currentDirectory & remoteDirectory)
            If (Not dirHandle Is Nothing) Then
                _connection.CloseHandle(dirHandle)
            End If

            Return (dirHandle IsNot Nothing)
        End Function
        ''' <summary>
        ''' Lists the working directory. The filter is only applied to files, and directories are
        ''' always included. For example, with "*.txt", the entries "a.txt", "b.csv" and the folder
        ''' "sub" give "a.txt" and "sub". A null filter is treated as empty, which keeps everything.
        ''' </summary>
        Public Function GetDirectoryListing(Optional filter As String = "") As IList(Of FTPFile) Implements ISftpConnection.GetDirectoryListing
            Reconnect()
            If (filter Is Nothing) Then filter = ""

            Dim dirHandle As String = _connection.OpenDir(_currentDirectory)
            Dim retval As New List(Of FTPFile)
            If (dirHandle IsNot Nothing) Then

                Dim remoteDir As Chilkat.SFtpDir = _connection.ReadDir(dirHandle)
                If (remoteDir Is Nothing) Then
                    _connection.CloseHandle(dirHandle)
                    Throw New SftpActionFailedException("Could not get the directory listing for " & _currentDirectory & " - " & _connection.LastErrorText)
                End If
                For i As Integer = 0 To remoteDir.NumFilesAndDirs - 1
                    Dim file As Chilkat.SFtpFile = remoteDir.GetFileObject(i)

                    If (Not file.IsDirectory AndAlso filter.Length > 0) Then
                        If file.Filename Like filter Then
                            retval.Add(New FTPFile(file.Filename, file.IsDirectory, file.IsSymLink, file.Size64))
                        End If
                    Else
                        retval.Add(New FTPFile(file.Filename, file.IsDirectory, file.IsSymLink, file.Size64))

                    End If
                Next
                _connection.CloseHandle(dirHandle)
            Else
                ' A directory that cannot be opened raises DirectoryNotFoundException, which also
                ' reaches callers of GetRemoteFiles and DeleteDirectoryFiles.
                Throw New System.IO.DirectoryNotFoundException("Could not find the directory " & _currentDirectory & ". Error was " & _connection.LastErrorText)
            End If

            Return retval

        End Function
        ''' <summary>
        ''' Lists remoteDirectory exactly as passed, without the working-directory prefix, with the
        ''' same filtering as GetDirectoryListing. A directory that cannot be opened gives an empty
        ''' list instead of an exception.
        ''' </summary>
        Public Function GetRemoteDirectoryListing(remoteDirectory As String, Optional filter As String = "") As IList(Of FTPFile) Implements ISftpConnection.GetRemoteDirectoryListing
            Reconnect()
            If (filter Is Nothing) Then filter = ""
            Dim dirHandle As String = _connection.OpenDir(remoteDirectory)
            Dim retval As New List(Of FTPFile)
            If (dirHandle IsNot Nothing) Then

                Dim remoteDir As Chilkat.SFtpDir = _connection.ReadDir(dirHandle)
                If (remoteDir Is Nothing) Then
                    _connection.CloseHandle(dirHandle)
                    Throw New SftpActionFailedException("Could not get the directory listing for " & _currentDirectory & " - " & _connection.LastErrorText)
                End If
                For i As Integer = 0 To remoteDir.NumFilesAndDirs - 1
                    Dim file As Chilkat.SFtpFile = remoteDir.GetFileObject(i)
                    If (Not file.IsDirectory AndAlso filter.Length > 0) Then
                        If file.Filename Like filter Then
                            retval.Add(New FTPFile(file.Filename, file.IsDirectory, file.IsSymLink, file.Size64))
                        End If
                    Else
                        retval.Add(New FTPFile(file.Filename, file.IsDirectory, file.IsSymLink, file.Size64))
                    End If
                Next
                _connection.CloseHandle(dirHandle)
            End If

            Return retval
        End Function
        ''' <summary>
        ''' Makes sure the log file exists, ignoring any error while creating it, then turns on
        ''' Chilkat's session log and verbose debug logging to that path; this applies from the next
        ''' Chilkat call onward.
        ''' </summary>
        Public Sub SetLogLocation(locationPath As String) Implements ISftpConnection.SetLogLocation
            If (_connection IsNot Nothing) Then
                If Not IO.File.Exists(locationPath) Then
                    Try
                        IO.File.CreateText(locationPath).Close()
                    Catch ex As Exception

                    End Try

                End If
                _connection.KeepSessionLog = True
                _connection.DebugLogFilePath = locationPath
                _connection.VerboseLogging = True

            End If
        End Sub

        Public Property DirectoryUponConnection As String Implements ISftpConnection.DirectoryUponConnection
        ''' <summary>
        ''' Exposed in seconds and stored by Chilkat in milliseconds. Setting 30 stores 30000.
        ''' Reading uses Convert.ToInt32 on the double quotient, so 2500 ms reads as 2 and 3500 ms
        ''' as 4, because halves round to even. Zero or negative reads as 0.
        ''' </summary>
        Public Property Timeout As Integer Implements ISftpConnection.Timeout
            Get
                Dim to1 As Integer
                If (_connection.ConnectTimeoutMs > 0) Then
                    to1 = Convert.ToInt32(_connection.ConnectTimeoutMs / 1000)
                Else
                    to1 = 0
                End If
                Return to1
            End Get
            Set(value As Integer)
                _connection.ConnectTimeoutMs = value * 1000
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
        Public Property ProxyType() As ProxyType Implements ISftpConnection.ProxyType
        Public Property ProxyUsername As String Implements ISftpConnection.ProxyUsername
        Public Property ProxyHost As String Implements ISftpConnection.ProxyHost
        Public Property UseProxy As Boolean Implements ISftpConnection.UseProxy
        Public Property ReuseConnection As Boolean Implements ISftpConnection.ReuseConnection
        Public Property DefaultDirectory As String Implements ISftpConnection.DefaultDirectory
        Public Property ConnectionType As ConnectionType Implements ISftpConnection.ConnectionType
        Public Property TransferBufferSize As Integer Implements ISftpConnection.TransferBufferSize
        Public Property UseBinaryTransfer As Boolean Implements ISftpConnection.UseBinaryTransfer
        Public Property UsePassiveMode As Boolean Implements ISftpConnection.UsePassiveMode
        Public Property IgnoreServerIP As Boolean Implements ISftpConnection.IgnoreServerIP
        ''' <summary>
        ''' Reports the live state of the Chilkat session, and it is false before the first Connect
        ''' or after a drop; Reconnect and Disconnect depend on it.
        ''' </summary>
        Public ReadOnly Property IsConnected As Boolean Implements ISftpConnection.IsConnected
            Get
                Return (Not _connection Is Nothing AndAlso _connection.IsConnected)
            End Get
        End Property
        Public Property SSLVersion As SFTPSSLVersion Implements ISftpConnection.SSLVersion
        Public Property MaxSSLVersion As SFTPSSLVersion Implements ISftpConnection.MaxSSLVersion

        ''' <summary>
        ''' Returns the client-side prefix, either empty or ending in "/", not a path confirmed by
        ''' the server.
        ''' </summary>
        Public ReadOnly Property WorkingDirectory As String Implements ISftpConnection.WorkingDirectory
            Get
                Return _currentDirectory
            End Get
        End Property

    End Class
End Namespace
