' Implements an SSIS control-flow task that performs one SFTP action per run: uploading or
' downloading a file or a directory tree, creating or deleting remote directories and files,
' renaming a file, checking whether a file exists, or listing files into a variable. Settings are
' public properties that are loaded and saved through PropertyPersister. Validate checks that each
' action has the fields it needs, and that a local file connection's usage type matches file or
' folder mode. Execute acquires the SFTP connection, connects, dispatches on TaskAction through
' ExecuteTask, and disconnects in a Finally block. Connections, the variable dispenser and the
' event sink are kept in fields because the path helpers read them instead of taking parameters.
Imports ZENMEFEN.TaskFactory.SFTP
Imports ZENMEFEN.TaskFactory.Licensing
Imports System.IO
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.InteropServices
Imports ZENMEFEN.ExpressionEngine


Namespace SFTPTask
    <DtsTaskAttribute(
    TaskContact:="Secure FTP Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example",
    TaskType:="DTS100",
    DisplayName:="TF Secure FTP Task",
    UITypeName:="ZENMEFEN.TaskFactory.SFTPTask.UI.SFTPTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
    Description:="SFTP Client for SSIS",
    IconResource:="ZENMEFEN.TaskFactory.SecureFTP.ico")>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <Guid("7373C9D7-92D4-4dfb-9AAE-E1079311D266")>
    Public Class SFTPTask
        Inherits Microsoft.SqlServer.Dts.Runtime.Task
        Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist

#Region "Properites"

        ''' <summary>
        ''' Set in both Validate and Execute. GetRemotePath, GetLocalFilePath and the
        ''' result-variable writes read variables through this field, so it must be assigned before
        ''' any of them runs.
        ''' </summary>
        Private _variableDispenser As VariableDispenser

        ''' <summary>
        ''' Read by both directory transfers. When False, only the files directly in the top
        ''' directory are transferred and no subdirectory is visited.
        ''' </summary>
        <TaskProperty>
        Public Property IncludeSubdirectories As Boolean = True

        ''' <summary>
        ''' Selects the single action ExecuteTask dispatches to. NotSet is rejected by Validate and
        ''' does nothing in ExecuteTask.
        ''' </summary>
        <TaskProperty>
        Public Property TaskAction As Enums.TaskActionEnum

        ''' <summary>
        ''' Decides how Execute reports a caught exception: as an error with a Failure result when
        ''' True, or as an information message with a Success result when False.
        ''' </summary>
        <TaskProperty>
        Public Property StopPackageOnFailure As Boolean

        ''' <summary>
        ''' When True, the local path is read from the variable named by LocalFileVariableName. When
        ''' False, it comes from the connection manager named by LocalConnectionManagerName, and
        ''' that manager's usage type is checked.
        ''' </summary>
        <TaskProperty>
        Public Property LocalPathStoredInVariable As Boolean

        ''' <summary>
        ''' When not empty, Execute passes this path to the SFTP connection's SetLogLocation before
        ''' connecting.
        ''' </summary>
        <TaskProperty>
        Public Property LogFileLocation As String = String.Empty

        ''' <summary>
        ''' For an upload it replaces the remote file name derived from the local or remote path.
        ''' For Rename_file it is the target name, which Validate requires.
        ''' </summary>
        <TaskProperty>
        Public Property NewFileName As String = String.Empty

#Region " Local Properties"

        ''' <summary>
        ''' Holds the name of a package variable, not a path. The variable's value, converted with
        ''' ToString, becomes the local path.
        ''' </summary>
        <TaskProperty>
        Public Property LocalFileVariableName As String

        ''' <summary>
        ''' Remote-side filter used for listing, downloading a directory and deleting directory
        ''' files. Each of those methods turns Nothing into a usable value by assigning this
        ''' property before use.
        ''' </summary>
        <TaskProperty>
        Public Property FileFilter As String = String.Empty

        ''' <summary>
        ''' Pattern passed to Directory.GetFiles when a local directory is uploaded. GetFileFilter
        ''' falls back to "*.*" when it is empty.
        ''' </summary>
        <TaskProperty>
        Public Property LocalFileFilter As String = String.Empty

        ''' <summary>
        ''' Names the variable that receives the existence flag or the file list. Validate trims it,
        ''' so it is expected to be non-null.
        ''' </summary>
        <TaskProperty>
        Public Property ResultVariable As String = String.Empty
        ''' <summary>
        ''' Must name a connection whose CreationName is FILE or FLATFILE for
        ''' GetLocalConnectionManagerPath to return a path.
        ''' </summary>
        <TaskProperty>
        Public Property LocalConnectionManagerName As String
        ''' <summary>
        ''' Passed as the overwrite flag on every download, both single-file and per-file inside
        ''' directory downloads.
        ''' </summary>
        <TaskProperty>
        Public Property OverwriteLocalFile As Boolean
#End Region

#Region "SFTP Properties"
        ''' <summary>
        ''' Upload only: when True, the text after the last "/" of the remote path is taken as the
        ''' target file name rather than as part of the directory.
        ''' </summary>
        <TaskProperty>
        Public Property RemotePathContainsFileName As Boolean
        ''' <summary>
        ''' Looked up in the Connections collection by Execute. Its AcquireConnection result is cast
        ''' to the SFTP connection type.
        ''' </summary>
        <TaskProperty>
        Public Property RemoteFTPConnectionName As String
        ''' <summary>
        ''' When True, RemoteDirectoryOrFile holds a variable name and GetRemotePath returns that
        ''' variable's value as text.
        ''' </summary>
        <TaskProperty>
        Public Property RemotePathStoredInVariable As Boolean
        ''' <summary>
        ''' Either a literal remote path or a variable name, depending on
        ''' RemotePathStoredInVariable. An empty result makes most actions skip the directory change
        ''' or the operation.
        ''' </summary>
        <TaskProperty>
        Public Property RemoteDirectoryOrFile As String
        ''' <summary>
        ''' Passed as the overwrite flag on every upload, whether a single file or each file of a
        ''' directory.
        ''' </summary>
        <TaskProperty>
        Public Property OverwriteRemoteFile As Boolean

        ''' <summary>
        ''' Gates both the relayed debug messages and the use of ex.ToString(), with its stack
        ''' trace, instead of ex.Message in failure reports.
        ''' </summary>
        <TaskProperty>
        Public Property ShowDebugInfo As Boolean = False

        <TaskProperty>
        Public Property SSHMaxPacketSize As Integer = 0
