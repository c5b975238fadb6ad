' Runs one configured operation against an SFTP server as an SSIS task: uploading or downloading a
' file or a directory tree, creating, deleting or renaming remote items, checking whether a file
' exists, listing files, or deleting the files in a directory that match a filter. Validate checks
' that the properties needed by the chosen action are set before the package runs. Execute
' acquires the SFTP connection from the named connection manager, connects, and passes control
' through ExecuteTask to exactly one private worker, then disconnects in a Finally block. Workers
' take the remote path and the local path either from literal properties or from package
' variables. A local path from a file connection manager must have a usage type that matches a
' file or a folder. Connections, variables and events are kept in fields so helpers can reach them
' without extra parameters, and any exception becomes an error or an informational message
' depending on StopPackageOnFailure.
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.SFTPConnectionManager
Imports ZENMEFEN.TaskFactory.SFTP

Namespace SFTPTask

    ''' <summary>
    ''' The DtsTask attribute registers the task with SSIS under its display name and names the
    ''' designer UI type by assembly-qualified name, so that string must match the UI assembly for
    ''' the editor to open.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<System.Runtime.InteropServices.Guid("7373C9D7-92D4-4dfb-9AAE-E1079311D266")> _
    <DtsTask(DisplayName:="TF Secure FTP Task", Description:="SFTP Client for SSIS", TaskContact:="Secure FTP Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example", IconResource:="ZENMEFEN.TaskFactory.SecureFTP.ico", UITypeName:="ZENMEFEN.TaskFactory.SFTPTask.UI.SFTPTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", TaskType:="DTS100")> _
    Public Class SFTPTask
        Inherits Task
        Implements IDTSComponentPersist

