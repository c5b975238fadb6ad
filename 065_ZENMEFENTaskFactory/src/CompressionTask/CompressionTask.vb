' Defines an SSIS control-flow task that compresses or decompresses a file or folder in Zip, GZip,
' Bz2 or Z format, and the constants used by its designer attribute and UI. Validate checks the
' settings against the usage types of the named connection managers before run time. Execute then
' picks a wrapper for the chosen format, LoadProperties resolves the source and destination into
' paths and copies the settings onto it, and the wrapper does the work. Any exception along that
' path becomes a package error and a Failure result. PropertyPersister saves and loads the
' settings as XML.
#Region " Imports "
Imports System.ComponentModel
Imports System.IO
Imports System.Security
Imports System.Xml
Imports System.Xml.XPath
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
#End Region


Namespace CompressionTask

    ''' <summary>
    ''' Task that compresses or decompresses files and directories
    ''' </summary>
    ''' <CreateDate>07/19/2012</CreateDate>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
        DtsTaskAttribute(TaskContact:="Compression Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example", _
                         TaskType:=Constants.TASK_TYPE, _
                         DisplayName:="TF Compression Task", _
                         UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION, _
                         Description:="Task to compress files and directories", _
                         IconResource:=Constants.ICON_FILE), _
        System.Runtime.InteropServices.Guid("AF3954DE-B4F1-44d2-86B6-44827122C335")> _
    Public Class CompressionTask
        Inherits Microsoft.SqlServer.Dts.Runtime.Task
        Implements IDTSComponentPersist

#Region " Private Variables "
        ''' <summary>
        ''' _variableDispenser and _connections are taken from the arguments of every Validate and
        ''' Execute call. GetFileUsageType and LoadProperties then read them to look up names.
        ''' </summary>
        Dim _variableDispenser As VariableDispenser
        Dim _connections As Connections
        ''' <summary>
        ''' Set by Validate and Execute; Execute and LoadProperties use it.
        ''' </summary>
        Dim _componentEvents As IDTSComponentEvents
        ''' <summary>
        ''' Defaults for a new task are Compress, Zip and maximum level, with an empty source and
        ''' destination. Validate therefore fails until Source and Destination are set.
        ''' </summary>
        Private _taskAction As Enums.CompressionTaskActionEnum = Enums.CompressionTaskActionEnum.Compress
        Private _compressionLevel As Enums.CompressionLevelEnum = Enums.CompressionLevelEnum.Maximum
        Private _compressionType As Enums.CompressionTypeEnum = Enums.CompressionTypeEnum.Zip
        Private _password As String = String.Empty
        ''' <summary>
        ''' Holds a variable name when _isSourceVariable is True and a connection manager name
        ''' otherwise. _destination and _isDestinationVariable pair up the same way.
        ''' </summary>
        Private _source As String = String.Empty
        Private _isSourceVariable As Boolean = False
        Private _destination As String = String.Empty
        Private _isDestinationVariable As Boolean = False
        ''' <summary>
        ''' Replaced on every Execute by a new wrapper chosen from _compressionType.
        ''' </summary>
        Private _compressionBase As CompressionBase
        Private _createSelfExtractingExe As Boolean = False
        Private _includeSubdirectories As Boolean = False
        Private _overwriteDestination As Boolean = False
        Private _temporaryDirectory As String = String.Empty
        ''' <summary>
        ''' Has no initializer, so it is 0 until set. It is copied to whatever wrapper Execute
        ''' creates.
        ''' </summary>
        Private _codePage As Integer
#End Region

