' Defines an SSIS control-flow task that downloads one file through an HTTP connection manager to
' a local path. Validate only checks that the connection name, URL and local path settings are
' non-empty. Execute stores the connections, variables and events, resolves both paths, and then
' runs DownloadFile. The remote URL and the local path are each resolved by a storage mode:
' literal text, variable name or SSIS expression, and for the local path also a file connection
' manager. A relative URL is joined onto the HTTP connection string, and StopPackageOnFailure
' decides whether an exception fails the task or is only reported.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.ComponentModel
Imports System.Linq


Namespace HttpDownloadFileTask
''' <summary>
''' String names for the task's settings, plus the icon, editor UI type and task type that the
''' DtsTask attribute below refers to.
''' </summary>
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.HttpDownloadFile.ico"
    Public Const PROPERTY_HTTPCONNECTIONMANAGERNAME As String = "HttpConnectionManagerName"
    Public Const PROPERTY_FILETODOWNLOADURL As String = "FileToDownloadURL"
    Public Const PROPERTY_FILETODOWNLOADSTORAGEVALUE As String = "FileToDownloadStorageValue"
    Public Const PROPERTY_STOPPACKAGEONFAILURE As String = "StopPackageOnFailure"
    Public Const PROPERTY_LOCALPATHSTORAGEVALUE As String = "LocalPathStorageValue"
    Public Const PROPERTY_LOCALFILEVALUE As String = "LocalFileValue"
    Public Const PROPERTY_OVERWRITELOCALFILE As String = "OverwriteLocalFile"
    ''' <summary>
    ''' Assembly-qualified type name the designer loads to show the task editor, so the type,
    ''' assembly, version and token parts must match the UI assembly exactly.
    ''' </summary>
    Public Const PROPERTY_FILE_UI_DESCRIPTION As String = _
        "ZENMEFEN.TaskFactory.HttpDownloadFileTask.UI.HttpDownloadFileTaskUI, ZENMEFEN.TaskFactory100.UI, " + _
        "Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE As String = "DTS100"
End Class