#End Region

#End Region

#Region "Save Load"
        ''' <summary>
        ''' Property values are restored by PropertyPersister from the task's XML node; this class
        ''' adds no logic of its own.
        ''' </summary>
        Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, infoEvents)
        End Sub

        ''' <summary>
        ''' Serialization is delegated to PropertyPersister, which builds the element from this
        ''' instance into the package document.
        ''' </summary>
        Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            Dim objectNode As System.Xml.XmlElement = PropertyPersister.SaveToXML(Me, doc)
        End Sub

#End Region

#Region "IDTSTask implementation"


#Region "Validate"
        ''' <summary>
        ''' Checks run in a fixed order and the first failure fires an error and returns Failure at
        ''' once. The package base validation runs only when every check passes.
        ''' </summary>
        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult

            CheckLicense("IsSecureFTPTaskEnabled")

            ' Stored because GetFilePathType, called below for the transfer actions, reads the
            ' connection from this field.
            _connections = connections 'Used to get the connection managers
            _variableDispenser = variableDispenser

            ' Required for every action, since Execute always acquires this connection.
            If (RemoteFTPConnectionName Is Nothing OrElse RemoteFTPConnectionName.Length = 0) Then
                componentEvents.FireError(0, "Validate", "Please select a remote connection manager", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            If TaskAction = Enums.TaskActionEnum.NotSet Then
                componentEvents.FireError(0, "Validate", "Please select what the task action.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            ' Whitespace-only paths count as missing here, through IsNullOrWhiteSpace.
            If (TaskAction = Enums.TaskActionEnum.Create_directory_on_server) Then
                If (String.IsNullOrWhiteSpace(RemoteDirectoryOrFile)) Then
                    componentEvents.FireError(0, "Validate", "Please enter the remote directory that will be created on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            If (TaskAction = Enums.TaskActionEnum.Delete_directory_on_server OrElse TaskAction = Enums.TaskActionEnum.Delete_file_on_server) Then
                If (String.IsNullOrWhiteSpace(RemoteDirectoryOrFile)) Then
                    componentEvents.FireError(0, "Validate", "Please enter the remote directory / file that will be deleted on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            ' Existence checks need both a path to test and a variable to receive the Boolean
            ' result.
            If (TaskAction = Enums.TaskActionEnum.Check_if_file_exists_on_server) Then
                If (String.IsNullOrWhiteSpace(RemoteDirectoryOrFile)) Then
                    componentEvents.FireError(0, "Validate", "Please enter the remote directory / file that will be deleted on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If

                If (ResultVariable.Trim().Length = 0) Then
                    componentEvents.FireError(0, "Validate", "Please enter the results variable that will contain the result of the file check.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            ' Renaming needs the source path and a non-empty NewFileName. Whitespace is accepted
            ' for NewFileName because only IsNullOrEmpty is tested.
            If (TaskAction = Enums.TaskActionEnum.Rename_file) Then
                If String.IsNullOrWhiteSpace(RemoteDirectoryOrFile) Then
                    If (String.IsNullOrWhiteSpace(RemoteDirectoryOrFile)) Then
                        componentEvents.FireError(0, "Validate", "Please enter the remote file that will be renamed on the server.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If

                End If

                If String.IsNullOrEmpty(NewFileName) Then
                    componentEvents.FireError(0, "Validate", "Please enter the new name of the file to be renamed on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            ' In connection-manager mode the manager's usage type must match the action. For
            ' example, a manager of usage FileExists passes for Upload_file_to_server but fails
            ' for Upload_directory_to_server.
            If Not LocalPathStoredInVariable Then
                If (TaskAction = Enums.TaskActionEnum.Download_directory_from_server OrElse
                    TaskAction = Enums.TaskActionEnum.Upload_directory_to_server OrElse
                    TaskAction = Enums.TaskActionEnum.Download_file_from_server OrElse
                    TaskAction = Enums.TaskActionEnum.Upload_file_to_server) Then

                    If (LocalConnectionManagerName Is Nothing OrElse LocalConnectionManagerName.Trim().Length = 0) Then
                        componentEvents.FireError(0, "Validate", "Please select the local connection manager.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If

                ' Directory transfers accept only the folder usage types, CreateFolder or
                ' FolderExists.
                If (TaskAction = Enums.TaskActionEnum.Download_directory_from_server OrElse
                    TaskAction = Enums.TaskActionEnum.Upload_directory_to_server) Then
                    Dim connectionUsage As DTSFileConnectionUsageType
                    connectionUsage = GetFilePathType(LocalConnectionManagerName)

                    If (connectionUsage = DTSFileConnectionUsageType.CreateFolder OrElse connectionUsage = DTSFileConnectionUsageType.FolderExists) Then

                    Else
                        componentEvents.FireError(0, "Validate", "The local connection manager must have a usage type of CreateFolder or FolderExists to upload or download a directory.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If

                ' Single-file transfers accept only the file usage types, FileExists or
                ' CreateFile.
                If (TaskAction = Enums.TaskActionEnum.Download_file_from_server OrElse
                   TaskAction = Enums.TaskActionEnum.Upload_file_to_server) Then
                    Dim connectionUsage As DTSFileConnectionUsageType
                    connectionUsage = GetFilePathType(LocalConnectionManagerName)


                    If (connectionUsage = DTSFileConnectionUsageType.FileExists OrElse connectionUsage = DTSFileConnectionUsageType.CreateFile) Then

                    Else
                        componentEvents.FireError(0, "Validate", "The local connection manager must have a usage type of CreateFile or FileExists to upload or download a file.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            Else
                ' In variable mode the variable's contents cannot be checked at design time, so
                ' only the presence of a variable name is required.
                If (TaskAction = Enums.TaskActionEnum.Download_directory_from_server OrElse
                    TaskAction = Enums.TaskActionEnum.Upload_directory_to_server OrElse
                    TaskAction = Enums.TaskActionEnum.Download_file_from_server OrElse
                    TaskAction = Enums.TaskActionEnum.Upload_file_to_server) Then

                    If (LocalFileVariableName.Trim().Length = 0) Then
                        componentEvents.FireError(0, "Validate", "Please select the variable for the local file / directory.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If

                End If
            End If

            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)

        End Function
#End Region

#Region "Execute"
        ''' <summary>
        ''' Runs in this order: acquire and cast the connection, attach the debug handler, set the
        ''' log file, connect, run the action, then disconnect. Any exception, including one from a
        ''' missing connection name, ends in the Catch below.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
            Try
                _variableDispenser = variableDispenser
                _connections = connections
                _componentEvents = componentEvents

                Dim sftpConnectionManager As SFTPConnectionManager.SFTPConnection
                ' AcquireConnection receives Nothing for the transaction; a Nothing result is
                ' reported as an error before any cast is tried.
                Dim connectionObject As Object = connections(RemoteFTPConnectionName).AcquireConnection(Nothing)
                If (connectionObject Is Nothing) Then
                    componentEvents.FireError(-1073548526, "Execute", "Could not get sftp connection", "", 0)
                    Return DTSExecResult.Failure
                End If

                componentEvents.FireInformation(0, "Execute", "Executing task action", "", 0, False)

                ' The cast fails with an exception if the connection manager returns another type,
                ' and that exception is reported by the Catch.
                sftpConnectionManager = CType(connectionObject, SFTPConnectionManager.SFTPConnection)

                ' FireDebugInfo reads _componentEvents, which was assigned above, so debug events
                ' raised during connect or transfer can be relayed.
                AddHandler sftpConnectionManager.FireDebugInfo, AddressOf FireDebugInfo

                ' An empty LogFileLocation leaves the connection's log location unchanged.
                If (Not String.IsNullOrEmpty(LogFileLocation)) Then
                    sftpConnectionManager.SetLogLocation(LogFileLocation)

                End If

                ' Connect is outside the inner Try, so a failed connect skips Disconnect and goes
                ' straight to the outer Catch.
                sftpConnectionManager.Connect()
                Try
                    ExecuteTask(sftpConnectionManager)
                Finally
                    ' Runs whether or not the action throws; the action's exception still
                    ' propagates to the outer Catch afterwards.
                    sftpConnectionManager.Disconnect()
                End Try

                Return DTSExecResult.Success

            Catch ex As Exception
                ' The message detail depends on ShowDebugInfo: the full exception text including
                ' stack trace, or only the message.
                Dim message As String
                If (ShowDebugInfo) Then
                    message = ex.ToString()
                Else
                    message = ex.Message
                End If

                ' With StopPackageOnFailure False, the failure is logged as information and
                ' Success is returned, so the package continues.
                If StopPackageOnFailure Then
                    componentEvents.FireError(0, "ExecuteTask Failed", message, "", 0)

                    Return DTSExecResult.Failure
                Else
                    componentEvents.FireInformation(0, "ExecuteTask Failed with Stop Component On Failure Set To False. Error was: ", message, "", 0, False)
                    Return DTSExecResult.Success
                End If
            End Try
        End Function

        ''' <summary>
        ''' Handler for the connection's FireDebugInfo event. Messages are dropped unless
        ''' ShowDebugInfo is set.
        ''' </summary>
        Private Sub FireDebugInfo(message As String)
            If (ShowDebugInfo) Then
                _componentEvents.FireInformation(0, "SFTPTask - DebugInfo", message, "", 0, False)
            End If
        End Sub
#End Region

#Region "Properties"

        ''' <summary>
        ''' Resolves the remote path or file. In variable mode the variable's value is converted
        ''' with ToString, so a non-string variable yields its text form.
        ''' </summary>
        Private Function GetRemotePath() As String
            If (RemotePathStoredInVariable) Then
                Return SharedMethods.GetVariable(_variableDispenser, RemoteDirectoryOrFile).ToString()
            Else
                Return RemoteDirectoryOrFile
            End If
        End Function

#End Region

#Region "SFTP"

#Region "ExecuteUploadFile"
        ''' <summary>
        ''' Works out a remote directory and file name, changes into that directory, and uploads by
        ''' name only. The upload target is therefore relative to the directory set here.
        ''' </summary>
        Private Sub ExecuteUploadFile(ftpClient As SFTPConnectionManager.SFTPConnection)
            Dim localPath As String = GetLocalFilePath

            If String.IsNullOrEmpty(localPath) Then
                Throw New SftpActionFailedException(
                    "Could not get the value for the local file connection / variable")
            End If

            ' Default remote name is the local file's name; for example, C:\out\data.csv gives
            ' data.csv.
            Dim remoteFileName As String = Path.GetFileName(localPath)

            ' Repeats the Validate usage check at run time, since the connection could have
            ' changed between validation and execution.
            If Not LocalPathStoredInVariable Then
                Dim connectionUsage = GetFilePathType(LocalConnectionManagerName)
                If (connectionUsage <> DTSFileConnectionUsageType.CreateFile AndAlso
                    connectionUsage <> DTSFileConnectionUsageType.FileExists) Then
                    Throw New SftpActionFailedException(
                        "Could not upload a single file because the local connection manager is pointing to a folder.")
                End If
            End If


            'Upload the file
            Dim remoteFileLocation As String = GetRemotePath()

            ' An empty remote path skips both the file-name split and the directory change, so the
            ' file lands in the session's current directory.
            If remoteFileLocation.Length > 0 Then

                'Get the last part of the remote path and use this for the filename
                If RemotePathContainsFileName Then
                    ' Example: /in/data.csv splits at index 3 into directory /in and name
                    ' data.csv. A bare data.csv becomes the name with no directory change.
                    ' /data.csv splits at index 0, leaving an empty directory, so no change is
                    ' made.
                    If remoteFileLocation.Contains("/") Then
                        Dim fileNameLocation As Integer = remoteFileLocation.LastIndexOf("/", StringComparison.Ordinal)
                        remoteFileName = remoteFileLocation.Substring(
                                fileNameLocation + 1)
                        remoteFileLocation = remoteFileLocation.Substring(0, fileNameLocation)
                    Else
                        remoteFileName = remoteFileLocation
                        remoteFileLocation = String.Empty
                    End If

                End If

                If remoteFileLocation.Length > 0 Then
                    ftpClient.ChangeRemoteDirectory(remoteFileLocation)
                End If
            End If

            ' NewFileName wins over both the local name and a name taken from the remote path.
            If (Not String.IsNullOrEmpty(NewFileName)) Then
                remoteFileName = NewFileName
            End If

            _componentEvents.FireInformation(0, "ExecuteTask", "Sending file " + localPath, "",
                                             0, False)

            ' UploadFile receives only the file name, which is resolved against the directory
            ' changed to above.
            ftpClient.UploadFile(localPath, remoteFileName, OverwriteRemoteFile)

        End Sub
#End Region

#Region "ExecuteUploadDirectory"
        ''' <summary>
        ''' Changes into the remote path, then uploads the local folder's contents into it, starting
        ''' with empty relative paths for both the log name and the upload prefix.
        ''' </summary>
        Private Sub ExecuteUploadDirectory(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim localPath As String = GetLocalFilePath

            If String.IsNullOrEmpty(localPath) Then
                Throw New SftpActionFailedException(
                    "Could not get the value for the local file connection / variable")
            End If


            ' Folder usage is required here because the local path is walked with Directory APIs.
            If Not LocalPathStoredInVariable Then
                Dim connectionUsage = GetFilePathType(LocalConnectionManagerName)
                If (connectionUsage <> DTSFileConnectionUsageType.CreateFolder AndAlso
                    connectionUsage <> DTSFileConnectionUsageType.FolderExists) Then
                    Throw New SftpActionFailedException(
                        "Could not upload a directory file because the local connection manager is pointing to a single file.")
                End If
            End If

            ' An empty remote path uploads into the session's current directory.
            Dim remoteFileLocation As String = GetRemotePath()

            If remoteFileLocation.Length > 0 Then
                sFTPClient.ChangeRemoteDirectory(remoteFileLocation)
            End If


            ' The local folder itself is not created remotely. Its files and subfolders are placed
            ' directly under the current remote directory.
            UploadDirectoryToFTP(sFTPClient, localPath, String.Empty, String.Empty)

        End Sub
#End Region

#Region "ExecuteCreateDirectory"
        ''' <summary>
        ''' Creates the remote directory only when the resolved path is non-empty; otherwise it does
        ''' nothing.
        ''' </summary>
        Private Sub ExecuteCreateDirectory(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim remoteDirectory As String = GetRemotePath()
            If remoteDirectory.Length > 0 Then

                _componentEvents.FireInformation(0, "ExecuteCreateDirectory",
                                             "Create directory " + remoteDirectory, "", 0, False)
                sFTPClient.CreateRemoteDirectory(remoteDirectory)
            End If
        End Sub
#End Region

#Region "ExecuteDeleteFileOnServer"
        ''' <summary>
        ''' Deletes the resolved remote file and skips silently when the path resolves to empty.
        ''' </summary>
        Private Sub ExecuteDeleteFileOnServer(sFTPClient As SFTPConnectionManager.SFTPConnection)

            Dim remoteFileName As String = GetRemotePath()
            If remoteFileName.Length > 0 Then

                _componentEvents.FireInformation(0, "ExecuteDeleteFileOnServer",
                                            "Deleting file " + remoteFileName, "", 0, False)

                sFTPClient.DeleteRemoteFile(remoteFileName)
            End If
        End Sub
#End Region

#Region "ExecuteDownloadFile"
        ''' <summary>
        ''' Downloads one remote file to the local path. The remote path is passed whole, without a
        ''' directory change.
        ''' </summary>
        Private Sub ExecuteDownloadFile(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim localFilePath As String = GetLocalFilePath

            If String.IsNullOrEmpty(localFilePath) Then
                Throw New SftpActionFailedException(
                    "Could not get the value for the local file connection / variable")
            End If


            If Not LocalPathStoredInVariable Then
                Dim connectionUsage = GetFilePathType(LocalConnectionManagerName)
                If (connectionUsage <> DTSFileConnectionUsageType.CreateFile AndAlso
                    connectionUsage <> DTSFileConnectionUsageType.FileExists) Then
                    Throw New SftpActionFailedException(
                        "Could not upload a single file because the local connection manager is pointing to a folder.")
                End If
            End If

            ' Unlike the upload, no empty check is made, and the path is handed straight to
            ' DownloadFile.
            Dim remoteFilePath As String = GetRemotePath()

            _componentEvents.FireInformation(0, "ExecuteDownload",
                                             "Downloading file " + remoteFilePath, "", 0, False)

            sFTPClient.DownloadFile(localFilePath, remoteFilePath, OverwriteLocalFile)
        End Sub
#End Region

#Region "ExecuteDownloadDirectory"
        ''' <summary>
        ''' Checks that the local target is a folder, then starts the recursive download at the root
        ''' with the remote path from the properties.
        ''' </summary>
        Private Sub ExecuteDownloadDirectory(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim localFilePath As String = GetLocalFilePath()

            If String.IsNullOrEmpty(localFilePath) Then
                Throw New SftpActionFailedException(
                    "Could not get the value for the local file connection / variable")
            End If

            If Not LocalPathStoredInVariable Then
                Dim connectionUsage = GetFilePathType(LocalConnectionManagerName)
                If (connectionUsage <> DTSFileConnectionUsageType.CreateFolder AndAlso
                    connectionUsage <> DTSFileConnectionUsageType.FolderExists) Then
                    Throw New SftpActionFailedException(
                        "Could not download a directory file because the local connection manager is pointing to a single file.")
                End If
            End If

            ' Replaces Nothing with an empty string, so the listing calls below always receive a
            ' string.
            If (String.IsNullOrEmpty(FileFilter)) Then
                FileFilter = String.Empty 'Force Empty String
            End If

            ' isRoot True makes DownloadDirectoryFromFTP use the normalized remote path as-is,
            ' without appending a local folder name.
            DownloadDirectoryFromFTP(sFTPClient, localFilePath, String.Empty, True, FileFilter)
        End Sub
#End Region

#Region "Execute Task"
        ''' <summary>
        ''' Maps each TaskActionEnum value to its handler. Handlers signal failure only by throwing,
        ''' and Execute reports those exceptions.
        ''' </summary>
        Private Sub ExecuteTask(ftpClient As SFTPConnectionManager.SFTPConnection)
            Select Case TaskAction
                ' NotSet does nothing here; Validate already rejects it.
                Case Enums.TaskActionEnum.NotSet
                Case Enums.TaskActionEnum.Upload_file_to_server
                    ExecuteUploadFile(ftpClient)
                Case Enums.TaskActionEnum.Upload_directory_to_server
                    ExecuteUploadDirectory(ftpClient)
                Case Enums.TaskActionEnum.Create_directory_on_server
                    ExecuteCreateDirectory(ftpClient)
                Case Enums.TaskActionEnum.Delete_file_on_server
                    ExecuteDeleteFileOnServer(ftpClient)
                Case Enums.TaskActionEnum.Download_file_from_server
                    ExecuteDownloadFile(ftpClient)
                Case Enums.TaskActionEnum.Download_directory_from_server
                    ExecuteDownloadDirectory(ftpClient)
                Case Enums.TaskActionEnum.Delete_directory_on_server
                    ExecuteDeleteDirectory(ftpClient)
                Case Enums.TaskActionEnum.Check_if_file_exists_on_server
                    ExecuteCheckFileExistsOnServer(ftpClient)
                Case Enums.TaskActionEnum.Get_list_of_files_with_metadata
                    ExecuteGetFilesListWithMetaData(ftpClient)
                Case Enums.TaskActionEnum.Get_list_of_files
                    ExecuteGetFilesList(ftpClient)
                Case Enums.TaskActionEnum.Delete_directory_files_on_server
                    ExecuteDeleteDirectoryFilesOnServer(ftpClient)
                Case Enums.TaskActionEnum.Rename_file
                    ExecuteRenameFile(ftpClient)
            End Select
        End Sub
#End Region

        ''' <summary>
        ''' Passes the resolved source path and NewFileName to the connection's RenameFile
        ''' unchanged.
        ''' </summary>
        Private Sub ExecuteRenameFile(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim remoteFileName As String = GetRemotePath()
            _componentEvents.FireInformation(0, "Execute", "Renaming file '" & remoteFileName & "' to '" & NewFileName, "", 0, False)
            sFTPClient.RenameFile(remoteFileName, NewFileName)

        End Sub

        ''' <summary>
        ''' Writes a Boolean to ResultVariable on both paths, so the variable is always updated,
        ''' even when the check is skipped.
        ''' </summary>
        Private Sub ExecuteCheckFileExistsOnServer(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim remoteFileName As String = GetRemotePath()

            ' An empty path, for example from an empty variable, skips the server call.
            If (remoteFileName.Length > 0) Then

                _componentEvents.FireInformation(0, "ExecuteCheckFileExistsOnServer",
                                                "Checking if file exists on server: " + remoteFileName, "", 0, False)

                Dim fileExists = sFTPClient.DoesRemoteFileExist(remoteFileName)

                SharedMethods.SetVariable(_variableDispenser, ResultVariable, fileExists)


            Else

                ' The result is forced to False when no name is given, rather than leaving the
                ' variable's old value.
                _componentEvents.FireInformation(0, "ExecuteCheckFileExistsOnServer",
                                                "File name to check is empty. If using a variable, validate the variable is not empty. Skipping check", "", 0, False)

                SharedMethods.SetVariable(_variableDispenser, ResultVariable, False)

            End If
        End Sub

        ''' <summary>
        ''' Changes into the remote directory, lists names matching FileFilter, and stores the
        ''' returned array in ResultVariable.
        ''' </summary>
        Private Sub ExecuteGetFilesList(sFTPClient As SFTPConnectionManager.SFTPConnection)
            If (String.IsNullOrEmpty(FileFilter)) Then
                FileFilter = String.Empty
            End If

            Dim remoteDirectory As String = GetRemotePath()

            If remoteDirectory.Length > 0 Then
                sFTPClient.ChangeRemoteDirectory(remoteDirectory)
            End If

            _componentEvents.FireInformation(0, "ExecuteGetFilesList",
                                             "Get files list server with filter: " + FileFilter +
                                             " in remote directory " + remoteDirectory, "", 0, False)

            ' An empty filter is passed through as an empty string; how it matches is up to
            ' GetRemoteFiles.
            Dim arrayResults = sFTPClient.GetRemoteFiles(FileFilter)

            If arrayResults Is Nothing Then
                _componentEvents.FireInformation(0, "ExecuteGetFilesList", "Files list was empty.", "", 0, False)
            End If

            ' Stored even when Nothing, so the variable is cleared in that case.
            SharedMethods.SetVariable(_variableDispenser, ResultVariable, arrayResults)

        End Sub

        ''' <summary>
        ''' Same flow as ExecuteGetFilesList, but stores a DataTable of file metadata in the result
        ''' variable.
        ''' </summary>
        Private Sub ExecuteGetFilesListWithMetaData(sFTPClient As SFTPConnectionManager.SFTPConnection)
            If (String.IsNullOrEmpty(FileFilter)) Then
                FileFilter = String.Empty
            End If

            Dim remoteDirectory As String = GetRemotePath()

            If remoteDirectory.Length > 0 Then
                sFTPClient.ChangeRemoteDirectory(remoteDirectory)
            End If

            _componentEvents.FireInformation(0, "ExecuteGetFilesListWithMetadata",
                                             "Get files list and metadata with filter: " + FileFilter +
                                             " in remote directory " + remoteDirectory, "", 0, False)

            ' A Nothing result is only logged; it is still written to the result variable below.
            Dim arrayResults As DataTable = sFTPClient.GetRemoteFilesWithMetadata(FileFilter)

            If arrayResults Is Nothing Then
                _componentEvents.FireInformation(0, "ExecuteGetFilesListWithMetadata",
                                                 "Files list was empty.", "", 0, False)
            End If

            SharedMethods.SetVariable(_variableDispenser, ResultVariable, arrayResults)

        End Sub

        ''' <summary>
        ''' Deletes the files matching the filter in the remote directory. Unlike the other remote
        ''' actions, the path is not checked for emptiness here.
        ''' </summary>
        Private Sub ExecuteDeleteDirectoryFilesOnServer(sFTPClient As SFTPConnectionManager.SFTPConnection)
            ' An empty filter becomes "*", which targets every file in the directory; it does not
            ' match nothing.
            If (String.IsNullOrEmpty(FileFilter)) Then
                FileFilter = "*"
            End If

            Dim remoteDirectory As String = GetRemotePath()

            _componentEvents.FireInformation(0, "remoteDirectory", "Deleting directory files from '" + remoteDirectory + "' with file filter '" + FileFilter + "'", "", 0, False)

            sFTPClient.DeleteDirectoryFiles(remoteDirectory, FileFilter)
        End Sub

        ''' <summary>
        ''' Removes the remote directory when the resolved path is non-empty and does nothing
        ''' otherwise.
        ''' </summary>
        Private Sub ExecuteDeleteDirectory(sFTPClient As SFTPConnectionManager.SFTPConnection)
            Dim remoteDirectory As String = GetRemotePath()

            If remoteDirectory.Length > 0 Then

                _componentEvents.FireInformation(0, "ExecuteDeleteDirectory",
                                                "Deleting directory " + remoteDirectory, "", 0, False)

                sFTPClient.DeleteRemoteDirectory(remoteDirectory)
            End If


        End Sub

#Region "DownloadDirectoryFromFTP"
        ''' <summary>
        ''' Download a directory to the current directory using SFTP
        ''' </summary>
        ''' <param name="ftpClient"></param>
        ''' <param name="localPath"></param>
        ''' <param name="remotePath"></param>
        ''' <param name="isRoot"></param>
        Private Sub DownloadDirectoryFromFTP(ftpClient As SFTPConnectionManager.SFTPConnection, localPath As String,
                                             remotePath As String, Optional isRoot As Boolean = False, Optional fileFilter As String = "")
            'Create the local directory if needed
            If Not System.IO.Directory.Exists(localPath) Then
                ' CreateDirectory also creates any missing parent folders of the local path.
                _componentEvents.FireInformation(0, "DownloadDirectoryFromFTP",
                                                 "Creating local directory " + localPath, "", 0, False)
                Dim directoryInfo As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(localPath)
            End If

            ' The remote base path is always recomputed from the properties, so it does not depend
            ' on the remotePath argument.
            Dim remoteFileLocation As String = GetRemotePath()

            ' Non-empty paths get a trailing "/"; for example, in/data becomes in/data/, which
            ' allows file names to be appended to it.
            remoteFileLocation = GetRemotePathNormalized(remoteFileLocation)

            ' For a non-root call, the last segment of localPath is appended. For example,
            ' localPath C:\out\logs with empty remotePath gives logs, and the location in/ becomes
            ' in/logs/.
            If (Not isRoot) Then
                If remotePath.Length > 0 Then
                    remotePath &=
                        "/" & localPath.Substring(localPath.LastIndexOf("\", StringComparison.Ordinal) + 1)
                Else
                    remotePath = localPath.Substring(localPath.LastIndexOf("\", StringComparison.Ordinal) + 1)
                End If

                remoteFileLocation += remotePath & "/"
            End If

            ' A trailing backslash is added so file names can be concatenated directly; for
            ' example, C:\out becomes C:\out\.
            If Microsoft.VisualBasic.Right(localPath, 1) <> "\" Then
                localPath &= "\"
            End If


            _componentEvents.FireInformation(0, "DownloadDirectoryFromFTP",
                                                 "Downloading directory " + remoteFileLocation, "", 0, False)

            ' The working directory must be set before listing, because the listing and
            ' DownloadFilesSubroutine both use names relative to it.
            If remoteFileLocation.Length > 0 Then
                ftpClient.ChangeRemoteDirectory(remoteFileLocation)
            End If


            ' Copies the listing into a List so it can be passed both to the file download and to
            ' the directory walk.
            Dim listFtpFiles As New List(Of SFTP.FTPFile)(ftpClient.GetDirectoryListing(fileFilter))

            ' Downloads the files of the top directory first. Subdirectories are handled only by
            ' the recursive step below.
            DownloadFilesSubroutine(localPath, remoteFileLocation, ftpClient, listFtpFiles)

            'Optional recursion into directories
            If (IncludeSubdirectories) Then
                ' The client's working directory, after the change above, is used as the base for
                ' building subdirectory paths.
                DownloadDirectoryRecursive(localPath, ftpClient.WorkingDirectory, ftpClient, fileFilter, listFtpFiles)
            End If


        End Sub

#Region " Download Helper Functions"
        ''' <summary>
        ''' GetDirectoryNames already walks every level, so this single loop covers all nested
        ''' directories. Each entry maps a remote path ending in "/" to its local folder.
        ''' </summary>
        Private Sub DownloadDirectoryRecursive(localPath As String, remoteFileLocation As String,
                                               ftpClient As SFTPConnectionManager.SFTPConnection,
                                               fileFilter As String, listFtpFiles As List(Of SFTP.FTPFile))
            Dim dictionaryDirectories As Dictionary(Of String, String) =
                    GetDirectoryNames(ftpClient, listFtpFiles, remoteFileLocation, localPath, fileFilter)

            ' Local folders are created before their files are downloaded into them.
            For Each pair As KeyValuePair(Of String, String) In dictionaryDirectories

                If Not System.IO.Directory.Exists(pair.Value) Then
                    _componentEvents.FireInformation(0, "DownloadDirectoryFromFTP",
                                                     "Creating local directory " + pair.Value, "", 0, False)
                    Dim directoryInfo As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(pair.Value)
                End If

                ' Each subdirectory is listed by its full remote path, so the working directory is
                ' not changed here.
                Dim remoteList As New List(Of SFTP.FTPFile)(ftpClient.GetRemoteDirectoryListing(pair.Key, fileFilter))

                For Each ftpFile As SFTP.FTPFile In remoteList
                    If (Not ftpFile.IsDirectory) Then
                        _componentEvents.FireInformation(0, "DownloadDirectoryFromFTP",
                                                         "Downloading file " + pair.Key + ftpFile.FileName + " to " + pair.Value, "", 0, False)
                        ' The remote path is the key plus the file name. For example, key /in/sub/
                        ' and file a.txt give /in/sub/a.txt, saved to the local folder\a.txt.
                        ftpClient.DownloadRemoteFile(Path.Combine(pair.Value, ftpFile.FileName),
                                                     pair.Key + ftpFile.FileName, OverwriteLocalFile)
                    End If
                Next


            Next
        End Sub

        ''' <summary>
        ''' Downloads the non-directory entries by bare file name. This depends on the caller having
        ''' already changed into the remote directory that was listed.
        ''' </summary>
        Private Sub DownloadFilesSubroutine(localPath As String, remoteFileLocation As String, ftpClient As SFTPConnectionManager.SFTPConnection, listFtpFiles As List(Of SFTP.FTPFile))

            For Each ftpFile As SFTP.FTPFile In listFtpFiles
                If (Not ftpFile.IsDirectory) Then
                    _componentEvents.FireInformation(0, "DownloadDirectoryFromFTP",
                                                     "Downloading file " + remoteFileLocation + ftpFile.FileName + " to " + localPath & ftpFile.FileName, "", 0, False)



                    ' The local target is the folder path plus the file name, so localPath must
                    ' end in a backslash; DownloadDirectoryFromFTP guarantees this.
                    ftpClient.DownloadFile(localPath & ftpFile.FileName,
                                           ftpFile.FileName, OverwriteLocalFile)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Used only to append a trailing "/" to a non-empty path. An empty path stays empty, so
        ''' the caller then skips the directory change.
        ''' </summary>
        Private Shared Function GetRemotePathNormalized(remoteFileLocation As String) As String
            If Microsoft.VisualBasic.Left(remoteFileLocation, 1) = "/" Then
                remoteFileLocation = Microsoft.VisualBasic.Mid(remoteFileLocation, 1)
            End If
            ' The length test keeps an empty path from becoming "/", which would change into the
            ' root.
            If (Microsoft.VisualBasic.Right(remoteFileLocation, 1) <> "/") AndAlso remoteFileLocation.Length > 0 Then
                remoteFileLocation &= "/"

            End If

            Return remoteFileLocation
        End Function

        ''' <summary>
        ''' Recursively builds a map from remote directory paths to local folders, listing each
        ''' subdirectory on the server. Keys end in "/", and values are nested under localPath.
        ''' </summary>
        Private Shared Function GetDirectoryNames(ftpClient As SFTPConnectionManager.SFTPConnection,
                                                  listFtpFiles As List(Of SFTP.FTPFile), remoteFileLocation As String,
                                                  localPath As String, filterPath As String) As Dictionary(Of String, String)
            Dim dictionaryDirs As New Dictionary(Of String, String)

            For Each ftpFile As SFTP.FTPFile In listFtpFiles
                If ftpFile.IsDirectory Then

                    ' The . and .. entries are skipped; otherwise the walk would revisit the
                    ' current or parent directory without end.
                    If (ftpFile.FileName <> ".") AndAlso ftpFile.FileName <> ".." Then
                        Dim remoteDirPath As String = remoteFileLocation

                        ' A "/" is added only when missing. For example, /in and /in/ both give
                        ' /in/sub/ for the entry sub.
                        If (Not remoteDirPath.EndsWith("/", StringComparison.Ordinal)) Then
                            remoteDirPath = remoteDirPath + "/"
                        End If

                        remoteDirPath = remoteDirPath + ftpFile.FileName + "/"

                        Dim localDirPath As String = Path.Combine(localPath, ftpFile.FileName)
                        ' Dictionary.Add throws if the same remote path is added twice.
                        dictionaryDirs.Add(remoteDirPath, Path.Combine(localPath, ftpFile.FileName))

                        ' The subdirectory is listed with the same filter and then recursed into.
                        ' Its results are merged so that the map holds every depth.
                        Dim ftpFileSubDirectory As New List(Of SFTP.FTPFile)(ftpClient.GetRemoteDirectoryListing(remoteDirPath, filterPath))

                        Dim dictionarySubDirs As Dictionary(Of String, String) =
                                GetDirectoryNames(ftpClient, ftpFileSubDirectory, remoteDirPath,
                                                  localDirPath, filterPath)

                        ' Merges the child map into this level's map, so the caller receives a
                        ' single flat map.
                        For Each pair As KeyValuePair(Of String, String) In dictionarySubDirs
                            dictionaryDirs.Add(pair.Key, pair.Value)
                        Next
                    End If
                End If
            Next

            Return dictionaryDirs
        End Function
#End Region


#End Region

#Region "UploadDirectoryToFTP"

        ''' <summary>
        ''' Upload a directory to the current directory using SFTP
        ''' </summary>
        ''' <param name="ftpClient"></param>
        ''' <param name="localPath"></param>
        ''' <param name="remotePath"></param>
        ''' <param name="remoteUploadPath"></param>
        Private Sub UploadDirectoryToFTP(ftpClient As SFTPConnectionManager.SFTPConnection, localPath As String,
                                         remotePath As String, remoteUploadPath As String)

            ' DirectoryInfo.Name gives the last folder segment, used only to build the logged
            ' remotePath.
            Dim sourceDir As New DirectoryInfo(localPath)

            ' remotePath tracks a display path such as data/a/b for the log. remoteUploadPath is
            ' the real target prefix relative to the current remote directory.
            If (remotePath.Length > 0) Then
                remotePath &= "/" & sourceDir.Name
            Else
                remotePath = sourceDir.Name
            End If

            _componentEvents.FireInformation(0, "UploadDirectoryToFTP",
                                             "Uploading directory " + remotePath, "", 0, False)

            ' Files go to remoteUploadPath. An empty prefix at the top level places them in the
            ' current remote directory.
            UploadFilesSubroutine(localPath, remoteUploadPath, ftpClient)

            ' Subfolders are processed after the folder's own files, depth first.
            If (IncludeSubdirectories) Then
                UploadDirectoriesRecursive(localPath, remotePath, remoteUploadPath, ftpClient)
            End If
        End Sub

        ''' <summary>
        ''' For each local subfolder, creates its remote counterpart and then uploads into it. For
        ''' example, local a\b under an empty prefix creates a, then a/b.
        ''' </summary>
        Private Sub UploadDirectoriesRecursive(localPath As String, remotePath As String, remoteUploadPath As String,
                                               ftpClient As SFTPConnectionManager.SFTPConnection)
            'Recurse
            Dim dirs As String() = IO.Directory.GetDirectories(localPath)
            For Each dir As String In dirs
                Dim directoryName As String
                ' Takes the segment after the last backslash as the folder name; for example,
                ' C:\data\a gives a.
                directoryName = dir.Substring(dir.LastIndexOf("\", StringComparison.Ordinal) + 1)
                ' The remote directory is created before the recursive call uploads into it.
                If Not String.IsNullOrEmpty(remoteUploadPath) Then
                    ftpClient.CreateRemoteDirectory(remoteUploadPath & "/" & directoryName)
                Else
                    ftpClient.CreateRemoteDirectory(directoryName)
                End If
                ' The extended prefix is passed down, so each deeper level builds on its parent's
                ' remote path.
                If Not String.IsNullOrEmpty(remoteUploadPath) Then
                    UploadDirectoryToFTP(ftpClient, dir, remotePath, remoteUploadPath & "/" & directoryName)
                Else
                    UploadDirectoryToFTP(ftpClient, dir, remotePath, directoryName)
                End If

            Next
        End Sub


        ''' <summary>
        ''' Lists the local files matching the local filter and uploads each one under the given
        ''' remote prefix. Subfolders are not included.
        ''' </summary>
        Private Sub UploadFilesSubroutine(localPath As String, remotePath As String, ftpClient As SFTPConnectionManager.SFTPConnection)
            ' GetFiles is not recursive; subfolders are handled by UploadDirectoriesRecursive.
            Dim files As String() = System.IO.Directory.GetFiles(localPath, GetFileFilter())
            For Each file In files
                _componentEvents.FireInformation(0, "UploadDirectoryToFTP",
                                                 "Sending file " + file, "", 0, False)
                ' Without a prefix only the file name is sent, which targets the current remote
                ' directory; otherwise the target is prefix/name.
                If String.IsNullOrEmpty(remotePath) Then
                    ftpClient.UploadFile(file, System.IO.Path.GetFileName(file), OverwriteRemoteFile)
                Else
                    ftpClient.UploadFile(file, remotePath & "/" & System.IO.Path.GetFileName(file), OverwriteRemoteFile)
                End If
            Next
        End Sub

        ''' <summary>
        ''' An empty LocalFileFilter means every file, through "*.*".
        ''' </summary>
        Private Function GetFileFilter() As String
            If LocalFileFilter.Length > 0 Then
                Return LocalFileFilter
            Else
                Return "*.*"
            End If
        End Function


#End Region

        ''' <summary>
        ''' Gets the path of the local file
        ''' </summary>
        ''' <remarks></remarks>
        Private Function GetLocalFilePath() As String
            ' In variable mode the variable's value is converted with ToString; the
            ' connection-manager type check is skipped.
            If LocalPathStoredInVariable Then
                Return SharedMethods.GetVariable(_variableDispenser, LocalFileVariableName).ToString()
            End If

            ' Returns Nothing when the manager is not a FILE or FLATFILE connection. Callers treat
            ' this as missing and throw.
            Return GetLocalConnectionManagerPath(LocalConnectionManagerName)

        End Function


#Region "Helper Functions"


        ''' <summary>
        ''' Assigned in Validate and Execute. The connection helpers below index into it by name.
        ''' </summary>
        Private _connections As Connections
        ''' <summary>
        ''' Assigned only in Execute, so helpers that fire events through it are meant to run during
        ''' execution.
        ''' </summary>
        Private _componentEvents As IDTSComponentEvents

        ''' <summary>
        ''' Acquires a FILE or FLATFILE connection, which yields its file path, and converts it to a
        ''' string.
        ''' </summary>
        Private Function GetLocalConnectionManagerPath(cm As String) As String
            If ValidateConnectionManagerMaxType(cm) Then
                Dim c As ConnectionManager = _connections(cm)

                ' For these connection types, AcquireConnection returns the configured path, which
                ' ToString turns into the local path.
                Return c.AcquireConnection(Nothing).ToString()
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Reads the manager's FileUsageType property and parses its text into the enum, ignoring
        ''' case.
        ''' </summary>
        Private Function GetFilePathType(cm As String) As DTSFileConnectionUsageType
            Dim c As ConnectionManager = _connections(cm)

            ' Property lookup by name requires the manager to expose FileUsageType, as file
            ' connection managers do.
            Dim myValue As Object = c.Properties("FileUsageType").GetValue(c)
            Return CType(System.Enum.Parse(GetType(DTSFileConnectionUsageType), myValue.ToString(), True),
                              DTSFileConnectionUsageType)
        End Function

        ''' <summary>
        ''' Returns True only for a named connection whose CreationName is exactly FILE or FLATFILE.
        ''' Every other case logs an information message and returns False.
        ''' </summary>
        Private Function ValidateConnectionManagerMaxType(cmName As String) As Boolean
            Dim maxOfTypes As String() = {"FILE", "FLATFILE"}
            If (Not String.IsNullOrEmpty(cmName)) Then
                Dim c = _connections(cmName)
                If (c IsNot Nothing) Then
                    ' CreationName is compared case-sensitively against the allowed type names.
                    If (Array.Exists(maxOfTypes, Function(x) c.CreationName = x)) Then
                        Return True
                    End If
                Else
                    _componentEvents.FireInformation(0, "ValidationConnectionIsFileType",
                                                     "Could not find connection manager " + cmName, "", 0, False)
                End If
                _componentEvents.FireInformation(0, "ValidationConnectionIsFileType",
                                                 "The selected connection manager " + cmName +
                                                 " is not of type " + String.Join(" or ", maxOfTypes), "", 0, False)

            Else
                _componentEvents.FireInformation(0, "ValidationConnectionIsFileType",
                                                 "Local ManagerName is null or empty", "", 0, False)
            End If
            Return False
        End Function

#End Region

#End Region

#End Region

    End Class
End Namespace
