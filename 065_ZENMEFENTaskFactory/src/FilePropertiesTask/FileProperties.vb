' Defines an Integration Services control-flow task that finds a file path in a package variable
' or a connection manager and copies the file's timestamps, attributes, size, name and, for small
' files, its text content into package variables. Execute resolves the path and then takes one of
' two routes. If the file is missing, it records only existence, name and extension. Otherwise
' SetFileProperties fills the configured variables. Every write goes through SetSingleValue, which
' locks the target variable and converts the value with ConvertValueToType. Execute stores the
' component events in a field so the private helpers can raise messages, so Execute must run
' before those helpers.
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Dts.Runtime
Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports System.IO

Namespace FilePropertiesTask
    ''' <summary>
    ''' File Properties Task class
    ''' </summary>
    <DtsTask( _
     UITypeName:="ZENMEFEN.TaskFactory.FilePropertiesTask.UI.FilePropertiesTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", _
     TaskType:="DTS100", _
     DisplayName:="TF File Properties Task", _
     Description:="Set the properties of a file to user variables", _
     TaskContact:="File Properties Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example", _
     IconResource:="ZENMEFEN.TaskFactory.FileProperties.ico")> _
    <Guid("bb5cfe10-bbbc-49bf-b9ea-028316829546")>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Class FileProperties : Inherits Task : Implements IDTSComponentPersist

        ''' <summary>
        ''' Each of these string fields holds the name of a package variable that receives one file
        ''' property, not the property itself. An empty name makes SetSingleValue skip that
        ''' property, so a user can map only the values they need.
        ''' </summary>
        Private m_FileName As String = String.Empty
        Private m_FileExtension As String = String.Empty
        Private m_CreationTime As String = String.Empty
        Private m_CreationTimeUtc As String = String.Empty
        Private m_LastAccessTimeUtc As String = String.Empty
        Private m_LastAccessTime As String = String.Empty
        Private m_LastWriteTime As String = String.Empty
        Private m_LastWriteTimeUtc As String = String.Empty
        Private m_FileInUse As String = String.Empty
        Private m_Hidden As String = String.Empty
        Private m_Readonly As String = String.Empty
        Private m_Encrypted As String = String.Empty
        Private m_Compressed As String = String.Empty
        Private m_Size As String = String.Empty
        Private m_Content As String = String.Empty
        Private m_Exists As String = String.Empty
        Private m_Archived As String = String.Empty
        ''' <summary>
        ''' Set through StopExecutionOnError. When True, a missing source file raises an error and
        ''' fails the task. When False, it only raises an information event and the task succeeds.
        ''' </summary>
        Private m_TaskOptionIgnoreError As Boolean = False
        ''' <summary>
        ''' Compared in Execute against the exact text "Connection Manager". Any other value,
        ''' including a different case, makes the path come from a variable.
        ''' </summary>
        Private m_sourcetype As String = String.Empty
        ''' <summary>
        ''' Either a variable name or a connection manager name, depending on m_sourcetype. Both
        ''' path lookups and the missing-file messages use it.
        ''' </summary>
        Private m_sourcenameorvar As String = String.Empty
        ''' <summary>
        ''' Captured at the start of Execute. SetSingleValue, ConvertValueToType and
        ''' SetFileProperties call through it, so calling them before Execute would dereference
        ''' Nothing.
        ''' </summary>
        Private m_ComponentEvents As IDTSComponentEvents = Nothing
        ''' <summary>
        ''' File size limit in bytes for reading content. SetFileProperties reads content only when
        ''' the length is strictly below this, so a file of exactly 51200 bytes is skipped.
        ''' </summary>
        Const Max_Content_Size = 51200

        ''' <summary>
        ''' Name of the variable that receives FileInfo.Name, or Path.GetFileName of the path when
        ''' the file is missing, for example "report.csv" from "C:\in\report.csv".
        ''' </summary>
        <TaskProperty()>
        Public Property File_FileName() As String
            Get
                Return m_FileName

            End Get
            Set(ByVal value As String)
                m_FileName = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the variable that receives the extension including its leading dot, for example
        ''' ".csv". This is also set when the file is missing.
        ''' </summary>
        <TaskProperty()>
        Public Property File_Extension() As String
            Get
                Return m_FileExtension
            End Get
            Set(ByVal value As String)
                m_FileExtension = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_CreationTime() As String
            Get
                Return m_CreationTime
            End Get
            Set(ByVal value As String)
                m_CreationTime = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_CreationTimeUtc() As String
            Get
                Return m_CreationTimeUtc
            End Get
            Set(ByVal value As String)
                m_CreationTimeUtc = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_LastAccessTimeUtc() As String
            Get
                Return m_LastAccessTimeUtc
            End Get
            Set(ByVal value As String)
                m_LastAccessTimeUtc = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_LastAccessTime() As String
            Get
                Return m_LastAccessTime
            End Get
            Set(ByVal value As String)
                m_LastAccessTime = value
            End Set
        End Property
        <TaskProperty()>
        Public Property File_LastWriteTime() As String
            Get
                Return m_LastWriteTime
            End Get
            Set(ByVal value As String)
                m_LastWriteTime = value
            End Set
        End Property


        <TaskProperty()>
        Public Property File_LastWriteTimeUtc() As String
            Get
                Return m_LastWriteTimeUtc
            End Get
            Set(ByVal value As String)
                m_LastWriteTimeUtc = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the variable that receives the result of CheckForOpenFile: True when the file
        ''' could not be opened and locked for reading.
        ''' </summary>
        <TaskProperty()>
        Public Property File_FileInUse() As String
            Get
                Return m_FileInUse
            End Get
            Set(ByVal value As String)
                m_FileInUse = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_Hidden() As String
            Get
                Return m_Hidden
            End Get
            Set(ByVal value As String)
                m_Hidden = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_Readonly() As String
            Get
                Return m_Readonly
            End Get
            Set(ByVal value As String)
                m_Readonly = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_Encrypted() As String
            Get
                Return m_Encrypted
            End Get
            Set(ByVal value As String)
                m_Encrypted = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_Compressed() As String
            Get
                Return m_Compressed
            End Get
            Set(ByVal value As String)
                m_Compressed = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_Archived() As String
            Get
                Return m_Archived
            End Get
            Set(ByVal value As String)
                m_Archived = value
            End Set
        End Property

        <TaskProperty()>
        Public Property File_Exists() As String
            Get
                Return m_Exists
            End Get
            Set(ByVal value As String)
                m_Exists = value
            End Set
        End Property


        ''' <summary>
        ''' Name of the variable that receives the file's text. It is filled only for files under
        ''' Max_Content_Size bytes.
        ''' </summary>
        <TaskProperty()>
        Public Property File_Content() As String
            Get
                Return m_Content
            End Get
            Set(ByVal value As String)
                m_Content = value
            End Set
        End Property

        ''' <summary>
        ''' Name of the variable that receives FileInfo.Length, a Long. ConvertValueToType narrows
        ''' it if the variable is Int16 or Int32.
        ''' </summary>
        <TaskProperty()>
        Public Property File_Size() As String
            Get
                Return m_Size
            End Get
            Set(ByVal value As String)
                m_Size = value
            End Set
        End Property

        ''' <summary>
        ''' Despite its name, this property reads and writes m_TaskOptionIgnoreError. True means a
        ''' missing file fails the task.
        ''' </summary>
        <TaskProperty()>
        Public Property StopExecutionOnError() As Boolean
            Get
                Return m_TaskOptionIgnoreError
            End Get
            Set(ByVal value As Boolean)
                m_TaskOptionIgnoreError = value
            End Set
        End Property

        <TaskProperty()>
        Public Property SelectedSourceType() As String
            Get
                Return m_sourcetype
            End Get
            Set(ByVal value As String)
                m_sourcetype = value
            End Set
        End Property

        <TaskProperty()>
        Public Property SelectedVariableOrConnectionManager() As String
            Get
                Return m_sourcenameorvar
            End Get
            Set(ByVal value As String)
                m_sourcenameorvar = value
            End Set
        End Property

#Region "IDTSComponentPersist Members"
        ''' <summary>
        ''' Saving and loading of all properties is handed to PropertyPersister with this task
        ''' instance. Adding a TaskProperty here therefore needs no change in these two methods.
        ''' </summary>
        Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal componentEvents As Dts.Runtime.IDTSInfoEvents) Implements Dts.Runtime.IDTSComponentPersist.SaveToXML
            Dim taskNode As System.Xml.XmlElement = PropertyPersister.SaveToXML(Me, doc)
        End Sub


        Public Sub LoadFromXML(ByVal node As Xml.XmlElement, ByVal componentEvents As Dts.Runtime.IDTSInfoEvents) Implements Dts.Runtime.IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, componentEvents)
        End Sub
#End Region


        ''' <summary>
        ''' Runs in three stages: resolve the path, test for existence, then write variables. Any
        ''' exception thrown along the way, including those from the path lookups or from the
        ''' attribute checks that SetFileProperties evaluates before calling SetSingleValue, is
        ''' caught below. It is reported with its full text, and the task fails.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult

            Try
                'assign component events for private method usage
                m_ComponentEvents = componentEvents

                Dim SourceFilePath As String

                ' A connection manager's connection string is used directly as the file path.
                ' Every other source type reads the value of the named variable.
                If (m_sourcetype = "Connection Manager") Then
                    SourceFilePath = GetFilePathFromConnectionManager(connections)
                Else
                    SourceFilePath = GetFilePathFromVariable(variableDispenser)
                End If

                'check to see if file exists
                If File.Exists(SourceFilePath) = False Then
                    ' Runs before the flag is tested, so the existence, name and extension
                    ' variables are written even when the task then fails.
                    SetExistValue(SourceFilePath, variableDispenser)

                    If m_TaskOptionIgnoreError = True Then
                        componentEvents.FireError(0, "FilePropertiesTask.Execute", String.Format("Could not find the file {0}. The source path was defined in a {1} named '{2}'.", SourceFilePath, m_sourcetype, m_sourcenameorvar), String.Empty, 0)
                        Return Dts.Runtime.DTSExecResult.Failure
                    Else
                        componentEvents.FireInformation(0, "FilePropertiesTask.Execute", String.Format("Could not find the file {0}. The source path was defined in a {1} named '{2}'.", SourceFilePath, m_sourcetype, m_sourcenameorvar), String.Empty, 0, False)
                        Return Dts.Runtime.DTSExecResult.Success
                    End If


                Else
                    ' Reached only when File.Exists was True at the moment of the check. The
                    ' content branch in SetFileProperties tests existence again because the file
                    ' can vanish in between.
                    SetFileProperties(SourceFilePath, variableDispenser)
                End If
            Catch ex As Exception
                componentEvents.FireError(0, "FilePropertiesTask.Execute", ex.ToString, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try

            ' Reached only after SetFileProperties returns without throwing. Failures inside
            ' individual variable writes are warnings, not failures.
            Return DTSExecResult.Success
        End Function

        'set file properties
        Private Sub SetFileProperties(ByVal filePath As String, ByVal variableDispenser As VariableDispenser)
            Dim sourceFileInfo As New FileInfo(filePath)

            ' Each property value is computed here, before SetSingleValue's Try. An exception from
            ' FileInfo or a Check function therefore ends the whole method, and Execute turns it
            ' into a failure.
            SetSingleValue("File_CreationTime", m_CreationTime, sourceFileInfo.CreationTime, variableDispenser)
            SetSingleValue("File_CreationTimeUtc", m_CreationTimeUtc, sourceFileInfo.CreationTimeUtc, variableDispenser)
            SetSingleValue("File_Extension", m_FileExtension, sourceFileInfo.Extension, variableDispenser)
            SetSingleValue("File_FileInUse", m_FileInUse, CheckForOpenFile(filePath), variableDispenser)
            SetSingleValue("File_FileName", m_FileName, sourceFileInfo.Name, variableDispenser)
            SetSingleValue("File_Hidden", m_Hidden, CheckIfHidden(filePath), variableDispenser)
            SetSingleValue("File_LastAccessTime", m_LastAccessTime, sourceFileInfo.LastAccessTime, variableDispenser)
            SetSingleValue("File_LastAccessTimeUtc", m_LastAccessTimeUtc, sourceFileInfo.LastAccessTimeUtc, variableDispenser)
            SetSingleValue("File_LastWriteTime", m_LastWriteTime, sourceFileInfo.LastWriteTime, variableDispenser)
            SetSingleValue("File_LastWriteTimeUtc", m_LastWriteTimeUtc, sourceFileInfo.LastWriteTimeUtc, variableDispenser)
            ' IsReadOnly comes from FileInfo, while the hidden, compressed, archive and encrypted
            ' flags come from separate File.GetAttributes calls.
            SetSingleValue("File_Readonly", m_Readonly, sourceFileInfo.IsReadOnly, variableDispenser)
            SetSingleValue("File_Compressed", m_Compressed, CheckIfCompressed(filePath), variableDispenser)
            SetSingleValue("File_Archived", m_Archived, CheckIfArchive(filePath), variableDispenser)
            SetSingleValue("File_Encrypted", m_Encrypted, CheckIfEncrypted(filePath), variableDispenser)
            SetSingleValue("File_Size", m_Size, sourceFileInfo.Length, variableDispenser)

            ' The file is read only when a content variable is named, so unmapped content never
            ' costs a read.
            If m_Content.Length > 0 Then
                If IO.File.Exists(filePath) AndAlso sourceFileInfo.Length < Max_Content_Size Then
                    'get file contents by calling shared method
                    SetSingleValue("File_Content", m_Content, SharedMethods.GetFileContent(filePath), variableDispenser)
                Else
                    ' Also reached when the file no longer exists at this point, not only when it
                    ' is too large.
                    m_ComponentEvents.FireInformation(0, "Execute", "File contents property " & m_Content & " was not set because " & sourceFileInfo.Name & " is larger than 50 MB", String.Empty, 0, False)
                End If
            End If
            ' Written last, so the flag reflects existence after all other reads were done.
            SetSingleValue("File_Exists", m_Exists, File.Exists(filePath), variableDispenser)

        End Sub

        'set file exists variable only if file doesn't exist
        Private Sub SetExistValue(ByVal filePath As String, ByVal variableDispenser As VariableDispenser)
            ' Only path-derived values can be produced without the file. This always writes False
            ' for existence, and name and extension come from the path string. For example
            ' "D:\x\a.txt" gives "a.txt" and ".txt".
            SetSingleValue("File_Exists", m_Exists, File.Exists(filePath), variableDispenser)
            SetSingleValue("File_Extension", m_FileExtension, Path.GetExtension(filePath), variableDispenser)
            SetSingleValue("File_FileName", m_FileName, Path.GetFileName(filePath), variableDispenser)
        End Sub

        ''' <summary>
        ''' Parameter is only the label used in the warning, while ParameterVal is the variable
        ''' name. Nothing is written when the name is empty or the variable is not in the dispenser,
        ''' and no message is raised in that case.
        ''' </summary>
        Private Sub SetSingleValue(ByVal Parameter As String, ByVal ParameterVal As String, ByVal value As Object, variableDispenser As VariableDispenser)
            Try
                If Not String.IsNullOrEmpty(ParameterVal) Then
                    Select Case True
                        Case variableDispenser.Contains(ParameterVal)
                            Dim dispenser As Variables = Nothing
                            ' The variable is locked for write only for the assignment. The
                            ' Finally releases the lock even when the conversion throws.
                            variableDispenser.LockOneForWrite(ParameterVal, dispenser)
                            Try
                                dispenser(ParameterVal).Value = ConvertValueToType(dispenser(ParameterVal).DataType, value)
                            Finally
                                dispenser.Unlock()
                            End Try

                    End Select
                End If

            Catch ex As Exception
                ' Conversion or lock errors, such as a size too large for an Int16 variable,
                ' become warnings. The remaining properties are still written.
                m_ComponentEvents.FireWarning(0, "FileProperties.SetSingleValue", "Could not set " & Parameter & " because of error " & ex.Message, "", 0)
            End Try
        End Sub

        'convert value to proper type
        Private Function ConvertValueToType(ByVal dataType As TypeCode, ByVal value As Object) As Object
            Dim return_value As Object
            ' Logs each value before conversion. The final True lets the information event fire
            ' again for each call.
            m_ComponentEvents.FireInformation(0, "ConvertValueToType", String.Format("Value = {0}", value), String.Empty, 0, True)
            Select Case True
                Case dataType = TypeCode.Int16
                    ' Convert.ToInt16 throws OverflowException above 32767. A 40000-byte file size
                    ' mapped to an Int16 variable therefore ends as a warning from SetSingleValue.
                    return_value = Convert.ToInt16(value)
                Case dataType = TypeCode.Int32
                    return_value = Convert.ToInt32(value)
                Case dataType = TypeCode.Int64
                    return_value = Convert.ToInt64(value)
                Case dataType = TypeCode.Single
                    return_value = Convert.ToSingle(value)
                Case dataType = TypeCode.Double
                    return_value = Convert.ToDouble(value)
                Case dataType = TypeCode.Boolean
                    return_value = Convert.ToBoolean(value)
                Case dataType = TypeCode.Byte
                    return_value = Convert.ToByte(value)
                Case dataType = TypeCode.DateTime
                    ' Works for the DateTime timestamps unchanged. Converting the Long size or a
                    ' Boolean to DateTime throws, which SetSingleValue reports as a warning.
                    return_value = Convert.ToDateTime(value)
                Case dataType = TypeCode.String
                    return_value = Convert.ToString(value)
                ' Any other type receives the value as it was passed, without
                ' conversion.
                Case Else
                    ' Types such as Object, Decimal or UInt64 receive the raw value. Any type
                    ' mismatch then surfaces when the variable's Value is assigned.
                    return_value = value
            End Select

            Return return_value
        End Function

        Private Shared Function CheckIfHidden(ByVal filePath As String) As Boolean
            Dim isHidden As Boolean
            Dim fattributes As FileAttributes = File.GetAttributes(filePath)
            ' Masks the single Hidden bit so that other attributes set on the file, such as
            ' ReadOnly, do not affect the result.
            isHidden = (fattributes And FileAttributes.Hidden) = FileAttributes.Hidden
            Return isHidden
        End Function

        Private Shared Function CheckIfCompressed(ByVal filePath As String) As Boolean
            Dim isCompressed As Boolean
            Dim fattributes As FileAttributes = File.GetAttributes(filePath)
            isCompressed = (fattributes And FileAttributes.Compressed) = FileAttributes.Compressed
            Return isCompressed
        End Function

        ''' <summary>
        ''' Unlike the other attribute checks, any exception here yields False instead of
        ''' propagating to Execute.
        ''' </summary>
        Private Shared Function CheckIfArchive(ByVal filePath As String) As Boolean
            Dim isArchived As Boolean
            Try
                Dim fattributes As FileAttributes = File.GetAttributes(filePath)
                isArchived = (fattributes And FileAttributes.Archive) = FileAttributes.Archive
            Catch
                isArchived = False
            End Try
            Return isArchived
        End Function

        Private Shared Function CheckIfEncrypted(ByVal filePath As String) As Boolean
            Dim isEncrypted As Boolean
            Dim fattributes As FileAttributes = File.GetAttributes(filePath)
            isEncrypted = (fattributes And FileAttributes.Encrypted) = FileAttributes.Encrypted
            Return isEncrypted
        End Function


        ''' <summary>
        ''' Opens the file for reading while allowing only other readers. If another process holds
        ''' it for writing, the open or the Lock throws IOException and the result is True. Other
        ''' exception types, such as access denied, are not caught here and fail Execute.
        ''' </summary>
        Private Shared Function CheckForOpenFile(ByVal filePath As String) As Boolean
            Dim openFile As Boolean = True
            Dim theStream As System.IO.FileStream = Nothing
            Try
                theStream = New System.IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                ' Locking the whole length and immediately unlocking detects a region already
                ' locked by another process without keeping any lock.
                theStream.Lock(0, theStream.Length)
                theStream.Unlock(0, theStream.Length)
                openFile = False
            Catch ex As System.IO.IOException
                openFile = True
            Finally
                ' The stream is closed on every path so the check itself never leaves the file
                ' held open.
                If Not theStream Is Nothing Then
                    theStream.Close()
                End If
            End Try
            Return openFile
        End Function


        ''' <summary>
        ''' Takes the variable's value as text through ToString, so a non-string variable still
        ''' yields a path string. The read lock is released right after the value is copied.
        ''' </summary>
        Private Function GetFilePathFromVariable(variableDispenser As Dts.Runtime.VariableDispenser) As String
            If variableDispenser.Contains(m_sourcenameorvar) Then
                Dim dispenser As Variables = Nothing
                variableDispenser.LockOneForRead(m_sourcenameorvar, dispenser)
                If Not dispenser Is Nothing Then
                    Dim filePath As String = dispenser(m_sourcenameorvar).Value.ToString()
                    dispenser.Unlock()
                    Return filePath
                Else
                    Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", m_sourcenameorvar))
                End If
            Else
                Throw New Exception(String.Format("Variable '{0}' does not exist", m_sourcenameorvar))
            End If
        End Function

        ''' <summary>
        ''' Looks up the connection manager by name, and its ConnectionString is returned as the
        ''' path.
        ''' </summary>
        Private Function GetFilePathFromConnectionManager(connections As Dts.Runtime.Connections) As String
            If connections.Contains(m_sourcenameorvar) Then
                Return connections(m_sourcenameorvar).ConnectionString
            Else
                Throw New Exception(String.Format("Could not retrieve the connection string for connection manager '{0}'", m_sourcenameorvar))
            End If
        End Function

        ''' <summary>
        ''' Always returns True whatever the outcome of Execute.
        ''' </summary>
        Public Overrides ReadOnly Property ExecutionValue As Object
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Checks only that both source settings are non-empty. Whether the variable or connection
        ''' manager exists, and whether the file exists, are checked only at execution time.
        ''' </summary>
        Public Overrides Function Validate(connections As Dts.Runtime.Connections, variableDispenser As Dts.Runtime.VariableDispenser, componentEvents As Dts.Runtime.IDTSComponentEvents, log As Dts.Runtime.IDTSLogging) As Dts.Runtime.DTSExecResult

            If m_sourcetype.Length = 0 Then
                componentEvents.FireError(0, "FilePropertiesTask.Validate", "The source path type (variable / connection manager) must be configured", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            If m_sourcenameorvar.Length = 0 Then
                ' The second placeholder is always empty here because this branch runs only when
                ' m_sourcenameorvar has length zero.
                componentEvents.FireError(0, "FilePropertiesTask.Validate", String.Format("The {0} '{1}' must be configured", m_sourcetype, m_sourcenameorvar), String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            Return DTSExecResult.Success

        End Function

    End Class


End Namespace