<DtsTaskAttribute(DisplayName:="TF Download File Task", IconResource:=Constants.ICON_FILE, UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION, TaskContact:="Download File Task;Sample Vendor, Inc; Task Factory (c) 2009 - 2016 Sample Vendor, Inc; http://www.vendor.example;support@vendor.example", TaskType:=Constants.TASK_TYPE)> _
Public Class HttpDownloadFileTask

    Inherits Microsoft.SqlServer.Dts.Runtime.Task
    Implements IDTSComponentPersist


    ''' <summary>
    ''' Used when joining a relative remote path onto the HTTP connection string in DownloadFile.
    ''' </summary>
    Private Const PathSeparator As String = "/"

    Private _mStopPackageOnFailure As Boolean
    ''' <summary>
    ''' Text_Value means LocalFileValue is used as the literal path unless the storage mode is
    ''' changed.
    ''' </summary>
    Private _mLocalPathStorageValue As Enums.ValueStorageEnum = Enums.ValueStorageEnum.Text_Value
    ''' <summary>
    ''' Defaults to True, so an existing local file is replaced unless the user turns this off.
    ''' </summary>
    Private _mOverwriteLocalFile As Boolean = True
    Private _mFileToDownloadUrlStorageValue As Enums.ValueStorageEnum = Enums.ValueStorageEnum.Text_Value
    Private _mLocalFileValue As String
    Private _mHttpConnectionManagerName As String
    ''' <summary>
    ''' These three are captured in Validate and Execute and read by the path-resolving helpers, so
    ''' the helpers only work after one of those methods has assigned them. _mEvents is set only in
    ''' Execute.
    ''' </summary>
    Private _mVariables As VariableDispenser
    Private _mConnections As Connections
    Private _mEvents As IDTSComponentEvents

    <TaskProperty()> _
    <Category("General")> _
    <Description("The http connector associated with the task")> _
    Public Property HttpConnectionManagerName() As String
        Get
            Return _mHttpConnectionManagerName
        End Get
        Set(ByVal value As String)
            _mHttpConnectionManagerName = value
        End Set
    End Property

    ''' <summary>
    ''' Holds a literal URL, a variable name or an expression text, depending on
    ''' FileToDownloadStorageValue; GetRemoteFilePath interprets it.
    ''' </summary>
    Private mFileToDownloadURL As String
    <TaskProperty()> _
    <Category("General")> _
    <Description("File To Download URL")> _
    Public Property FileToDownloadURL() As String
        Get
            Return mFileToDownloadURL
        End Get
        Set(ByVal value As String)
            mFileToDownloadURL = value
        End Set
    End Property

    <TaskProperty()> _
    <Category("General")> _
    <Description("Setting for the storage location of the path to the download file")> _
    Public Property FileToDownloadStorageValue() As Enums.ValueStorageEnum


        Get
            Return _mFileToDownloadUrlStorageValue
        End Get
        Set(ByVal value As Enums.ValueStorageEnum)
            _mFileToDownloadUrlStorageValue = value
        End Set
    End Property

    <TaskProperty()> _
    <Category("General")> _
    <Description("Set this to true if the package should fail if the Download fails")> _
    Public Property StopPackageOnFailure() As Boolean
        Get
            Return _mStopPackageOnFailure
        End Get
        Set(ByVal value As Boolean)
            _mStopPackageOnFailure = value
        End Set
    End Property

    <TaskProperty()> _
    <Category("General")> _
    <Description("Set where the local file path is stored")> _
    Public Property LocalPathStorageValue() As Enums.ValueStorageEnum
        Get
            Return _mLocalPathStorageValue
        End Get
        Set(ByVal value As Enums.ValueStorageEnum)
            _mLocalPathStorageValue = value
        End Set
    End Property

    ''' <summary>
    ''' Interpreted by GetLocalFilePath according to LocalPathStorageValue, as a path, a variable
    ''' name, an expression or a connection manager name.
    ''' </summary>
    <TaskProperty()> _
    <Category("General")> _
    <Description("The path to the local file")> _
    Public Property LocalFileValue() As String
        Get
            Return _mLocalFileValue
        End Get
        Set(ByVal value As String)
            _mLocalFileValue = value
        End Set
    End Property

    <TaskProperty()> _
    <Category("General")> _
    <Description("Set to true if the local file should be overwritten")> _
    Public Property OverwriteLocalFile() As Boolean
        Get
            Return _mOverwriteLocalFile
        End Get
        Set(ByVal value As Boolean)
            _mOverwriteLocalFile = value
        End Set
    End Property

    ''' <summary>
    ''' Every check runs and fires its own error before the result is decided, so all missing
    ''' settings are reported in one pass. Only the raw values are tested for emptiness; variables,
    ''' expressions and connection managers are not resolved here.
    ''' </summary>
    Public Overrides Function Validate(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging) As DTSExecResult

        Dim success As Boolean = True
        _mConnections = connections
        _mVariables = variableDispenser
        'Validate Local information

        If Not MyBase.Validate(connections, variableDispenser, componentEvents, log) = DTSExecResult.Success Then
            componentEvents.FireError(0, "DownloadFileTask", "Base validation failed", "", 0)
            success = False
        End If
        If String.IsNullOrEmpty(_mHttpConnectionManagerName) Then
            componentEvents.FireError(0, "DownloadFileTask", "An http connection manager is required.", "", 0)
            success = False
        End If


        'validate Remote information
        If String.IsNullOrEmpty(FileToDownloadURL) Then
            componentEvents.FireError(0, "DownloadFileTask", "A source file (direct file URL) is required.", "", 0)
            success = False
        End If

        If String.IsNullOrEmpty(LocalFileValue) Then
            componentEvents.FireError(0, "DownloadFileTask", "A local path file is required.", "", 0)
            success = False
        End If

        If Not success Then
            Return DTSExecResult.Failure
        End If

        Return DTSExecResult.Success

    End Function

    Public Overrides Function Execute(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging, ByVal transaction As Object) As DTSExecResult

        Dim fireAgain As Boolean = False
        _mVariables = variableDispenser
        _mConnections = connections
        _mEvents = componentEvents
        ' Both paths are resolved here, outside the Try. An exception while resolving them, such
        ' as a missing variable, leaves Execute directly instead of going through the
        ' StopPackageOnFailure handling below.
        componentEvents.FireInformation(0, "DownloadFileTask", _
                                             String.Format("Source File: ""{0}"", Destination File ""{1}""", GetRemoteFilePath, GetLocalFilePath), _
                                             String.Empty, _
                                             0, _
                                             fireAgain)
        Try
            componentEvents.FireInformation(0, "DownloadFileTask", _
                                            "Prepare variables", _
                                            String.Empty, _
                                            0, _
                                            fireAgain)

            ' The Boolean from DownloadFile only chooses the message text; a False result does not
            ' make the task fail.
            componentEvents.FireInformation(0, "DownloadFileTask", _
                                           If(DownloadFile(connections, variableDispenser, componentEvents), _
                                              "The file has been downloaded successfully.", _
                                              "The file has NOT been downloaded."), _
                                           String.Empty, _
                                           0, _
                                           fireAgain)
        Catch ex As Exception
            ' With StopPackageOnFailure off, any exception from the download is downgraded to an
            ' information event and the task still reports Success.
            If _mStopPackageOnFailure Then
                componentEvents.FireError(0, "DownloadFileTask", String.Format("Problem: {0}", ex.Message), "", 0)
                Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Failure
            Else
                componentEvents.FireInformation(0, "DownloadFileTask", String.Format("Problem: {0}", ex.Message), "", 0, False)
                Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Success
            End If
        End Try


        ' Reached only when no exception was caught; the task's result is whatever the base
        ' Execute returns.
        Execute = MyBase.Execute(connections, variableDispenser, componentEvents, log, transaction)

    End Function

    Private Function DownloadFile(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents) As Boolean

        Dim conn As Object = connections(Me._mHttpConnectionManagerName).AcquireConnection(Nothing)
        'attempt to acquire a connection for the super source file
        If conn Is Nothing Then
            Throw New Exception(String.Format("Cannot Acquire HTTP Connection To the File {0}", FileToDownloadURL))

        End If

        Dim localFilePath As String = GetLocalFilePath()

        ' This is the only guard against overwriting, because the download call below always
        ' passes True for overwrite.
        If Not _mOverwriteLocalFile AndAlso IO.File.Exists(localFilePath) Then
            Throw New System.IO.IOException(String.Format("File '{0}' exists and the setting for Overwrite Local File is set to false", localFilePath))

        End If
        Dim uriResult As Uri = Nothing
        Dim cm As ConnectionManager = connections(Me._mHttpConnectionManagerName)
        Dim superSourceFileName As String = Me.GetRemoteFilePath
        If Uri.TryCreate(superSourceFileName, UriKind.Absolute, uriResult) = False Then
            If Not cm Is Nothing Then
                ' The leading slash is removed because Path.Combine returns a rooted second
                ' argument on its own and would drop the base URL.
                If superSourceFileName.StartsWith(PathSeparator) Then
                    superSourceFileName = superSourceFileName.Remove(0, 1)
                End If
                If Not cm.ConnectionString.EndsWith(PathSeparator) Then
                    ' This changes the connection manager's own ConnectionString, so the trailing
                    ' slash stays on it for the rest of the run.
                    cm.ConnectionString = cm.ConnectionString + PathSeparator
                End If

                superSourceFileName = System.IO.Path.Combine(cm.ConnectionString, superSourceFileName)

            End If
        End If

        ' Wraps the acquired connection object and points its ServerURL at the resolved address
        ' instead of the connection manager's URL.
        Dim connection = New Microsoft.SqlServer.Dts.Runtime.HttpClientConnection(conn) With {.ServerURL = superSourceFileName}

        connection.DownloadFile(localFilePath, True)


        ' Success is judged only by the local file existing afterwards, so a file that was already
        ' there and was replaced also counts.
        If IO.File.Exists(localFilePath) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Resolves the download URL from its storage mode. Any mode other than Variable or Expression,
    ''' including Connection_Manager, returns the stored text unchanged.
    ''' </summary>
    Private Function GetRemoteFilePath() As String
        Dim retVal As String
        If _mFileToDownloadUrlStorageValue = Enums.ValueStorageEnum.Variable Then
            retVal = GetVariable(mFileToDownloadURL)

        ElseIf _mFileToDownloadUrlStorageValue = Enums.ValueStorageEnum.Expression Then
            retVal = EvaluateExpression(mFileToDownloadURL, _mVariables).ToString

        Else
            retVal = mFileToDownloadURL
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Evaluates an SSIS expression against the package variables. If evaluation throws, the raw
    ''' expression text is returned instead, so a bad expression becomes a literal value rather than
    ''' an error.
    ''' </summary>
    Private Shared Function EvaluateExpression(ByVal mappedParam As String, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser) As Object
        Dim valPath As Object = Nothing

        Try
            Dim ee = New Microsoft.SqlServer.Dts.Runtime.Wrapper.ExpressionEvaluatorClass With {.Expression = mappedParam}

            ' GetExtendedInterface converts the managed VariableDispenser into the wrapper
            ' interface that the native expression evaluator needs.
            ee.Evaluate(DtsConvert.GetExtendedInterface(variableDispenser), valPath, False)
        Catch
            valPath = mappedParam
        End Try
        Return valPath


    End Function

    ''' <summary>
    ''' Resolves the local destination path. In the Connection_Manager case,
    ''' GetFileConnectionManager returns Nothing when the named manager is missing or not a file
    ''' type.
    ''' </summary>
    Private Function GetLocalFilePath() As String
        Dim retVal As String
        Select Case _mLocalPathStorageValue
            Case Enums.ValueStorageEnum.Expression
                retVal = EvaluateExpression(_mLocalFileValue, _mVariables).ToString
            Case Enums.ValueStorageEnum.Text_Value
                retVal = _mLocalFileValue
            Case Enums.ValueStorageEnum.Variable
                retVal = GetVariable(_mLocalFileValue)
            Case Enums.ValueStorageEnum.Connection_Manager
                retVal = GetFileConnectionManager(_mLocalFileValue)
            Case Else
                retVal = _mLocalFileValue
        End Select
        Return retVal
    End Function

    ''' <summary>
    ''' For a FILE or FLATFILE connection manager, AcquireConnection returns the file path it is
    ''' configured with; any other manager yields Nothing.
    ''' </summary>
    Private Function GetFileConnectionManager(ByVal managerName As String) As String

        If ValidateFileConnectionManager(managerName) Then
            Dim connection As ConnectionManager = _mConnections(managerName)
            Return connection.AcquireConnection(Nothing).ToString()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the manager's FileUsageType property and parses its text case-insensitively into
    ''' DTSFileConnectionUsageType.
    ''' </summary>
    Private Function GetUsageType(ByVal managerName As String) As DTSFileConnectionUsageType
        Dim usageValue As Object
        Dim connection As ConnectionManager = _mConnections(managerName)
        usageValue = connection.Properties("FileUsageType").GetValue(connection)
        Return CType([Enum].Parse(GetType(DTSFileConnectionUsageType), usageValue.ToString, True), DTSFileConnectionUsageType)
    End Function

    ''' <summary>
    ''' Accepts only managers whose CreationName is FILE or FLATFILE. For a name that is not found,
    ''' both the not-found and the wrong-type messages are fired, since the second message runs for
    ''' any non-empty name that did not return True. It uses _mEvents, so it depends on Execute
    ''' having run.
    ''' </summary>
    Private Function ValidateFileConnectionManager(ByVal managerName As String) As Boolean

        Dim acceptableConnectionTypes As String() = {"FILE", "FLATFILE"}
        If Not String.IsNullOrEmpty(managerName) Then
            Dim connection As ConnectionManager = _mConnections(managerName)
            If Not (connection Is Nothing) Then
                If Array.Exists(acceptableConnectionTypes, Function(value As String) connection.CreationName = value) Then
                    Return True
                End If
            Else
                _mEvents.FireInformation(0, "ValidationConnectionIsFileType", "Could not find connection manager " + managerName, "", 0, False)
            End If
            _mEvents.FireInformation(0, "ValidationConnectionIsFileType", "The selected connection manager " + managerName + " is not of type " & String.Join(" or ", acceptableConnectionTypes), "", 0, False)
        Else
            _mEvents.FireInformation(0, "ValidationConnectionIsFileType", "Local ManagerName is null or empty", "", 0, False)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads a variable's value as text under a read lock. A missing variable or a failed lock
    ''' throws, and the Finally releases the lock even if the value is Nothing and ToString throws.
    ''' </summary>
    Private Function GetVariable(ByVal variableName As String) As String
        If _mVariables.Contains(variableName) Then
            Dim lockedVariableCollection As Variables = Nothing
            'lock the variable so that it is hot to change
            _mVariables.LockOneForRead(variableName, lockedVariableCollection)

            If lockedVariableCollection IsNot Nothing Then

                Try
                    Return lockedVariableCollection(variableName).Value.ToString
                Finally
                    lockedVariableCollection.Unlock()
                End Try
            Else
                Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", variableName))
            End If
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", variableName))
        End If
    End Function


    ''' <summary>
    ''' Persistence of the task's settings is delegated to PropertyPersister; the infoEvents
    ''' argument is not passed on when saving.
    ''' </summary>
    Private Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
        PropertyPersister.SaveToXML(Me, doc)
    End Sub

    Private Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
        PropertyPersister.LoadFromXML(Me, node, infoEvents)
    End Sub

End Class
End Namespace