#Region " Public Properties "
        ''' <summary>
        ''' PasswordPropertyText masks the value in the property grid. LoadProperties hands the text
        ''' to the wrapper unchanged.
        ''' </summary>
        <PasswordPropertyText(True)> _
        <TaskProperty()> Public Property Password() As String
            Get
                Return _password
            End Get
            Set(value As String)
                _password = value
            End Set
        End Property

        ''' <summary>
        ''' Makes Validate skip the connection-manager checks for Source, and makes LoadProperties
        ''' read a variable value instead of a connection path.
        ''' </summary>
        <TaskProperty()> Public Property IsSourceVariable As Boolean
            Get
                Return _isSourceVariable
            End Get
            Set(value As Boolean)
                _isSourceVariable = value
            End Set
        End Property

        <TaskProperty()> Public Property IncludeSubdirectories As Boolean
            Get
                Return _includeSubdirectories
            End Get
            Set(value As Boolean)
                _includeSubdirectories = value
            End Set
        End Property


        <TaskProperty()> Public Property IsDestinationVariable As Boolean
            Get
                Return _isDestinationVariable
            End Get
            Set(value As Boolean)
                _isDestinationVariable = value
            End Set
        End Property

        ''' <summary>
        ''' Set on the wrapper only when it implements IZip. The same applies to
        ''' ZipCompressionLevel, IncludeSubdirectories and TemporaryDirectory, so they do nothing
        ''' for the other formats.
        ''' </summary>
        <TaskProperty()> Public Property CreateSelfExtractingExe As Boolean
            Get
                Return _createSelfExtractingExe
            End Get
            Set(value As Boolean)
                _createSelfExtractingExe = value
            End Set
        End Property

        <TaskProperty()> Public Property CompressionType As Enums.CompressionTypeEnum
            Get
                Return _compressionType
            End Get
            Set(value As Enums.CompressionTypeEnum)
                _compressionType = value
            End Set
        End Property

        <TaskProperty()> Public Property TaskAction As Enums.CompressionTaskActionEnum
            Get
                Return _taskAction
            End Get
            Set(value As Enums.CompressionTaskActionEnum)
                _taskAction = value
            End Set
        End Property

        <TaskProperty()> Public Property ZipCompressionLevel As Enums.CompressionLevelEnum
            Get
                Return _compressionLevel
            End Get
            Set(value As Enums.CompressionLevelEnum)
                _compressionLevel = value
            End Set
        End Property

        ''' <summary>
        ''' A name, not a path. LoadProperties turns it into a path through either a variable value
        ''' or a file connection manager.
        ''' </summary>
        <TaskProperty()> Public Property Source As String
            Get
                Return _source
            End Get
            Set(value As String)
                _source = value
            End Set
        End Property

        ''' <summary>
        ''' Validate checks it only for Zip and only when it is non-empty, and then the folder must
        ''' already exist.
        ''' </summary>
        <TaskProperty()> Public Property TemporaryDirectory As String
            Get
                Return _temporaryDirectory
            End Get
            Set(value As String)
                _temporaryDirectory = value
            End Set
        End Property

        <TaskProperty()> Public Property Destination As String
            Get
                Return _destination
            End Get
            Set(value As String)
                _destination = value
            End Set
        End Property

        ''' <summary>
        ''' Copied to the wrapper, which decides whether an existing destination file is deleted or
        ''' causes an error.
        ''' </summary>
        <TaskProperty()> Public Property OverwriteDestination As Boolean
            Get
                Return _overwriteDestination
            End Get
            Set(value As Boolean)
                _overwriteDestination = value
            End Set
        End Property


        ''' <summary>
        ''' Copied to every wrapper, whatever the format.
        ''' </summary>
        <TaskProperty()> Public Property CodePage As Integer
            Get
                Return _codePage
            End Get
            Set(value As Integer)
                _codePage = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Checks run in order, and the first failure fires one error and returns Failure. Action,
        ''' type, source and destination must be set. A Zip temporary folder must exist. A Bz2, GZip
        ''' or Z source connection must point at a file, and the destination connection's usage type
        ''' must fit the action. Names held in variables are not checked here, because their values
        ''' are only read at Execute. Example: Decompress with Zip and a destination connection of
        ''' usage FileExists fails, because Zip decompression needs a folder.
        ''' </summary>
        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
            ' Check license
            Licensing.CheckLicense("IsCompressionTaskEnabled")

            'First Perform Validation
            _connections = connections
            ' Stored before any check so that GetFileUsageType can look up connection managers by
            ' name.
            _variableDispenser = variableDispenser
            _componentEvents = componentEvents

            'Run generic validation
            If _taskAction = Enums.CompressionTaskActionEnum.None Then
                componentEvents.FireError(0, "Validate", "Please select what the task action.", String.Empty, 0)
                Return DTSExecResult.Failure

            ElseIf _compressionType = Enums.CompressionTypeEnum.None Then
                componentEvents.FireError(0, "Validate", "Please select the compression type.", String.Empty, 0)
                Return DTSExecResult.Failure

            ElseIf _source Is Nothing OrElse _source.Length = 0 Then
                componentEvents.FireError(0, "Validate", "Please select the source variable or connection manager.", String.Empty, 0)
                Return DTSExecResult.Failure

            ElseIf _destination Is Nothing OrElse _destination.Length = 0 Then
                componentEvents.FireError(0, "Validate", "Please select the destination variable or connection manager.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            'Check the temporary directory
            If _compressionType = Enums.CompressionTypeEnum.Zip Then
                If Not String.IsNullOrEmpty(_temporaryDirectory) Then
                    If Not Directory.Exists(_temporaryDirectory) Then
                        componentEvents.FireError(0, "Validate", String.Format("The directory defined as the Temporary Directory ('{0}') was not found.", _temporaryDirectory), String.Empty, 0)

                        Return DTSExecResult.Failure
                    End If
                End If
            End If

            ' Single-stream formats hold one file, so a source connection of usage CreateFolder or
            ' FolderExists is rejected. A source taken from a variable is only checked at run
            ' time, for example by GZipWrapper.
            If _compressionType = Enums.CompressionTypeEnum.Bz2 OrElse _compressionType = Enums.CompressionTypeEnum.GZip OrElse _compressionType = Enums.CompressionTypeEnum.Z Then
                If Not _isSourceVariable Then

                    Dim connectionUsageType As DTSFileConnectionUsageType = GetFileUsageType(_source)
                    If Not connectionUsageType = DTSFileConnectionUsageType.CreateFile AndAlso _
                       Not connectionUsageType = DTSFileConnectionUsageType.FileExists Then

                        componentEvents.FireError(0, "Validate", "GZip, Bz2 and Z file types can only be used with file manager that have a usage type of Create File or Existing File. Directories cannot be used.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            End If

            If _compressionType = Enums.CompressionTypeEnum.Bz2 OrElse _compressionType = Enums.CompressionTypeEnum.GZip OrElse _compressionType = Enums.CompressionTypeEnum.Z Then
                If Not _isSourceVariable Then

                    Dim connectionUsageType As DTSFileConnectionUsageType = GetFileUsageType(_source)
                    If Not connectionUsageType = DTSFileConnectionUsageType.CreateFile AndAlso _
                       Not connectionUsageType = DTSFileConnectionUsageType.FileExists Then

                        componentEvents.FireError(0, "validate", "gzip, bz2 and z file types can only be used with file manager that have a usage type of create file or existing file. directories cannot be used.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            End If


            ' Compressing always produces one archive file, so the destination connection must be
            ' a file connection whatever the format.
            If _taskAction = Enums.CompressionTaskActionEnum.Compress Then
                If Not _isDestinationVariable Then

                    Dim connectionUsageType As DTSFileConnectionUsageType = GetFileUsageType(_destination)
                    If connectionUsageType = DTSFileConnectionUsageType.CreateFile OrElse _
                       connectionUsageType = DTSFileConnectionUsageType.FileExists Then

                    Else
                        componentEvents.FireError(0, "validate", "the destination connection manager must have a usage type of create file or existing file. directories cannot be used for the destination.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            Else

                ' For Decompress, Zip needs a folder connection, while Bz2 and Z need a file
                ' connection. GZip has no branch here, and GZipWrapper accepts either a folder or
                ' a file at run time.
                If Not _isDestinationVariable Then

                    If _compressionType = Enums.CompressionTypeEnum.Zip Then
                        Dim connectionUsageType As DTSFileConnectionUsageType = GetFileUsageType(_destination)
                        If connectionUsageType = DTSFileConnectionUsageType.CreateFolder OrElse _
                           connectionUsageType = DTSFileConnectionUsageType.FolderExists Then

                        Else
                            componentEvents.FireError(0, "validate", "the destination connection manager must have a usage type of create folder or existing folder.", String.Empty, 0)
                            Return DTSExecResult.Failure
                        End If
                    ElseIf _compressionType = Enums.CompressionTypeEnum.Bz2 OrElse _compressionType = Enums.CompressionTypeEnum.Z Then
                        Dim connectionUsageType As DTSFileConnectionUsageType = GetFileUsageType(_destination)
                        If connectionUsageType = DTSFileConnectionUsageType.CreateFile OrElse _
                           connectionUsageType = DTSFileConnectionUsageType.FileExists Then
                            'pass
                        Else
                            componentEvents.FireError(0, "validate", "the destination connection manager must have a usage type of create file or existing file for bz2 and z compression.", String.Empty, 0)
                            Return DTSExecResult.Failure
                        End If
                    End If
                End If
            End If

            Return DTSExecResult.Success
        End Function

        ''' <summary>
        ''' Reads the connection manager's FileUsageType property by name. It converts the value's
        ''' text with a case-insensitive Enum.Parse, which accepts a member name such as FileExists
        ''' as well as numeric text.
        ''' </summary>
        Private Function GetFileUsageType(ByVal connectionManagerName As String) As DTSFileConnectionUsageType

            Dim dfcm As ConnectionManager = _connections(connectionManagerName)
            Dim fileUsageType As Object = dfcm.Properties("FileUsageType").GetValue(dfcm)
            Return [Enum].Parse(GetType(DTSFileConnectionUsageType), fileUsageType.ToString, True)

        End Function

        ''' <summary>
        ''' Runs the configured action: create a wrapper, copy the settings onto it, log an
        ''' information message with the resolved paths, then let the wrapper compress or
        ''' decompress. Wrappers report problems by throwing, so the Catch is where their messages
        ''' become package errors. Warnings they fire go straight to componentEvents.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging, transaction As Object) As DTSExecResult

            Try
                ' Connections, variables and events come from this call.
                _connections = connections
                _variableDispenser = variableDispenser
                _componentEvents = componentEvents

                'instantiate the compression object
                Select Case _compressionType
                    ' A new wrapper on each run means nothing a wrapper changed last time carries
                    ' into this run. For example, GZipWrapper rewrites Destination when it targets
                    ' a folder.
                    Case Enums.CompressionTypeEnum.Zip
                        _compressionBase = New ZipWrapper
                        Exit Select
                    Case Enums.CompressionTypeEnum.GZip
                        _compressionBase = New GZipWrapper
                        Exit Select
                    Case Enums.CompressionTypeEnum.Bz2
                        _compressionBase = New Bz2Wrapper
                        Exit Select
                    Case Enums.CompressionTypeEnum.Z
                        _compressionBase = New ZWrapper
                        Exit Select
                End Select

                'load properties
                LoadProperties()
                ' Reads the wrapper's Source and Destination, so it must follow LoadProperties to
                ' show resolved paths rather than variable or connection names.
                _componentEvents.FireInformation(0, "CompressionTask.Execute",
                                                 _taskAction.ToString & " " & _compressionBase.Source & " to " & _compressionBase.Destination &
                                                 " using " & _compressionType.ToString,
                                                 "", 0, False)

                _compressionBase.Execute(componentEvents)

                ' Reached only if the wrapper returned without throwing.
                Return DTSExecResult.Success
            Catch ex As Exception
                componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try
        End Function

        ''' <summary>
        ''' Resolves the source and destination names into paths and copies the task settings onto
        ''' the wrapper. It needs _compressionBase already created and the dispenser and connections
        ''' from the current Execute. A variable's value is turned into text with ToString, so a
        ''' String variable holding C:\in\a.txt becomes that path.
        ''' </summary>
        Private Sub LoadProperties()
            With _compressionBase
                .Password = _password

                If _isSourceVariable Then
                    .Source = SharedMethods.GetVariable(_variableDispenser, _source).ToString
                Else
                    .Source = SharedMethods.GetFileConnectionManager(_connections, _componentEvents, _source)
                End If

                If _isDestinationVariable Then
                    .Destination = SharedMethods.GetVariable(_variableDispenser, _destination).ToString
                Else
                    .Destination = SharedMethods.GetFileConnectionManager(_connections, _componentEvents, _destination)
                End If

                .TaskAction = _taskAction
                .OverwriteDestination = _overwriteDestination

                .CodePage = _codePage
            End With

            ' The TypeOf test guards the DirectCast calls below, which would throw for a wrapper
            ' that does not implement IZip.
            If TypeOf _compressionBase Is IZip Then
                DirectCast(_compressionBase, IZip).CreateSelfExtractingExe = _createSelfExtractingExe
                DirectCast(_compressionBase, IZip).ZipCompressionLevel = _compressionLevel
                DirectCast(_compressionBase, IZip).IncludeSubdirectories = _includeSubdirectories
                DirectCast(_compressionBase, IZip).TemporaryDirectory = _temporaryDirectory
            End If
        End Sub


        ''' <summary>
        ''' Restores the task properties from the package XML by passing this instance to
        ''' PropertyPersister.
        ''' </summary>
        Public Sub LoadFromXML(node As System.Xml.XmlElement, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, infoEvents)
        End Sub

        ''' <summary>
        ''' Writes the task properties into the package document through PropertyPersister.
        ''' </summary>
        Public Sub SaveToXML(doc As System.Xml.XmlDocument, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
            Dim element As XmlElement = PropertyPersister.SaveToXML(Me, doc)
        End Sub

    End Class


    ''' <summary>
    ''' The first three constants feed the DtsTaskAttribute on CompressionTask as UITypeName,
    ''' TaskType and IconResource. The PROPERTY_ strings are the exact public property names of that
    ''' class.
    ''' </summary>
    Public Class Constants

        ' ************************************************
        ' These three constants are critical to the 
        ' proper operation of the component within the
        ' Task Factory
        ' ************************************************

        Public Const PROPERTY_FILE_UI_DESCRIPTION = "ZENMEFEN.TaskFactory.CompressionTask.UI.CompressionTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39"
        Public Const TASK_TYPE = "DTS100"
        Public Const ICON_FILE = "ZENMEFEN.TaskFactory.CompressionTask.ico"


        ' *************************************************
        ' These are the strings defining the properties
        ' used within this GUI
        ' *************************************************

        Public Const PROPERTY_TASKACTION = "TaskAction"
        ''' <summary>
        ''' Matches the property ZipCompressionLevel, not the field _compressionLevel. These strings
        ''' must follow any rename of the properties.
        ''' </summary>
        Public Const PROPERTY_COMPRESSIONLEVEL = "ZipCompressionLevel"
        Public Const PROPERTY_COMPRESSIONTYPE = "CompressionType"
        Public Const PROPERTY_PASSWORD = "Password"
        Public Const PROPERTY_TEMPORARYDIRECTORY = "TemporaryDirectory"

        Public Const PROPERTY_SOURCE = "Source"
        Public Const PROPERTY_ISSOURCEVARIABLE = "IsSourceVariable"
        Public Const PROPERTY_DESTINATION = "Destination"
        Public Const PROPERTY_ISDESTINATIONVARIABLE = "IsDestinationVariable"
        Public Const PROPERTY_CREATESELFEXTRACTINGEXE = "CreateSelfExtractingExe"
        Public Const PROPERTY_INCLUDESUBDIRECTORIES = "IncludeSubdirectories"

        Public Const PROPERTY_OVERWRITEDESTINATION = "OverwriteDestination"

        Public Const PROPERTY_CODEPAGE = "CodePage"
        Public Const DefaultCodePage As Integer = 437

    End Class


End Namespace
