' Implements a SQL Server Integration Services control-flow task that downloads one file over HTTP
' to a local path. Validate checks that a connection manager name, a source value and a local path
' value are all set. Execute resolves both values: literal text, a package variable or an
' expression, and for the local path also a file connection manager. It then calls During, which
' acquires the HTTP connection, places a relative URL under the connection manager's address, and
' downloads. Validate and Execute store what they receive in fields, and the parameterless path
' properties and helpers read those fields, so they work only after one of these calls.
Imports System.ComponentModel

Imports System
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Runtime.InteropServices
Imports ZENMEFEN.TaskFactory.Common
Imports ZENMEFEN.TaskFactory.Common.TaskProperty

Namespace HttpDownloadFileTask
    <DtsTask(DisplayName:="TF Download File Task", _
    TaskType:="DTS100", IconResource:="ZENMEFEN.TaskFactory.HttpDownloadFile.ico", _
    UITypeName:="ZENMEFEN.TaskFactory.HttpDownloadFileTask.UI.HttpDownloadFileTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", _
    TaskContact:="Download File Task;Contoso Tools, Inc; Task Factory (c) 2009 - 2016 Contoso Tools, Inc; http://www.contosotools.example;support@contosotools.example")> _
    Public Class HttpDownloadFileTask
        Inherits Task
        Implements IDTSComponentPersist

#Region " Variables "

        ''' <summary>
        ''' Name of the HTTP connection manager. During uses it as the key into Connections, both to
        ''' acquire the connection object and to read the manager's base address.
        ''' </summary>
        Private _httpManagerName As String
        ''' <summary>
        ''' Separator used to join a relative source URL onto the manager's address: one leading "/"
        ''' is stripped from the URL and one is ensured at the end of the address.
        ''' </summary>
        Private Const prefixChar As String = "/"
        ''' <summary>
        ''' Captured on Validate and Execute so that the connection-manager helpers can look up
        ''' managers without a parameter.
        ''' </summary>
        Private _mainConnections As Connections
        ''' <summary>
        ''' Also captured on Validate and Execute; the path properties read variables and evaluate
        ''' expressions through it.
        ''' </summary>
        Private _mainVariableDispenser As VariableDispenser
        ''' <summary>
        ''' Only Execute sets this field; ValidationConnectionIsFileType raises its information
        ''' messages through it.
        ''' </summary>
        Private _mainComponentEvents As IDTSComponentEvents

#End Region

#Region " Properties "

        <Category("General"), Description("The http connector associated with the task"), TaskProperty()>
        Property HttpConnectionManagerName As String
            Get
                Return _httpManagerName
            End Get
            Set(value As String)
                _httpManagerName = value
            End Set
        End Property

        ''' <summary>
        ''' Read according to FileToDownloadStorageValue. The resolved text may be an absolute URL
        ''' or a path relative to the connection manager's address.
        ''' </summary>
        <Category("General"), Description("File To Download URL"), TaskProperty()>
        Property FileToDownloadURL As String


        ''' <summary>
        ''' Only Variable and Expression change how the source is read; every other value,
        ''' Connection_Manager included, treats FileToDownloadURL as literal text.
        ''' </summary>
        <Category("General"), Description("Setting for the storage location of the path to the download file"), TaskProperty()>
        Property FileToDownloadStorageValue As Enums.ValueStorageEnum = Enums.ValueStorageEnum.Text_Value

        ''' <summary>
        ''' Governs the Catch in Execute. When true, a download exception fails the task; when
        ''' false, it is reported as information and the task returns Success.
        ''' </summary>
        <Category("General"), Description("Set this to true if the package should fail if the Download fails"),
                TaskProperty()>
        Property StopPackageOnFailure As Boolean

        ''' <summary>
        ''' Property to set the where the local path is stored
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        <Category("General"),
        Description("Set where the local file path is stored"),
        TaskProperty()>
        Public Property LocalPathStorageValue As Enums.ValueStorageEnum = Enums.ValueStorageEnum.Text_Value

        ''' <summary>
        ''' Read according to LocalPathStorageValue: a literal path, a variable name, an expression,
        ''' or the name of a FILE or FLATFILE connection manager.
        ''' </summary>
        <Category("General"), Description("The path to the local file"),
        TaskProperty()>
        Property LocalFileValue As String

        ''' <summary>
        ''' Checked only before downloading. When false and the resolved local file already exists,
        ''' During throws; the download call itself always overwrites.
        ''' </summary>
        <Category("General"), Description("Set to true if the local file should be overwritten"),
         TaskProperty()>
        Property OverwriteLocalFile As Boolean = True

