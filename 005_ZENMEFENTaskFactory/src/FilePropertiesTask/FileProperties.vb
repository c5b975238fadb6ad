' An SSIS control-flow task that resolves a file path from a package variable or from a connection
' manager's connection string, then writes facts about that file (name, extension, times,
' attributes, size, in-use state, optional content, existence) into package variables. Each File_
' property holds the name of the variable that receives one fact; an empty or unknown name means
' that fact is skipped. Execute picks the path source; a missing file gets only existence,
' extension and name written, otherwise SetPropertyValues gathers every fact and passes each
' through SetSingleValue, which locks the variable for write and converts the value to the
' variable's data type. Validate checks only that the source settings are filled in, and XML
' persistence is handed to PropertyPersister.
Imports System.IO
Imports System.ComponentModel

Namespace FilePropertiesTask
''' <summary>
''' The DtsTask attribute registers the display name, editor UI type, icon and task type taken from
''' Constants; EditorBrowsable Never hides the class from editor member lists.
''' </summary>
<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<System.Runtime.InteropServices.Guid("bb5cfe10-bbbc-49bf-b9ea-028316829546")> _
 <Microsoft.SqlServer.Dts.Runtime.DtsTask(DisplayName:="TF File Properties Task", Description:="Set the properties of a file to user variables", UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION, TaskContact:="File Properties Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example", IconResource:=Constants.ICON_FILE, TaskType:=Constants.TASK_TYPE)> _
Public Class FileProperties
    Inherits Microsoft.SqlServer.Dts.Runtime.Task
    Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist

    ''' <summary>
    ''' Each of these fields stores a variable name, not a file value; String.Empty means the
    ''' matching fact is never written because SetSingleValue skips empty names.
    ''' </summary>
    Private _fileNameProperty As String = String.Empty
    Private _extensionProperty As String = String.Empty
    Private _creationTimeProperty As String = String.Empty
    Private _creationTimeUtcProperty As String = String.Empty
    Private _lastAccessTimeUtcProperty As String = String.Empty
    Private _lastAccessTimeProperty As String = String.Empty
    Private _lastWriteTimeProperty As String = String.Empty
    Private _lastWriteTimeUtcProperty As String = String.Empty
    Private _fileInUseProperty As String = String.Empty
    Private _hiddenProperty As String = String.Empty
    Private _readonlyProperty As String = String.Empty
    Private _encryptedProperty As String = String.Empty
    Private _compressedProperty As String = String.Empty
    Private _filesizeProperty As String = String.Empty
    Private _filecontentProperty As String = String.Empty
    Private _fileexistsProperty As String = String.Empty
    Private _archivedProperty As String = String.Empty
    Private _selectedSourceType As String = String.Empty
    ''' <summary>
    ''' Defaults to False, so a missing file is only reported as information and the task succeeds.
    ''' </summary>
    Private _stopExecutionOnError As Boolean
    Private _selectedVariableOrConnectionManager As String = String.Empty
    ''' <summary>
    ''' Set at the start of Execute; SetPropertyValues, SetSingleValue and ConvertValueToType raise
    ''' events through it, so they must only run after Execute has assigned it.
    ''' </summary>
    Private _events As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents = Nothing

    ''' <summary>
    ''' 50 × 1024 × 1024 = 52428800 bytes; file content is read only for files strictly smaller than
    ''' this.
    ''' </summary>
    Private Const FiftyMb As Integer = 52428800

    <TaskProperty()> _
    Public Property File_FileName() As String
        Get
            Return _fileNameProperty
        End Get
        Set(value As String)
            _fileNameProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Extension() As String
        Get
            Return _extensionProperty
        End Get
        Set(value As String)
            _extensionProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_CreationTime() As String
        Get
            Return _creationTimeProperty
        End Get
        Set(value As String)
            _creationTimeProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_CreationTimeUtc() As String
        Get
            Return _creationTimeUtcProperty
        End Get
        Set(value As String)
            _creationTimeUtcProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_LastAccessTimeUtc() As String
        Get
            Return _lastAccessTimeUtcProperty
        End Get
        Set(value As String)
            _lastAccessTimeUtcProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_LastAccessTime() As String
        Get
            Return _lastAccessTimeProperty
        End Get
        Set(value As String)
            _lastAccessTimeProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_LastWriteTime() As String
        Get
            Return _lastWriteTimeProperty
        End Get
        Set(value As String)
            _lastWriteTimeProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_LastWriteTimeUtc() As String
        Get
            Return _lastWriteTimeUtcProperty
        End Get
        Set(value As String)
            _lastWriteTimeUtcProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_FileInUse() As String
        Get
            Return _fileInUseProperty
        End Get
        Set(value As String)
            _fileInUseProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Hidden() As String
        Get
            Return _hiddenProperty
        End Get
        Set(value As String)
            _hiddenProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Readonly() As String
        Get
            Return _readonlyProperty
        End Get
        Set(value As String)
            _readonlyProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Encrypted() As String
        Get
            Return _encryptedProperty
        End Get
        Set(value As String)
            _encryptedProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Compressed() As String
        Get
            Return _compressedProperty
        End Get
        Set(value As String)
            _compressedProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Archived() As String
        Get
            Return _archivedProperty
        End Get
        Set(value As String)
            _archivedProperty = value
        End Set
    End Property

    ''' <summary>
    ''' The variable named here receives True or False and is written both for present and for
    ''' missing files.
    ''' </summary>
    <TaskProperty()> _
    Public Property File_Exists() As String
        Get
            Return _fileexistsProperty
        End Get
        Set(value As String)
            _fileexistsProperty = value
        End Set
    End Property

    ''' <summary>
    ''' When this is empty the file is never opened for reading its content.
    ''' </summary>
    <TaskProperty()> _
    Public Property File_Content() As String
        Get
            Return _filecontentProperty
        End Get
        Set(value As String)
            _filecontentProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property File_Size() As String
        Get
            Return _filesizeProperty
        End Get
        Set(value As String)
            _filesizeProperty = value
        End Set
    End Property

    <TaskProperty()> _
    Public Property StopExecutionOnError() As Boolean
        Get
            Return _stopExecutionOnError
        End Get
        Set(value As Boolean)
            _stopExecutionOnError = value
        End Set
    End Property

    ''' <summary>
    ''' Validate fails while this is empty; Execute treats anything but the exact connection-manager
    ''' constant as the variable source.
    ''' </summary>
    <TaskProperty()> _
    Public Property SelectedSourceType() As String
        Get
            Return _selectedSourceType
        End Get
        Set(value As String)
            _selectedSourceType = value
        End Set
    End Property

    ''' <summary>
    ''' Interpreted as a variable name or a connection manager name depending on SelectedSourceType.
    ''' </summary>
    <TaskProperty()> _
    Public Property SelectedVariableOrConnectionManager() As String
        Get
            Return _selectedVariableOrConnectionManager
        End Get
        Set(value As String)
            _selectedVariableOrConnectionManager = value
        End Set
    End Property

    Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXml

        ' componentEvents is not passed on save, unlike LoadFromXML.
        PropertyPersister.SaveToXML(Me, doc)
    End Sub

    Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXml

        PropertyPersister.LoadFromXML(Me, node, componentEvents)
    End Sub

    Public Overrides Function Execute(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging, ByVal transaction As Object) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
        Try
            ' Stored first so every helper called below can raise events.
            _events = componentEvents
            Dim pathToFile As String

            ' Case-sensitive match; an unrecognised source type falls through to the variable
            ' lookup.
            If _selectedSourceType = Constants.SOURCE_PATH_TYPE_CONNECTION_MANAGER Then
                pathToFile = GetPathToFileFromConnectionManager(connections)
            Else
                pathToFile = GetPathToFileFromVariables(variableDispenser)
            End If

            ' File.Exists also returns False for a directory path or a path that cannot be
            ' accessed, so those take this branch too.
            If Not System.IO.File.Exists(pathToFile) Then
                ' The existence, extension and name variables are written before the outcome is
                ' decided, so they hold values even when the task then fails.
                SetPropertyValuesForFileThatDoesntExist(pathToFile, variableDispenser)
                ' The same message is raised as an error and Failure when StopExecutionOnError is
                ' set, and as information with Success otherwise.
                If _stopExecutionOnError Then
                    Dim message As String = String.Format("Could not find the file {0}. The source path was defined in a {1} named '{2}'.", pathToFile, _selectedSourceType, _selectedVariableOrConnectionManager)
                    componentEvents.FireError(0, "FilePropertiesTask.Execute", message, String.Empty, 0)
                    Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Failure
                Else
                    Dim message As String = String.Format("Could not find the file {0}. The source path was defined in a {1} named '{2}'.", pathToFile, _selectedSourceType, _selectedVariableOrConnectionManager)
                    componentEvents.FireInformation(0, "FilePropertiesTask.Execute", message, String.Empty, 0, False)
                    Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Success
                End If
            End If

            ' Only reached when the file exists.
            SetPropertyValues(pathToFile, variableDispenser)
        Catch ex As Exception
            ' Catches exceptions from the path lookup and from the attribute and in-use checks,
            ' which run outside SetSingleValue's own handler; any of them fails the task.
            componentEvents.FireError(0, "FilePropertiesTask.Execute", ex.ToString, String.Empty, 0)
            Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Failure
        End Try
        Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Success
    End Function

    ''' <summary>
    ''' Pull all the properties using a class available in the framework
    ''' rather than trying to figure these out from scratch
    ''' </summary>
    Private Sub SetPropertyValues(ByVal pathToFile As String, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser)
        ' Each fact below is passed as a boxed value; the conversion to the variable's type
        ' happens inside SetSingleValue.
        Dim fileInfo As New System.IO.FileInfo(pathToFile)

        SetSingleValue(Constants.PROPERTY_CREATIONTIME, _creationTimeProperty, fileInfo.CreationTime, variableDispenser)
        SetSingleValue(Constants.PROPERTY_CREATIONTIMEUTC, _creationTimeUtcProperty, fileInfo.CreationTimeUtc, variableDispenser)
        SetSingleValue(Constants.PROPERTY_EXTENSION, _extensionProperty, fileInfo.Extension, variableDispenser)
        ' IsFileInUse opens the file itself, separately from FileInfo.
        SetSingleValue(Constants.PROPERTY_FILEINUSE, _fileInUseProperty, IsFileInUse(pathToFile), variableDispenser)
        SetSingleValue(Constants.PROPERTY_FILENAME, _fileNameProperty, fileInfo.Name, variableDispenser)

        ' The attribute checks each call File.GetAttributes on their own; only IsFileArchived
        ' swallows errors, the others propagate to Execute.
        SetSingleValue(Constants.PROPERTY_HIDDEN, _hiddenProperty, IsFileHidden(pathToFile), variableDispenser)
        SetSingleValue(Constants.PROPERTY_LASTACCESSTIME, _lastAccessTimeProperty, fileInfo.LastAccessTime, variableDispenser)
        SetSingleValue(Constants.PROPERTY_LASTACCESSTIMEUTC, _lastAccessTimeUtcProperty, fileInfo.LastAccessTimeUtc, variableDispenser)
        SetSingleValue(Constants.PROPERTY_LASTWRITETIME, _lastWriteTimeProperty, fileInfo.LastWriteTime, variableDispenser)
        SetSingleValue(Constants.PROPERTY_LASTWRITETIMEUTC, _lastWriteTimeUtcProperty, fileInfo.LastWriteTimeUtc, variableDispenser)

        SetSingleValue(Constants.PROPERTY_READONLY, _readonlyProperty, fileInfo.IsReadOnly, variableDispenser)
        SetSingleValue(Constants.PROPERTY_COMPRESSED, _compressedProperty, IsFileCompressed(pathToFile), variableDispenser)
        SetSingleValue(Constants.PROPERTY_ARCHIVED, _archivedProperty, IsFileArchived(pathToFile), variableDispenser)
        SetSingleValue(Constants.PROPERTY_ENCRYPTED, _encryptedProperty, IsFileEncrypted(pathToFile), variableDispenser)
        ' Length is a Long in bytes; a target variable of Int32 type overflows above
        ' Int32.MaxValue, and SetSingleValue turns that into a warning.
        SetSingleValue(Constants.PROPERTY_FILESIZE, _filesizeProperty, fileInfo.Length, variableDispenser)

        If _filecontentProperty.Length > 0 Then     'only bother getting if we need
            ' Strict less-than: a file of exactly 52428800 bytes is not read and gets the
            ' information message instead.
            If System.IO.File.Exists(pathToFile) AndAlso fileInfo.Length < FiftyMb Then
                SetSingleValue(Constants.PROPERTY_FILECONTENT, _filecontentProperty, SharedMethods.GetFileContent(pathToFile), variableDispenser)
            Else
                _events.FireInformation(0, "Execute", "File contents property " & _filecontentProperty & " was not set because " & fileInfo.Name & " is larger than 50 MB", String.Empty, 0, False)
            End If
        End If

        ' Existence is checked again here, so it is True unless the file vanished after Execute's
        ' check.
        SetSingleValue(Constants.PROPERTY_FILEEXISTS, _fileexistsProperty, System.IO.File.Exists(pathToFile), variableDispenser)

    End Sub

    ''' <summary>
    ''' Set the appropriate values for the case when the file doesn't exist
    ''' </summary>
    Private Sub SetPropertyValuesForFileThatDoesntExist(ByVal pathToFile As String, _
                                                        ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser)
        ' Only these three facts are written; every other configured variable keeps its previous
        ' value. For a path of C:\in\data.csv the extension is .csv and the name is data.csv, both
        ' taken from the path string alone.
        SetSingleValue(Constants.PROPERTY_FILEEXISTS, _fileexistsProperty, System.IO.File.Exists(pathToFile), variableDispenser)
        SetSingleValue(Constants.PROPERTY_EXTENSION, _extensionProperty, Path.GetExtension(pathToFile), variableDispenser)
        SetSingleValue(Constants.PROPERTY_FILENAME, _fileNameProperty, Path.GetFileName(pathToFile), variableDispenser)
    End Sub

    ''' <summary>
    ''' Set a single value
    ''' </summary>
    Private Sub SetSingleValue( _
        ByVal propertyName As String, _
        ByVal variableName As String, _
        ByVal value As Object, _
        ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser)

        ' Any failure here, including a lock error or a conversion error, becomes a warning, so
        ' one bad variable does not fail the task.
        Try
            ' Empty names and names the dispenser does not know are skipped silently.
            If Not String.IsNullOrEmpty(variableName) AndAlso variableDispenser.Contains(variableName) Then
                Dim variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
                variableDispenser.LockOneForWrite(variableName, variables)
                Try
                    ' The variable's declared DataType decides the conversion, e.g. a DateTime
                    ' fact sent to a String variable becomes text, and True sent to an Int32
                    ' variable becomes 1.
                    variables(variableName).Value = ConvertValueToType(variables(variableName).DataType, value)
                Finally
                    ' The unlock sits in Finally so the write lock is released even when the
                    ' conversion throws.
                    variables.Unlock()
                End Try
            End If
        Catch ex As Exception
            _events.FireWarning(0, "FileProperties.SetSingleValue", "Could not set " & propertyName & " because of error " & ex.Message, "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' Convert full object to the type that we actually need
    ''' </summary>
    Private Function ConvertValueToType(ByVal type As TypeCode, ByVal value As Object) As Object
        Dim success As Boolean = True
        ' Every value is logged as an information event before conversion.
        _events.FireInformation(0, "ConvertValueToType", String.Format("Value = {0}", value), String.Empty, 0, success)
        ' A value that cannot be converted, such as an extension text sent to an Int32 variable,
        ' throws here and SetSingleValue reports it as a warning.
        If type = TypeCode.Int16 Then
            Return Convert.ToInt16(value)
        ElseIf type = TypeCode.Int32 Then
            Return Convert.ToInt32(value)
        ElseIf type = TypeCode.Int64 Then
            Return Convert.ToInt64(value)
        ElseIf type = TypeCode.Single Then
            Return Convert.ToSingle(value)
        ElseIf type = TypeCode.Double Then
            Return Convert.ToDouble(value)
        ElseIf type = TypeCode.Boolean Then
            Return Convert.ToBoolean(value)
        ElseIf type = TypeCode.Byte Then
            Return Convert.ToByte(value)
        ElseIf type = TypeCode.DateTime Then
            Return Convert.ToDateTime(value)
        ElseIf type = TypeCode.String Then
            Return Convert.ToString(value)
        Else
            ' Types not listed, such as Object, receive the value unchanged.
            Return value
        End If
    End Function

#Region "Private file helper functions"

    ''' <summary>
    ''' Decide whether file is hidden or not
    ''' </summary>
    ''' <param name="fileName">Path and name of the file in question</param>
    ''' <returns>True if file has the hidden attribute, False otherwise</returns>
    Private Shared Function IsFileHidden(ByVal fileName As String) As Boolean
        ' Bitmask test: true when the Hidden bit is set among the file's attributes; GetAttributes
        ' throws for a missing file.
        Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(fileName)
        ' Return boolean expression
        Return ((attr And System.IO.FileAttributes.Hidden) = System.IO.FileAttributes.Hidden)
    End Function

    ''' <summary>
    ''' Decide whether a file is compressed or not
    ''' </summary>
    ''' <param name="fileName">Path and name of the file in question</param>
    ''' <returns>True if file has the compress attribute, False otherwise</returns>
    Private Shared Function IsFileCompressed(ByVal fileName As String) As Boolean
        Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(fileName)
        ' Return boolean expression
        Return ((attr And System.IO.FileAttributes.Compressed) = System.IO.FileAttributes.Compressed)
    End Function

    ''' <summary>
    ''' Decide whether a file has been archived
    ''' </summary>
    ''' <param name="fileName">Path and name of the file in question</param>
    ''' <returns>True if file has the Archived attribute, False otherwise</returns>
    Private Shared Function IsFileArchived(ByVal fileName As String) As Boolean
        ' Unlike the other attribute checks, any error here yields False instead of propagating.
        Dim attr As System.IO.FileAttributes
        Try
            attr = System.IO.File.GetAttributes(fileName)
            ' Return boolean expression
            Return ((attr And System.IO.FileAttributes.Archive) = System.IO.FileAttributes.Archive)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Decide whether a file is encrypted or not
    ''' </summary>
    ''' <param name="fileName">Path and name of the file in question</param>
    ''' <returns>True if file has the Encrypted attribute, False otherwise</returns>
    Private Shared Function IsFileEncrypted(ByVal fileName As String) As Boolean
        Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(fileName)
        ' Return boolean expression
        Return ((attr And System.IO.FileAttributes.Encrypted) = System.IO.FileAttributes.Encrypted)
    End Function

    ''' <summary>
    ''' Decide whether a file is in use or not
    ''' </summary>
    ''' <param name="fileName">Path and name of the file in question</param>
    ''' <returns>True if file is currently open, False otherwise</returns>
    Private Shared Function IsFileInUse(ByVal fileName As String) As Boolean
        Dim fileStreamRef As System.IO.FileStream = Nothing
        Try
            ' FileShare.Read makes the open fail with IOException when another process has the
            ' file open for writing, which is reported as in use.
            fileStreamRef = New System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            ' Locking and immediately unlocking the whole length throws IOException if another
            ' process holds a region lock.
            fileStreamRef.Lock(0, fileStreamRef.Length)
            fileStreamRef.Unlock(0, fileStreamRef.Length)
            Return (False)
        Catch IOEx As System.IO.IOException
            Return (True)
        Finally
            ' The stream is closed on every path, including after True is returned.
            If fileStreamRef IsNot Nothing Then
                fileStreamRef.Close()
            End If
        End Try
    End Function

#End Region

#Region "Private methods for other functions"

    Private Function GetPathToFileFromVariables(ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser) As String
        ' A missing variable throws, which Execute turns into Failure.
        If variableDispenser.Contains(_selectedVariableOrConnectionManager) Then
            Dim variables As Microsoft.SqlServer.Dts.Runtime.Variables = Nothing
            variableDispenser.LockOneForRead(Me._selectedVariableOrConnectionManager, variables)
            If variables IsNot Nothing Then
                ' The variable's value is converted to text, so a non-string variable still yields
                ' a path string.
                Dim result As String = variables(_selectedVariableOrConnectionManager).Value.ToString
                variables.Unlock()
                Return result
            Else
                Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", _selectedVariableOrConnectionManager))
            End If
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", _selectedVariableOrConnectionManager))
        End If
    End Function

    Private Function GetPathToFileFromConnectionManager(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections) As String
        If connections.Contains(_selectedVariableOrConnectionManager) Then
            ' The connection string itself is used as the file path, as with a File connection
            ' manager whose connection string is the path.
            Return connections(_selectedVariableOrConnectionManager).ConnectionString
        Else
            Throw New Exception(String.Format("Could not retrieve the connection string for connection manager '{0}'", _selectedVariableOrConnectionManager))
        End If
    End Function

#End Region

    Public Overrides ReadOnly Property ExecutionValue() As Object
        Get
            ' Always True, whatever Execute returned.
            Return True
        End Get
    End Property

    Public Overrides Function Validate(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, _
                                       ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, _
                                       ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, _
                                       ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
        ' Only checks that both source settings are filled in; whether the variable, connection
        ' manager or file exists is first checked at execution time.
        If _selectedSourceType.Length = 0 Then
            componentEvents.FireError(0, "FilePropertiesTask.Validate", "The source path type (variable / connection manager) must be configured", String.Empty, 0)
            Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Failure
        ElseIf _selectedVariableOrConnectionManager.Length = 0 Then
            ' The name inserted here is empty, so the text reads, for example, The Variable ''
            ' must be configured.
            componentEvents.FireError(0, "FilePropertiesTask.Validate", _
                                      String.Format("The {0} '{1}' must be configured", _selectedSourceType, _selectedVariableOrConnectionManager), _
                                      String.Empty, 0)
            Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Failure
        Else
            Return Microsoft.SqlServer.Dts.Runtime.DTSExecResult.Success
        End If

    End Function

End Class
End Namespace