#Region "SFTP Task Variables"

        ''' <summary>
        ''' Set in both Validate and Execute so GetVariable and SetVariable calls in the workers can
        ''' reach package variables.
        ''' </summary>
        Private _mVariables As VariableDispenser
        ''' <summary>
        ''' Set in Validate as well as Execute because GetUsageType reads it during validation.
        ''' </summary>
        Private _mConnections As Connections
        ''' <summary>
        ''' Only assigned in Execute, so FireDebugInfo and every worker that reports progress depend
        ''' on Execute having run first; Validate reports through its own componentEvents parameter
        ''' instead.
        ''' </summary>
        Private _mEvents As IDTSComponentEvents

        ''' <summary>
        ''' The Unknown value is rejected by Validate, and any value ExecuteTask does not list does
        ''' nothing at run time.
        ''' </summary>
        Private _mTaskAction As Enums.TaskActionEnum
        ''' <summary>
        ''' Decides whether a caught exception makes Execute return Failure with an error, or
        ''' Success with only an informational message.
        ''' </summary>
        Private _mStopPackageOnFailure As Boolean
        ''' <summary>
        ''' When True, the local path is read from the variable named by _mLocalFileVariableName;
        ''' when False, it comes from the file connection manager named by
        ''' _mLocalConnectionManagerName.
        ''' </summary>
        Private _mLocalPathStoredInVariable As Boolean
        Private _mLocalConnectionManagerName As String
        Private _mOverwriteLocalFile As Boolean
        Private _mRemoteFtpConnectionName As String
        Private _mRemotePathStoredInVariable As Boolean
        ''' <summary>
        ''' Holds the literal remote path, or the name of the variable that holds it when
        ''' _mRemotePathStoredInVariable is True; read only through GetRemoteDirectoryOrFile at run
        ''' time.
        ''' </summary>
        Private _mRemoteDirectoryOrFile As String
        ''' <summary>
        ''' Only the single-file upload uses this: the text after the last '/' of the remote path
        ''' becomes the remote file name.
        ''' </summary>
        Private _mRemotePathContainsFileName As Boolean
        Private _mOverwriteRemoteFile As Boolean
        Private _mLocalFileVariableName As String
        ''' <summary>
        ''' The remote-side filter for directory downloads and file listings; the
        ''' delete-directory-files action replaces an empty value with "*".
        ''' </summary>
        Private _mFileFilter As String = String.Empty
        ''' <summary>
        ''' Receives a Boolean from the existence check, or the returned list from the two listing
        ''' actions.
        ''' </summary>
        Private _mResultVariable As String = String.Empty
        ''' <summary>
        ''' Turns on forwarding of the connection's debug events and the full exception text,
        ''' including the stack trace, in failure messages.
        ''' </summary>
        Private _mShowDebugInfo As Boolean = False
        ''' <summary>
        ''' Passed to the connection before connecting, but only when it is non-empty.
        ''' </summary>
        Private _mLogFileLocation As String = String.Empty
        Private _mSshMaxPacketSize As Int32 = 0
        ''' <summary>
        ''' Defaults to True and controls recursion into subdirectories for both directory upload
        ''' and directory download.
        ''' </summary>
        Private _mIncludeSubdirectories As Boolean = True
        ''' <summary>
        ''' The filter for local files in a directory upload; GetLocalFileFilter turns an empty
        ''' value into "*.*".
        ''' </summary>
        Private _mLocalFileFilter As String = String.Empty
        ''' <summary>
        ''' Serves as the target name for Rename_file and, when non-empty, replaces the remote file
        ''' name in a single-file upload.
        ''' </summary>
        Private _mNewFileName As String = String.Empty

#End Region

#Region "Public Properties"

        <TaskProperty()> _
            Public Property IncludeSubdirectories() As Boolean
            Get
                Return _mIncludeSubdirectories
            End Get
            Set(ByVal value As Boolean)
                _mIncludeSubdirectories = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property TaskAction() As Enums.TaskActionEnum
            Get
                Return _mTaskAction
            End Get
            Set(ByVal value As Enums.TaskActionEnum)
                _mTaskAction = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property StopPackageOnFailure() As Boolean
            Get
                Return _mStopPackageOnFailure
            End Get
            Set(ByVal value As Boolean)
                _mStopPackageOnFailure = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property LocalPathStoredInVariable() As Boolean
            Get
                Return _mLocalPathStoredInVariable
            End Get
            Set(ByVal value As Boolean)
                _mLocalPathStoredInVariable = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property LogFileLocation() As String
            Get
                Return _mLogFileLocation
            End Get
            Set(ByVal value As String)
                _mLogFileLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Read by two actions: Rename_file uses it as the new name, and a single-file upload uses
        ''' it over any name taken from the local or remote path.
        ''' </summary>
        <TaskProperty()> _
        Public Property NewFileName() As String
            Get
                Return _mNewFileName
            End Get
            Set(ByVal value As String)
                _mNewFileName = value
            End Set
        End Property

        ''' <summary>
        ''' The name of a package variable, not a path, and only consulted when
        ''' LocalPathStoredInVariable is True.
        ''' </summary>
        <TaskProperty()> _
        Public Property LocalFileVariableName() As String
            Get
                Return _mLocalFileVariableName
            End Get
            Set(ByVal value As String)
                _mLocalFileVariableName = value
            End Set
        End Property

        <TaskProperty()> _
            Public Property FileFilter() As String
            Get
                Return _mFileFilter
            End Get
            Set(ByVal value As String)
                _mFileFilter = value
            End Set
        End Property
        <TaskProperty()> _
            Public Property LocalFileFilter() As String
            Get
                Return _mLocalFileFilter
            End Get
            Set(ByVal value As String)
                _mLocalFileFilter = value
            End Set
        End Property
        <TaskProperty()> _
            Public Property ResultVariable() As String
            Get
                Return _mResultVariable
            End Get
            Set(ByVal value As String)
                _mResultVariable = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property LocalConnectionManagerName() As String
            Get
                Return _mLocalConnectionManagerName
            End Get
            Set(ByVal value As String)
                _mLocalConnectionManagerName = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property OverwriteLocalFile() As Boolean
            Get
                Return _mOverwriteLocalFile
            End Get
            Set(ByVal value As Boolean)
                _mOverwriteLocalFile = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property RemotePathContainsFileName() As Boolean
            Get
                Return _mRemotePathContainsFileName
            End Get
            Set(ByVal value As Boolean)
                _mRemotePathContainsFileName = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property RemoteFTPConnectionName() As String
            Get
                Return _mRemoteFtpConnectionName
            End Get
            Set(ByVal value As String)
                _mRemoteFtpConnectionName = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property RemotePathStoredInVariable() As Boolean
            Get
                Return _mRemotePathStoredInVariable
            End Get
            Set(ByVal value As Boolean)
                _mRemotePathStoredInVariable = value
            End Set
        End Property

        ''' <summary>
        ''' Treated as a variable name rather than a path when RemotePathStoredInVariable is True,
        ''' so Validate's non-empty checks then only test the variable name.
        ''' </summary>
        <TaskProperty()> _
        Public Property RemoteDirectoryOrFile() As String
            Get
                Return _mRemoteDirectoryOrFile
            End Get
            Set(ByVal value As String)
                _mRemoteDirectoryOrFile = value
            End Set
        End Property


        <TaskProperty()> _
        Public Property OverwriteRemoteFile() As Boolean
            Get
                Return _mOverwriteRemoteFile
            End Get
            Set(ByVal value As Boolean)
                _mOverwriteRemoteFile = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property ShowDebugInfo() As Boolean
            Get
                Return _mShowDebugInfo
            End Get
            Set(ByVal value As Boolean)
                _mShowDebugInfo = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property SSHMaxPacketSize() As Int32
            Get
                Return _mSshMaxPacketSize
            End Get
            Set(ByVal value As Int32)
                _mSshMaxPacketSize = value
            End Set
        End Property

#End Region

#Region "Standard Task Methods"

        ''' <summary>
        ''' Delegates restoring the task's settings from the package XML to PropertyPersister;
        ''' SaveToXML writes through the same helper, so both sides must agree on the stored format.
        ''' </summary>
        Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, infoEvents)

        End Sub

        Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML

            PropertyPersister.SaveToXML(Me, doc)

        End Sub

        ''' <summary>
        ''' Checks, in order, the remote connection name, the action, the remote path and extra
        ''' inputs the action needs, then the local path source for transfer actions. The first
        ''' missing item fires one error and returns Failure, and only when every check passes is
        ''' the base Validate result returned.
        ''' </summary>
        Public Overrides Function Validate(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging) As DTSExecResult

            ' The license check runs before any property is inspected.
            Licensing.CheckLicense("IsSecureFTPTaskEnabled")
            ' Stored here because GetUsageType, called further down, reads _mConnections rather
            ' than a parameter.
            _mConnections = connections
            _mVariables = variableDispenser

            ' The remote connection manager is required for every action, so it is checked before
            ' the action itself.
            If _mRemoteFtpConnectionName Is Nothing OrElse _mRemoteFtpConnectionName.Length = 0 Then
                componentEvents.FireError(0, "Validate", "Please select a remote connection manager", String.Empty, 0)
                Return DTSExecResult.Failure
            ElseIf _mTaskAction = Enums.TaskActionEnum.Unknown Then
                componentEvents.FireError(0, "Validate", "Please select what the task action.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            ' Create_directory_on_server needs a non-blank remote path; whitespace alone counts as
            ' blank because of Trim.
            If _mTaskAction = Enums.TaskActionEnum.Create_directory_on_server AndAlso (_mRemoteDirectoryOrFile Is Nothing OrElse _mRemoteDirectoryOrFile.Trim.Length = 0) Then
                componentEvents.FireError(0, "Validate", "Please enter the remote directory that will be created on the server.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            If _mTaskAction = Enums.TaskActionEnum.Delete_directory_on_server OrElse _mTaskAction = Enums.TaskActionEnum.Delete_file_on_server Then
                If _mRemoteDirectoryOrFile Is Nothing OrElse _mRemoteDirectoryOrFile.Trim.Length = 0 Then
                    componentEvents.FireError(0, "Validate", "Please enter the remote directory / file that will be deleted on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            ' The existence check needs both a remote path and a result variable to write the
            ' Boolean into.
            If _mTaskAction = Enums.TaskActionEnum.Check_if_file_exists_on_server Then
                If _mRemoteDirectoryOrFile Is Nothing OrElse _mRemoteDirectoryOrFile.Trim.Length = 0 Then
                    componentEvents.FireError(0, "Validate", "Please enter the remote directory / file that will be deleted on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
                If _mResultVariable.Trim.Length = 0 Then
                    componentEvents.FireError(0, "Validate", "Please enter the results variable that will contain the result of the file check.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            ' Renaming needs the current remote name and a non-empty NewFileName; a NewFileName of
            ' only spaces passes this check.
            If _mTaskAction = Enums.TaskActionEnum.Rename_file Then
                If _mRemoteDirectoryOrFile Is Nothing OrElse _mRemoteDirectoryOrFile.Trim.Length = 0 Then
                    componentEvents.FireError(0, "Validate", "Please enter the remote file that will be renamed on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
                If String.IsNullOrEmpty(_mNewFileName) Then
                    componentEvents.FireError(0, "Validate", "Please enter the new name of the file to be renamed on the server.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            End If

            ' Local path checks apply only to the four transfer actions; the other actions never
            ' touch the local side.
            If Not _mLocalPathStoredInVariable Then
                If (_mTaskAction = Enums.TaskActionEnum.Download_directory_from_server OrElse _mTaskAction = Enums.TaskActionEnum.Upload_directory_to_server OrElse _mTaskAction = Enums.TaskActionEnum.Download_file_from_server OrElse _mTaskAction = Enums.TaskActionEnum.Upload_file_to_server) Then
                    If _mLocalConnectionManagerName Is Nothing OrElse _mLocalConnectionManagerName.Trim.Length = 0 Then
                        componentEvents.FireError(0, "Validate", "Please select the local connection manager.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If

                ' The usage type must match the action's shape. For example,
                ' Download_file_from_server with a connection manager whose usage type is
                ' ExistingFolder fails here, while CreateFile or ExistingFile passes.
                If _mTaskAction = Enums.TaskActionEnum.Download_directory_from_server OrElse _mTaskAction = Enums.TaskActionEnum.Upload_directory_to_server Then
                    Dim fileUsage = GetUsageType(_mLocalConnectionManagerName)
                    If Not (fileUsage = DTSFileConnectionUsageType.CreateFolder OrElse fileUsage = DTSFileConnectionUsageType.ExistingFolder) Then
                        componentEvents.FireError(0, "Validate", "The local connection manager must have a usage type of CreateFolder or FolderExists to upload or download a directory.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                ElseIf _mTaskAction = Enums.TaskActionEnum.Download_file_from_server OrElse _mTaskAction = Enums.TaskActionEnum.Upload_file_to_server Then
                    Dim fileUsage = GetUsageType(_mLocalConnectionManagerName)
                    If Not (fileUsage = DTSFileConnectionUsageType.CreateFile OrElse fileUsage = DTSFileConnectionUsageType.ExistingFile) Then
                        componentEvents.FireError(0, "Validate", "The local connection manager must have a usage type of CreateFile or FileExists to upload or download a file.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            Else
                ' In variable mode only the variable name is required; whether its value names a
                ' file or a folder is not checked until the worker runs.
                If (_mTaskAction = Enums.TaskActionEnum.Download_directory_from_server OrElse _mTaskAction = Enums.TaskActionEnum.Upload_directory_to_server OrElse _mTaskAction = Enums.TaskActionEnum.Download_file_from_server OrElse _mTaskAction = Enums.TaskActionEnum.Upload_file_to_server) Then
                    If _mLocalFileVariableName.Trim.Length = 0 Then
                        componentEvents.FireError(0, "Validate", "Please select the variable for the local file / directory.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            End If

            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)

        End Function

        ''' <summary>
        ''' Stores the runtime objects, acquires and connects the SFTP connection, runs the chosen
        ''' action, and disconnects. Any exception, including from AcquireConnection or Connect,
        ''' goes to the Catch, where StopPackageOnFailure chooses the result.
        ''' </summary>
        Public Overrides Function Execute(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging, ByVal transaction As Object) As DTSExecResult

            Try
                _mVariables = variableDispenser
                _mConnections = connections
                _mEvents = componentEvents

                ' AcquireConnection returns a plain Object, which is cast to SFTPConnection below;
                ' an invalid cast throws into the Catch.
                Dim connectionManager As Object = connections(_mRemoteFtpConnectionName).AcquireConnection(Nothing)

                If connectionManager Is Nothing Then
                    componentEvents.FireError(-1073548526, "Execute", "Could not get sftp connection", "", 0)
                    Return DTSExecResult.Failure
                End If

                componentEvents.FireInformation(0, "Execute", "Executing task action", "", 0, False)

                Dim sftpConnection As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection = CType(connectionManager, ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)
                ' Routes the connection's debug messages through FireDebugInfo, which drops them
                ' unless ShowDebugInfo is set.
                AddHandler sftpConnection.FireDebugInfo, AddressOf FireDebugInfo

                If Not String.IsNullOrEmpty(_mLogFileLocation) Then
                    sftpConnection.SetLogLocation(_mLogFileLocation)
                End If

                ' Connect sits outside the inner Try so Disconnect is attempted only after a
                ' connection was made; a failed Connect goes straight to the Catch.
                sftpConnection.Connect()
                Try
                    ExecuteTask(sftpConnection)
                Finally
                    ' Runs whether ExecuteTask succeeds or throws, so the session is closed before
                    ' the exception reaches the outer Catch.
                    sftpConnection.Disconnect()
                End Try

                Return DTSExecResult.Success
            Catch ex As Exception

                Dim errorMessage As String

                ' With debug info on, the message carries the exception type and stack trace;
                ' otherwise only its Message.
                If _mShowDebugInfo Then
                    errorMessage = ex.ToString()
                Else
                    errorMessage = ex.Message
                End If


                ' When this is False the failure is reported only as information and the task
                ' still returns Success, so the package continues as if the action had worked.
                If _mStopPackageOnFailure Then
                    componentEvents.FireError(0, "ExecuteTask Failed", errorMessage, "", 0)
                    Return DTSExecResult.Failure
                Else
                    componentEvents.FireInformation(0, "ExecuteTask Failed with Stop Component On Failure Set To False. Error was: ", errorMessage, "", 0, False)
                    Return DTSExecResult.Success
                End If
            End Try

        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Handler for the connection's debug event; it uses _mEvents, so it relies on Execute
        ''' having set that field first.
        ''' </summary>
        Private Sub FireDebugInfo(debugInfo As String)
            If _mShowDebugInfo Then
                _mEvents.FireInformation(0, "SFTPTask - DebugInfo", debugInfo, "", 0, False)
            End If
        End Sub

        ''' <summary>
        ''' Returns the literal remote path, or the variable's value converted with ToString when
        ''' the path is stored in a variable.
        ''' </summary>
        Private Function GetRemoteDirectoryOrFile() As String
            If _mRemotePathStoredInVariable Then
                Return SharedMethods.GetVariable(_mVariables, _mRemoteDirectoryOrFile).ToString()
            Else
                Return _mRemoteDirectoryOrFile
            End If
        End Function

        ''' <summary>
        ''' Uploads one local file into the remote directory. The remote directory comes from the
        ''' remote path, and so may the file name when RemotePathContainsFileName is set, with
        ''' NewFileName overriding the name last. The upload uses a name relative to the working
        ''' directory set by ChangeRemoteDirectory.
        ''' </summary>
        Private Sub ExecuteUploadFile(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            ' A Nothing result from GetLocalFile, which comes from an invalid connection manager,
            ' is turned into an exception just below.
            Dim localFile As String = Me.GetLocalFile()

            If String.IsNullOrEmpty(localFile) Then
                Throw New SftpActionFailedException("Could not get the value for the local file connection / variable")
            End If

            ' By default the remote file keeps the local file's name.
            Dim filename As String = System.IO.Path.GetFileName(localFile)
            ' The usage type is checked again at run time because the connection manager can
            ' change after validation.
            If Not _mLocalPathStoredInVariable Then
                Dim fileUsage As DTSFileConnectionUsageType = GetUsageType(Me._mLocalConnectionManagerName)
                If Not (fileUsage = DTSFileConnectionUsageType.ExistingFile OrElse fileUsage = DTSFileConnectionUsageType.CreateFile) Then
                    Throw New SftpActionFailedException("Could not upload a single file because the local connection manager is pointing to a folder.")
                End If
            End If
            'This depends on whether I set the path to the file name in the connectionmanager.path property or 
            'set the value manually.
            Dim remoteDirectory As String = GetRemoteDirectoryOrFile()

            ' An empty remote path leaves the session in its current directory and keeps the local
            ' file name.
            If remoteDirectory.Length > 0 Then
                ' Example: "/in/data/report.csv" has its last '/' at index 8, giving the file name
                ' "report.csv" and the directory "/in/data". For "/report.csv" the slash is at
                ' index 0, so the directory becomes empty and no directory change happens. Plain
                ' "report.csv" takes the Else branch with the same result.
                If _mRemotePathContainsFileName Then
                    If remoteDirectory.Contains("/") Then

                        Dim lastSlash As Integer = remoteDirectory.LastIndexOf("/", StringComparison.Ordinal)

                        filename = remoteDirectory.Substring(lastSlash + 1)
                        remoteDirectory = remoteDirectory.Substring(0, lastSlash)
                    Else
                        filename = remoteDirectory
                        remoteDirectory = String.Empty
                    End If
                End If

                If remoteDirectory.Length > 0 Then
                    ftpClient.ChangeRemoteDirectory(remoteDirectory)
                End If
            End If

            ' NewFileName wins over both the local file name and any name split from the remote
            ' path.
            If Not String.IsNullOrEmpty(NewFileName) Then
                filename = NewFileName
            End If

            _mEvents.FireInformation(0, "ExecuteTask", "Sending file " & localFile, "", 0, False)

            ' The overwrite flag for remote files decides what happens when the target already
            ' exists on the server.
            ftpClient.UploadFile(localFile, filename, _mOverwriteRemoteFile)
        End Sub

        ''' <summary>
        ''' Uploads a local folder into the configured remote directory. It changes to that
        ''' directory first, so every later remote name, including created subdirectories, is
        ''' relative to it.
        ''' </summary>
        Private Sub ExecuteUploadDirectory(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            Dim localFile As String = Me.GetLocalFile()

            If String.IsNullOrEmpty(localFile) Then
                Throw New SftpActionFailedException("Could not get the value for the local file connection / variable")
            End If

            ' Directory uploads need a folder-type connection manager; variable-supplied paths
            ' skip this check.
            If Not _mLocalPathStoredInVariable Then
                Dim localFileConnectionManagerFileUsageType As DTSFileConnectionUsageType = GetUsageType(Me._mLocalConnectionManagerName)
                If Not (localFileConnectionManagerFileUsageType = DTSFileConnectionUsageType.CreateFolder OrElse localFileConnectionManagerFileUsageType = DTSFileConnectionUsageType.ExistingFolder) Then
                    Throw New SftpActionFailedException("Could not upload a directory file because the local connection manager is pointing to a single file.")
                End If
            End If

            'This is going to be the starting directory that we start in on the
            'FTP side
            Dim remoteDirectory = GetRemoteDirectoryOrFile()

            If remoteDirectory.Length > 0 Then
                ftpClient.ChangeRemoteDirectory(remoteDirectory)
            End If

            ' Empty strings start the recursion at the local root, with remote paths relative to
            ' the directory selected above.
            UploadDirectoryToFTP(ftpClient, localFile, String.Empty, String.Empty)
        End Sub

        ''' <summary>
        ''' Creates the remote directory named by the resolved path; an empty path, possible when a
        ''' variable is empty, is skipped silently.
        ''' </summary>
        Private Sub ExecuteCreateDirectory(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            Dim remoteDirectory As String = GetRemoteDirectoryOrFile()

            If remoteDirectory.Length > 0 Then
                _mEvents.FireInformation(0, "ExecuteCreateDirectory", "Create directory " & remoteDirectory, "", 0, False)
                ftpClient.CreateRemoteDirectory(remoteDirectory)
            End If

        End Sub

        ''' <summary>
        ''' Deletes one remote file by its resolved path; an empty path skips the call without an
        ''' error.
        ''' </summary>
        Private Sub ExecuteDeleteFileOnServer(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            Dim remoteFileName As String = GetRemoteDirectoryOrFile()

            If remoteFileName.Length > 0 Then
                _mEvents.FireInformation(0, "ExecuteDeleteFileOnServer", "Deleting file " & remoteFileName, "", 0, False)
                ftpClient.DeleteRemoteFile(remoteFileName)
            End If

        End Sub

        ''' <summary>
        ''' Downloads a single remote file to the local path. The whole remote path is passed to
        ''' DownloadFile with no directory change, and the local overwrite flag controls existing
        ''' local files.
        ''' </summary>
        Private Sub ExecuteDownloadFile(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)
            Dim localFile As String = Me.GetLocalFile()

            If String.IsNullOrEmpty(localFile) Then
                Throw New SftpActionFailedException("Could not get the value for the local file connection / variable")
            End If

            If Not _mLocalPathStoredInVariable Then
                Dim fileUsage As DTSFileConnectionUsageType = GetUsageType(Me._mLocalConnectionManagerName)
                If Not (fileUsage = DTSFileConnectionUsageType.ExistingFile OrElse fileUsage = DTSFileConnectionUsageType.CreateFile) Then
                    Throw New SftpActionFailedException("Could not upload a single file because the local connection manager is pointing to a folder.")
                End If
            End If

            Dim remoteDirectoryOrFile As String = GetRemoteDirectoryOrFile()

            Dim remoteFileName As String

            remoteFileName = remoteDirectoryOrFile

            _mEvents.FireInformation(0, "ExecuteDownload", "Downloading file " & remoteFileName, "", 0, False)
            ftpClient.DownloadFile(localFile, remoteFileName, _mOverwriteLocalFile)

        End Sub

        ''' <summary>
        ''' Downloads a remote directory into the local folder, recursing into subdirectories when
        ''' IncludeSubdirectories is set.
        ''' </summary>
        Private Sub ExecuteDownloadDirectory(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            Dim localFile As String = Me.GetLocalFile()

            If String.IsNullOrEmpty(localFile) Then
                Throw New SftpActionFailedException("Could not get the value for the local file connection / variable")
            End If

            If Not _mLocalPathStoredInVariable Then
                Dim fileUsage As DTSFileConnectionUsageType = GetUsageType(Me._mLocalConnectionManagerName)
                If Not (fileUsage = DTSFileConnectionUsageType.ExistingFolder OrElse fileUsage = DTSFileConnectionUsageType.CreateFolder) Then
                    Throw New SftpActionFailedException("Could not download a directory file because the local connection manager is pointing to a single file.")
                End If
            End If

            ' Turns a Nothing filter into an empty string, which is passed on to the directory
            ' listing.
            If String.IsNullOrEmpty(_mFileFilter) Then
                _mFileFilter = String.Empty
            End If

            ' firstTimeRun True makes DownloadDirectoryFromFTP use the configured remote path
            ' itself rather than appending the local folder name to it.
            DownloadDirectoryFromFTP(ftpClient, localFile, String.Empty, True, _mFileFilter)

        End Sub

        ''' <summary>
        ''' Selects exactly one worker by task action. A value not listed here, such as Unknown,
        ''' runs nothing, and Execute still returns Success.
        ''' </summary>
        Private Sub ExecuteTask(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            Select Case Me._mTaskAction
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
                    ExecuteGetFilesListWithMetadata(ftpClient)
                Case Enums.TaskActionEnum.Get_list_of_files
                    ExecuteGetFilesList(ftpClient)
                Case Enums.TaskActionEnum.Delete_directory_files_on_server
                    ExecuteDeleteDirectoryFiles(ftpClient)
                Case Enums.TaskActionEnum.Rename_file
                    RenameFile(ftpClient)
            End Select
        End Sub

        ''' <summary>
        ''' Renames the remote file to NewFileName in one call; unlike the other remote actions it
        ''' does not skip an empty path.
        ''' </summary>
        Private Sub RenameFile(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)
            Dim remoteFileName As String = GetRemoteDirectoryOrFile()
            _mEvents.FireInformation(0, "Execute", "Renaming file '" & remoteFileName & "' to '" & NewFileName,
                                     "", 0, False)
            ftpClient.RenameFile(remoteFileName, NewFileName)
        End Sub

        ''' <summary>
        ''' Writes True or False into the result variable. An empty resolved path writes False with
        ''' a message instead of failing, which covers a variable that holds an empty string.
        ''' </summary>
        Private Sub ExecuteCheckFileExistsOnServer(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            Dim remoteFileName As String = GetRemoteDirectoryOrFile()

            If remoteFileName.Length > 0 Then
                _mEvents.FireInformation(0, "ExecuteCheckFileExistsOnServer", "Checking if file exists on server: " & remoteFileName, "", 0, False)
                Dim fileExists = ftpClient.DoesRemoteFileExist(remoteFileName)
                SharedMethods.SetVariable(_mVariables, _mResultVariable, fileExists)
            Else
                _mEvents.FireInformation(0, "ExecuteCheckFileExistsOnServer", "File name to check is empty. If using a variable, validate the variable is not empty. Skipping check", "", 0, False)
                SharedMethods.SetVariable(_mVariables, _mResultVariable, False)
            End If

        End Sub

        ''' <summary>
        ''' Changes to the remote directory when one is given, lists files matching the filter
        ''' there, and stores the list in the result variable.
        ''' </summary>
        Private Sub ExecuteGetFilesList(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            If String.IsNullOrEmpty(_mFileFilter) Then
                _mFileFilter = String.Empty
            End If

            'This is going to be the starting directory that we start in on the FTP side
            Dim remoteDirectory = GetRemoteDirectoryOrFile()

            If remoteDirectory.Length > 0 Then
                ftpClient.ChangeRemoteDirectory(remoteDirectory)
            End If

            _mEvents.FireInformation(0, "ExecuteGetFilesList", "Get files list server with filter: " & Me._mFileFilter & " in remote directory " & remoteDirectory, "", 0, False)
            Dim filesList = ftpClient.GetRemoteFiles(Me._mFileFilter)

            ' A Nothing list is reported but still written to the result variable, so downstream
            ' code must handle Nothing.
            If filesList Is Nothing Then
                _mEvents.FireInformation(0, "ExecuteGetFilesList", "Files list was empty.", "", 0, False)
            End If
            SharedMethods.SetVariable(_mVariables, _mResultVariable, filesList)
        End Sub

        ''' <summary>
        ''' Works like ExecuteGetFilesList but asks the connection for entries with metadata; a
        ''' Nothing result is likewise stored.
        ''' </summary>
        Private Sub ExecuteGetFilesListWithMetadata(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            If String.IsNullOrEmpty(_mFileFilter) Then
                _mFileFilter = String.Empty
            End If


            'This is going to be the starting directory that we start in on the FTP side
            Dim remoteDirectory = GetRemoteDirectoryOrFile()

            If remoteDirectory.Length > 0 Then
                ftpClient.ChangeRemoteDirectory(remoteDirectory)
            End If
            _mEvents.FireInformation(0, "ExecuteGetFilesListWithMetadata", "Get files list and metadata with filter: " & Me._mFileFilter & " in remote directory " & remoteDirectory, "", 0, False)
            Dim filesList = ftpClient.GetRemoteFilesWithMetadata(Me._mFileFilter)

            If filesList Is Nothing Then
                _mEvents.FireInformation(0, "ExecuteGetFilesListWithMetadata", "Files list was empty.", "", 0, False)
            End If
            SharedMethods.SetVariable(_mVariables, _mResultVariable, filesList)
        End Sub

        ''' <summary>
        ''' Deletes the files in the remote directory that match the filter. Because the "*" default
        ''' is assigned into the field, it stays on the task object after this run.
        ''' </summary>
        Private Sub ExecuteDeleteDirectoryFiles(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)

            If String.IsNullOrEmpty(_mFileFilter) Then
                _mFileFilter = "*"
            End If
            Dim remoteDirectory = GetRemoteDirectoryOrFile()
            _mEvents.FireInformation(0, "remoteDirectory",
                                     "Deleting directory files from '" & remoteDirectory &
                                     "' with file filter '" & _mFileFilter & "'", "", 0, False)

            ' The remote directory is passed even when empty; this method does not skip that case.
            ftpClient.DeleteDirectoryFiles(remoteDirectory, _mFileFilter)
        End Sub

        ''' <summary>
        ''' Deletes the remote directory named by the resolved path, skipping the call when the path
        ''' is empty.
        ''' </summary>
        Private Sub ExecuteDeleteDirectory(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)
            Dim remoteDirectory = GetRemoteDirectoryOrFile()

            If remoteDirectory.Length > 0 Then
                _mEvents.FireInformation(0, "ExecuteDeleteDirectory", "Deleting directory " & remoteDirectory, "", 0, False)
                ftpClient.DeleteRemoteDirectory(remoteDirectory)
            End If
        End Sub

        ''' <summary>
        ''' Makes sure the local folder exists, moves the session to the matching remote directory,
        ''' downloads that directory's files, and then hands subdirectories to
        ''' DownloadSubDirectories. On the first run the remote directory is the configured path;
        ''' otherwise it is extended by the local folder name.
        ''' </summary>
        Private Sub DownloadDirectoryFromFTP(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection, ByVal localPath As String, ByVal lastDirectory As String, Optional ByVal firstTimeRun As Boolean = False, Optional filter As String = "")
            'This takes a given file path and a relative remote file path
            'and loads the remote directory structure into the local file path

            If Not System.IO.Directory.Exists(localPath) Then
                _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Creating local directory " & localPath, "", 0, False)
                System.IO.Directory.CreateDirectory(localPath)
            End If

            Dim remoteDirectory As String = GetRemoteDirectoryOrFile()
            ' A non-empty path gets a trailing '/', so a directory name can be appended directly
            ' below.
            remoteDirectory = FixLeadingAndTrailingSlashes(remoteDirectory)

            If Not firstTimeRun Then
                If lastDirectory.Length > 0 Then
                    'This builds the last directory name if it isn't the first time we've been through here.
                    'It does this recursively as this method calls itself if there is another subdirectory
                    lastDirectory = lastDirectory & "/" & localPath.Substring(localPath.LastIndexOf("\", StringComparison.Ordinal) + 1)
                Else
                    lastDirectory = localPath.Substring(localPath.LastIndexOf("\", StringComparison.Ordinal) + 1)
                End If

                ' Example: with the remote base "data/" and localPath "C:\out\sub" on a non-first
                ' run with an empty lastDirectory, lastDirectory becomes "sub" and the remote
                ' directory "data/sub/".
                remoteDirectory = remoteDirectory & lastDirectory & "/"
            End If

            ' Adds a trailing backslash so file names can be appended directly to build local
            ' targets in DownloadFilesFromServer.
            If Right(localPath, 1) <> "\" Then
                localPath = localPath & "\"
            End If

            _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Downloading directory " & remoteDirectory, "", 0, False)

            If remoteDirectory.Length > 0 Then
                ftpClient.ChangeRemoteDirectory(remoteDirectory)
            End If

            'Get the remote file listing
            Dim ftpFiles As New List(Of FTPFile)(ftpClient.GetDirectoryListing(filter))

            ' Must follow ChangeRemoteDirectory, because DownloadFilesFromServer downloads by bare
            ' file name relative to the working directory.
            DownloadFilesFromServer(localPath, remoteDirectory, ftpClient, ftpFiles)

            If _mIncludeSubdirectories Then
                ' The session's current working directory is passed as the base, so subdirectory
                ' keys are built on the server's resolved path rather than the configured text.
                DownloadSubDirectories(localPath, ftpClient.WorkingDirectory, ftpClient, filter, ftpFiles)
            End If

        End Sub

        ''' <summary>
        ''' Builds the full remote-to-local directory map first, then visits each entry. It creates
        ''' the local folder, lists the remote directory, and downloads each valid file by its full
        ''' remote path, without changing the working directory.
        ''' </summary>
        Private Sub DownloadSubDirectories(localPath As String, remotePath As String, ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection,
                                           filter As String, files As List(Of FTPFile))

            ' Each key is a remote directory ending in '/', and each value is the matching local
            ' folder, with parents listed before their children.
            Dim dirs = BuildDownloadsDictionary(ftpClient, files, remotePath, localPath, filter)

            For Each dir As KeyValuePair(Of String, String) In dirs

                If Not System.IO.Directory.Exists(dir.Value) Then
                    _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Creating local directory " & dir.Value, "", 0, False)
                    System.IO.Directory.CreateDirectory(dir.Value)
                End If

                Dim remoteFiles = New List(Of FTPFile)(ftpClient.GetRemoteDirectoryListing(dir.Key, filter))

                For Each remoteFile As FTPFile In remoteFiles
                    ' Names that cannot exist as local files are reported and skipped instead of
                    ' failing the whole download.
                    If Not remoteFile.IsDirectory AndAlso Not IsLocalFileName(remoteFile.FileName) Then
                        _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Skipping remote file " & dir.Key & remoteFile.FileName & " because its name is not a valid local file name.", "", 0, False)
                    ElseIf Not remoteFile.IsDirectory Then
                        _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Downloading file " & dir.Key & remoteFile.FileName & " to " & dir.Value, "", 0, False)
                        ' Builds the local target with Path.Combine and the remote source by
                        ' joining the key, which ends in '/', with the file name.
                        ftpClient.DownloadRemoteFile(Path.Combine(dir.Value, remoteFile.FileName), dir.Key & remoteFile.FileName, _mOverwriteLocalFile)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Downloads the plain files of the current remote working directory into localPath, which
        ''' must end in a backslash. remotePath only appears in the progress messages.
        ''' </summary>
        Private Sub DownloadFilesFromServer(localPath As String, remotePath As String, ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection, files As List(Of FTPFile))
            'download files one at a time
            For Each ftpFile As FTPFile In files
                If Not ftpFile.IsDirectory AndAlso Not IsLocalFileName(ftpFile.FileName) Then
                    _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Skipping remote file " & remotePath & ftpFile.FileName & " because its name is not a valid local file name.", "", 0, False)
                ElseIf Not ftpFile.IsDirectory Then
                    _mEvents.FireInformation(0, "DownloadDirectoryFromFTP", "Downloading file " & remotePath & ftpFile.FileName & " to " & localPath & ftpFile.FileName, "", 0, False)
                    ftpClient.DownloadFile(localPath & ftpFile.FileName, ftpFile.FileName, _mOverwriteLocalFile)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Rejects empty names, "." and "..", and any name containing a character the local file
        ''' system forbids, such as '?' or '*', so remote entries cannot produce invalid local
        ''' paths.
        ''' </summary>
        Private Shared Function IsLocalFileName(ByVal name As String) As Boolean
            If String.IsNullOrEmpty(name) OrElse name = "." OrElse name = ".." Then
                Return False
            End If
            Return name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0
        End Function

        ''' <summary>
        ''' Makes a non-empty remote path end in '/', so "data" becomes "data/"; an empty path stays
        ''' empty, so callers can still detect it.
        ''' </summary>
        Private Shared Function FixLeadingAndTrailingSlashes(ByVal remotePath As String) As String
            If Left(remotePath, 1) = "/" Then
                remotePath = Mid(remotePath, 1)
            End If

            If Right(remotePath, 1) <> "/" AndAlso remotePath.Length > 0 Then
                remotePath = remotePath & "/"
            End If
            Return remotePath
        End Function

        ''' <summary>
        ''' Walks the listing recursively and depth-first, listing each valid remote subdirectory
        ''' and mapping it to a local folder under localDirectory. Each parent entry is added before
        ''' its children's entries, and Dictionary.Add throws if the same remote path is met twice.
        ''' </summary>
        Private Shared Function BuildDownloadsDictionary(ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection, files As List(Of FTPFile), remotePath As String, localDirectory As String, filter As String) As Dictionary(Of String, String)
            Dim remoteLocalDictionary As New Dictionary(Of String, String)
            'Build a dictionary so we can keep a list of remote directories and local directories to create
            For Each ftpFile As FTPFile In files
                If ftpFile.IsDirectory _
                    AndAlso ftpFile.FileName <> "." _
                    AndAlso ftpFile.FileName <> ".." _
                    AndAlso IsLocalFileName(ftpFile.FileName) Then

                    ' Example: remotePath "/home/u/data" and directory "archive" give the key
                    ' "/home/u/data/archive/" and the value localDirectory combined with
                    ' "archive".
                    Dim remoteSubDir = remotePath
                    If Not remoteSubDir.EndsWith("/", StringComparison.Ordinal) Then
                        remoteSubDir = remoteSubDir & "/"
                    End If
                    remoteSubDir = remoteSubDir & ftpFile.FileName & "/"
                    Dim subdir = Path.Combine(localDirectory, ftpFile.FileName)

                    remoteLocalDictionary.Add(remoteSubDir, Path.Combine(localDirectory, ftpFile.FileName))

                    ' The filter is applied to the subdirectory listings as well as the top-level
                    ' one.
                    Dim subftpFiles = New List(Of FTPFile)(ftpClient.GetRemoteDirectoryListing(remoteSubDir, filter))

                    Dim subdirectories = BuildDownloadsDictionary(ftpClient, subftpFiles, remoteSubDir, subdir, filter)

                    For Each directory As KeyValuePair(Of String, String) In subdirectories
                        remoteLocalDictionary.Add(directory.Key, directory.Value)
                    Next
                End If
            Next
            Return remoteLocalDictionary
        End Function

        ''' <summary>
        ''' Uploads the files of one local folder and then, when IncludeSubdirectories is set,
        ''' recurses into its subfolders. lastDirectory tracks the local path for messages only, and
        ''' remoteLastDirectory is the target relative to the starting remote directory, empty at
        ''' the top.
        ''' </summary>
        Private Sub UploadDirectoryToFTP(ByVal ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection, ByVal localPath As String, ByVal lastDirectory As String, ByVal remoteLastDirectory As String)

            'Create a directory reference so we can pull the last directory
            Dim directory As New DirectoryInfo(localPath)

            If lastDirectory.Length > 0 Then
                lastDirectory = lastDirectory & "/" & directory.Name
            Else
                lastDirectory = directory.Name
            End If

            _mEvents.FireInformation(0, "UploadDirectoryToFTP", "Uploading directory " & lastDirectory, "", 0, False)

            ' Files in this folder are sent before any subfolder is created.
            UploadDirectoryToServer(localPath, remoteLastDirectory, ftpClient)

            If _mIncludeSubdirectories Then
                UploadSubDirectoriesToServer(localPath, lastDirectory, remoteLastDirectory, ftpClient)
            End If

        End Sub

        ''' <summary>
        ''' Creates a remote directory for each local subfolder and then recurses into it. Example:
        ''' for localPath "C:\src" with subfolder "logs" and an empty remoteLastDirectory, it
        ''' creates "logs" and recurses with "logs"; a deeper "C:\src\logs\old" then creates
        ''' "logs/old".
        ''' </summary>
        Private Sub UploadSubDirectoriesToServer(localPath As String, lastDirectory As String, remoteLastDirectory As String, ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)
            'Get all the local directories and loop through them
            Dim directories As String() = Directory.GetDirectories(localPath)

            For Each subdir As String In directories

                ' Takes the text after the last backslash, which is the subfolder's own name.
                Dim dirname As String = subdir.Substring(subdir.LastIndexOf("\", StringComparison.Ordinal) + 1)

                'Create the remote directory path
                If Not String.IsNullOrEmpty(remoteLastDirectory) Then
                    ' The remote directory is created before the recursion uploads into it, so
                    ' files never target a missing folder.
                    ftpClient.CreateRemoteDirectory(remoteLastDirectory & "/" & dirname)
                Else
                    ftpClient.CreateRemoteDirectory(dirname)
                End If

                'Now recurse back through the method for the next directory
                If Not String.IsNullOrEmpty(remoteLastDirectory) Then
                    UploadDirectoryToFTP(ftpClient, subdir, lastDirectory, remoteLastDirectory & "/" & dirname)
                Else
                    UploadDirectoryToFTP(ftpClient, subdir, lastDirectory, dirname)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Sends each file of the local folder, not its subfolders, that matches the local filter.
        ''' The remote name is the file name alone at the top level, or prefixed with the relative
        ''' remote directory.
        ''' </summary>
        Private Sub UploadDirectoryToServer(localPath As String, remoteLastDirectory As String, ftpClient As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection)
            Dim filenames As String() = Directory.GetFiles(localPath, GetLocalFileFilter())

            For Each filename As String In filenames
                _mEvents.FireInformation(0, "UploadDirectoryToFTP", "Sending file " & filename, "", 0, False)
                If String.IsNullOrEmpty(remoteLastDirectory) Then
                    ftpClient.UploadFile(filename, Path.GetFileName(filename), _mOverwriteRemoteFile)
                Else
                    ftpClient.UploadFile(filename, remoteLastDirectory & "/" & Path.GetFileName(filename), _mOverwriteRemoteFile)
                End If
            Next
        End Sub

        ''' <summary>
        ''' An empty LocalFileFilter falls back to "*.*", which matches every file name.
        ''' </summary>
        Private Function GetLocalFileFilter() As String

            If _mLocalFileFilter.Length > 0 Then
                Return _mLocalFileFilter
            Else
                Return "*.*"
            End If

        End Function

        ''' <summary>
        ''' Returns the variable's value as text in variable mode, otherwise the path from the file
        ''' connection manager. That path is Nothing when the manager fails validation, and callers
        ''' turn that into an exception.
        ''' </summary>
        Private Function GetLocalFile() As String

            If _mLocalPathStoredInVariable Then
                Return SharedMethods.GetVariable(_mVariables, _mLocalFileVariableName).ToString()
            Else
                Return GetFileConnectionManager(_mLocalConnectionManagerName)
            End If

        End Function

        Private Function GetFileConnectionManager(ByVal managerName As String) As String
            If ValidateFileConnectionManager(managerName) Then
                ' AcquireConnection on a file connection manager returns its configured path,
                ' which is used here as the local file or folder.
                Return _mConnections(managerName).AcquireConnection(Nothing).ToString()
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Reads the connection manager's FileUsageType property and parses its text
        ''' case-insensitively into the enum; Enum.Parse throws ArgumentException for text that
        ''' matches no member.
        ''' </summary>
        Private Function GetUsageType(ByVal managerName As String) As DTSFileConnectionUsageType
            Dim connectionManager As ConnectionManager = _mConnections(managerName)
            Dim connectionManagerUsageType = connectionManager.Properties("FileUsageType").GetValue(connectionManager)
            Return [Enum].Parse(GetType(DTSFileConnectionUsageType), connectionManagerUsageType.ToString(), True)
        End Function

        ''' <summary>
        ''' Accepts only managers whose CreationName is exactly "FILE" or "FLATFILE". Each rejection
        ''' is reported as an informational event rather than an error, and the method returns False
        ''' so GetFileConnectionManager yields Nothing.
        ''' </summary>
        Private Function ValidateFileConnectionManager(ByVal managerName As String) As Boolean
            Dim types = New String() {"FILE", "FLATFILE"}
            If Not String.IsNullOrEmpty(managerName) Then
                Dim connectionManager As ConnectionManager = _mConnections(managerName)
                If connectionManager IsNot Nothing Then
                    If Array.Exists(types, Function(value) connectionManager.CreationName = value) Then
                        Return True
                    End If
                Else
                    _mEvents.FireInformation(0, "ValidationConnectionIsFileType", "Could not find connection manager " & managerName, "", 0, False)
                End If
                _mEvents.FireInformation(0, "ValidationConnectionIsFileType", "The selected connection manager " & managerName & " is not of type " & String.Join(" or ", types), "", 0, False)
            Else
                _mEvents.FireInformation(0, "ValidationConnectionIsFileType", "Local ManagerName is null or empty", "", 0, False)
            End If
            Return False
        End Function

#End Region
    End Class
End Namespace