#End Region

#Region "Methods"
        ''' <summary>
        ''' Validation looks only at the raw property text. Variables and expressions are not
        ''' resolved here, so a value that resolves to nothing at run time still passes.
        ''' </summary>
        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult

            ' Each check below clears this flag and fires its own error instead of returning at
            ' once, so all missing settings are reported in one pass.
            Dim canConnect As Boolean = True
            _mainConnections = connections
            _mainVariableDispenser = variableDispenser

            '1a. Validate the standard stuff.
            If MyBase.Validate(connections, variableDispenser, componentEvents, log) <> DTSExecResult.Success Then
                componentEvents.FireError(0, "DownloadFileTask", _
                       "Base validation failed", "", 0)
                canConnect = False
            End If

            '1c. Check for connection
            If String.IsNullOrEmpty(_httpManagerName) Then
                componentEvents.FireError(0, "DownloadFileTask", _
                       "An http connection manager is required.", "", 0)
                canConnect = False
            End If

            'Make sure if the source is select that a Source file name is entered.
            If String.IsNullOrEmpty(FileToDownloadURL) Then
                componentEvents.FireError(0, "DownloadFileTask", _
                       "A source file (direct file URL) is required.", "", 0)
                canConnect = False
            End If

            '4c. Check for a destination file
            If String.IsNullOrEmpty(LocalFileValue) Then
                componentEvents.FireError(0, "DownloadFileTask", _
                       "A local path file is required.", "", 0)
                canConnect = False
            End If

            If Not canConnect Then
                Return DTSExecResult.Failure
            End If

            Return DTSExecResult.Success

        End Function

        ''' <summary>
        ''' Returns Success or Failure from the Catch when an exception is thrown inside the Try.
        ''' Otherwise it returns whatever the base Task.Execute returns, whether or not the file was
        ''' found afterwards.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
            Dim fireAgain As Boolean = False
            _mainVariableDispenser = variableDispenser
            _mainConnections = connections
            ' Stored before any path is resolved, because resolving a connection-manager local
            ' path calls ValidationConnectionIsFileType, which reports through this field.
            _mainComponentEvents = componentEvents

            ' Both paths are resolved here, before the Try. An exception while resolving them,
            ' such as a missing variable, leaves Execute without going through the
            ' StopPackageOnFailure handling.
            componentEvents.FireInformation(0, "DownloadFileTask", String.Format("Source File: ""{0}"", Destination File ""{1}""", SourceFilePathExecProperty, LocalFilePathExecProperty), String.Empty, 0, fireAgain)
            Try
                componentEvents.FireInformation(0, "DownloadFileTask", "Prepare variables", String.Empty, 0, fireAgain)

                ' During's Boolean only chooses the information text; a False result does not make
                ' the task fail.
                componentEvents.FireInformation(0, "DownloadFileTask", If(During(connections, variableDispenser, componentEvents), "The file has been downloaded successfully.", "The file has NOT been downloaded."), String.Empty, 0, fireAgain)
            Catch ex As Exception
                If StopPackageOnFailure Then
                    componentEvents.FireError(0, "DownloadFileTask", String.Format("Problem: {0}", ex.Message), "", 0)
                    Return DTSExecResult.Failure
                Else
                    componentEvents.FireInformation(0, "DownloadFileTask", String.Format("Problem: {0}", ex.Message), "", 0, False)

                    Return DTSExecResult.Success
                End If

            End Try
            Return MyBase.Execute(connections, variableDispenser, componentEvents, log, transaction)
        End Function

        ''' <summary>
        ''' Downloads the file and returns whether the local file exists afterwards. It throws when
        ''' the connection cannot be acquired, or when overwriting is disabled and the target
        ''' exists. Exceptions from the HTTP client also propagate to Execute.
        ''' </summary>
        Private Function During(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents) As Boolean
            Dim httpObject As Object = connections(HttpConnectionManagerName).AcquireConnection(Nothing)

            If httpObject Is Nothing Then
                Throw New Exception(String.Format("Cannot Acquire HTTP Connection To the File {0}", FileToDownloadURL))
            End If

            ' The local path is resolved once and reused for the existence check, the download and
            ' the final check.
            Dim localFileCanonicalisedPath As String = LocalFilePathExecProperty

            If Not OverwriteLocalFile Then
                If File.Exists(localFileCanonicalisedPath) Then
                    Throw New IOException(String.Format("File '{0}' exists and the setting for Overwrite Local File is set to false", localFileCanonicalisedPath))
                End If
            End If


            'Need to correctly construct the server URL
            Dim httpUri As Uri = Nothing
            Dim httpConnectionManager As ConnectionManager = connections.Item(HttpConnectionManagerName)
            Dim urlEventuallyDownloaded As String = SourceFilePathExecProperty
            If Not Uri.TryCreate(urlEventuallyDownloaded, UriKind.Absolute, httpUri) AndAlso httpConnectionManager IsNot Nothing Then
                'The source URL is not a valid absolute URL, therefore go down the Connection Manager path (partial URI)
                If urlEventuallyDownloaded.StartsWith(prefixChar) Then urlEventuallyDownloaded = urlEventuallyDownloaded.Remove(0, 1)
                ' The trailing "/" is written back to the connection manager's own
                ' ConnectionString, so the manager keeps the amended value.
                If Not httpConnectionManager.ConnectionString.EndsWith(prefixChar) Then httpConnectionManager.ConnectionString = httpConnectionManager.ConnectionString & prefixChar
                urlEventuallyDownloaded = Path.Combine(httpConnectionManager.ConnectionString, urlEventuallyDownloaded)
            End If


            'Causes an exception if HttpClientConnection doesn't recognise the partial URL (not a absolute URL)
            Dim downloadClient As HttpClientConnection = New HttpClientConnection(httpObject) With {.ServerURL = urlEventuallyDownloaded}
            ' The second argument lets the client overwrite, so the OverwriteLocalFile check above
            ' is the only guard against replacing an existing file.
            downloadClient.DownloadFile(localFileCanonicalisedPath, True) 'Will automatically overwrite the local file

            ' Success is judged only by the file being present afterwards.
            If File.Exists(localFileCanonicalisedPath) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Variable reads the named package variable. Expression evaluates the text, falling back
        ''' to the raw text if evaluation throws. Anything else returns FileToDownloadURL unchanged.
        ''' </summary>
        Private ReadOnly Property SourceFilePathExecProperty As String
            Get
                Dim FileToProcess As String
                If FileToDownloadStorageValue = Enums.ValueStorageEnum.Variable Then
                    FileToProcess = GetVariableValue(FileToDownloadURL)
                ElseIf FileToDownloadStorageValue = Enums.ValueStorageEnum.Expression Then
                    FileToProcess = EvaluateExpression(FileToDownloadURL, _mainVariableDispenser).ToString()
                Else
                    FileToProcess = FileToDownloadURL
                End If

                Return FileToProcess
            End Get
        End Property

        ''' <summary>
        ''' Method to evaluate an expression, returns the expression itself if it cannot be evaluated
        ''' </summary>
        ''' <param name="expression"></param>
        ''' <param name="variableDispenser"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function EvaluateExpression(expression As String, variableDispenser As VariableDispenser) As Object
            Dim result As Object = Nothing
            Try
                ' The evaluator receives the dispenser's extended interface so the expression can
                ' refer to package variables, and Evaluate fills result.
                Dim evaluator As Microsoft.SqlServer.Dts.Runtime.Wrapper.ExpressionEvaluatorClass = New Microsoft.SqlServer.Dts.Runtime.Wrapper.ExpressionEvaluatorClass() With {.Expression = expression}
                evaluator.Evaluate(DtsConvert.GetExtendedInterface(variableDispenser), result, False)
            Catch ex As Exception
                ' Any evaluation failure yields the expression text itself, so a malformed
                ' expression becomes the literal path or URL rather than an error.
                result = expression
            End Try
            Return result
        End Function


        ''' <summary>
        ''' Unlike the source, the local path also supports Connection_Manager; an unlisted storage
        ''' value falls back to the literal text.
        ''' </summary>
        Private ReadOnly Property LocalFilePathExecProperty As String
            Get
                Dim localFilePath As String

                Select Case LocalPathStorageValue
                    Case Enums.ValueStorageEnum.Expression
                        localFilePath = EvaluateExpression(LocalFileValue, _mainVariableDispenser).ToString()
                    Case Enums.ValueStorageEnum.Text_Value
                        localFilePath = LocalFileValue
                    Case Enums.ValueStorageEnum.Variable
                        localFilePath = GetVariableValue(LocalFileValue)
                    Case Enums.ValueStorageEnum.Connection_Manager
                        ' GetConnectionManagerValue returns Nothing when the named manager is not
                        ' FILE or FLATFILE, so the path is then Nothing.
                        localFilePath = GetConnectionManagerValue(LocalFileValue)
                    Case Else
                        localFilePath = LocalFileValue
                End Select
                Return localFilePath
            End Get
            
        End Property

        ''' <summary>
        ''' Method to get the connection manager value
        ''' </summary>
        ''' <param name="conValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Private Function GetConnectionManagerValue(conValue As String) As String
            ' For a file connection manager, the acquired connection object is converted to text,
            ' which gives the path it points to.
            If ValidationConnectionIsFileType(conValue) Then
                Return _mainConnections.Item(conValue).AcquireConnection(Nothing).ToString()
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Method to get the file connection type (file or folder).  
        ''' </summary>
        ''' <param name="conValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetConnectionUsageType(conValue As String) As DTSFileConnectionUsageType
            ' Reads the manager's FileUsageType property and parses its text into
            ' DTSFileConnectionUsageType, ignoring case; Enum.Parse throws if the text matches no
            ' member.
            Dim local As ConnectionManager = _mainConnections.Item(conValue)
            Dim connectionUsageType = local.Properties("FileUsageType").GetValue(local)
            Return DirectCast([Enum].Parse(GetType(DTSFileConnectionUsageType), connectionUsageType.ToString(), True), DTSFileConnectionUsageType)
        End Function

        ''' <summary>
        ''' Method to validate a file connection
        ''' </summary>
        ''' <param name="cmName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Private Function ValidationConnectionIsFileType(cmName As String) As Boolean
            ' Compared with CreationName using exact, case-sensitive string equality.
            Dim allowedCMs As String() = {"FILE", "FLATFILE"}
            If Not String.IsNullOrEmpty(cmName) Then
                Dim selectedManager As ConnectionManager = _mainConnections.Item(cmName)
                If selectedManager IsNot Nothing Then
                    If Array.Exists(Of String)(allowedCMs, Function(s) As Boolean
                                                               Return selectedManager.CreationName = s
                                                           End Function) Then
                        Return True
                    End If
                Else
                    ' After this message, execution still reaches the wrong-type message below, so
                    ' a manager that is not found produces two messages.
                    _mainComponentEvents.FireInformation(0, "ValidationConnectionIsFileType", "Could not find connection manager " & cmName, "", 0, False)
                End If
                _mainComponentEvents.FireInformation(0, "ValidationConnectionIsFileType", "The selected connection manager " & cmName & " is not of type " + String.Join(" or ", allowedCMs), "", 0, False)
            Else
                ' An empty name returns False with a single message.
                _mainComponentEvents.FireInformation(0, "ValidationConnectionIsFileType", "Local ManagerName is null or empty", "", 0, False)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Method to get the value from a variable
        ''' </summary>
        ''' <param name="Name"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetVariableValue(ByVal Name As String) As String
            ' Throws when the name is unknown or no collection is returned, rather than returning
            ' Nothing, so a bad variable surfaces as an exception.
            If _mainVariableDispenser.Contains(Name) Then
                Dim variables As Variables = Nothing
                ' Takes a read lock on the one variable. The Finally releases it even if reading
                ' or converting Value throws, for example when the variable holds Nothing.
                _mainVariableDispenser.LockOneForRead(Name, variables)

                If variables IsNot Nothing Then
                    Try
                        Return variables(Name).Value.ToString()
                    Finally
                        variables.Unlock()
                    End Try
                Else
                    Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", Name))
                End If
            Else
                Throw New Exception(String.Format("Variable '{0}' does not exist", Name))
            End If

        End Function

#End Region

        ''' <summary>
        ''' Interface implementation, saves to xml based on properties.
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub SaveToXML(doc As System.Xml.XmlDocument, e As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
            Dim node = PropertyPersister.SaveToXML(Me, doc)
        End Sub

        ''' <summary>
        ''' Interface implementation, loads from xml based on properties.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub LoadFromXML(node As System.Xml.XmlElement, e As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
            ' Restores the properties that SaveToXML writes, through the same persister.
            PropertyPersister.LoadFromXML(Me, node, e)
        End Sub

    End Class

End Namespace
