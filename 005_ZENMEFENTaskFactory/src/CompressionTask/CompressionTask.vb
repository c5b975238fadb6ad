' This SSIS control-flow task compresses or decompresses a file or folder by handing the work to a
' format-specific CompressionBase wrapper (Zip, GZip, Bz2 or Z). Its settings are TaskProperty
' properties, saved and loaded through PropertyPersister. Validate checks that the settings are
' filled in and that each file connection manager's FileUsageType fits the format and direction.
' Execute creates the wrapper, uses HydrateObject to resolve Source and Destination from variables
' or connection managers into it, and runs it. Any exception becomes an error event and a Failure
' result.
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.Facade

Namespace CompressionTask
    ''' <summary>
    ''' The compression task is used to perform file compression tasks
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    <Guid("AF3954DE-B4F1-44d2-86B6-44827122C335")> _
    <DtsTask(DisplayName:="TF Compression Task", _
             Description:="Task to compress files and directories", _
             TaskContact:="Compression Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example", _
             UITypeName:="ZENMEFEN.TaskFactory.CompressionTask.UI.CompressionTaskUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39", _
             IconResource:="ZENMEFEN.TaskFactory.CompressionTask.ico", _
             TaskType:="DTS100")> _
    Public Class CompressionTask
        Inherits Microsoft.SqlServer.Dts.Runtime.Task
        Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist
#Region "Class variables"
        ''' <summary>
        ''' Saved by both Validate and Execute; GetUsageType and HydrateObject look names up in
        ''' them, so they only work after one of those calls.
        ''' </summary>
        Private _mVariables As VariableDispenser
        Private _mConnections As Connections
        ''' <summary>
        ''' Set by Validate and Execute; Execute and HydrateObject read it.
        ''' </summary>
        Private _mEvents As IDTSComponentEvents
        ''' <summary>
        ''' These start as Compress, Maximum and Zip, and Validate fails when the action or the type
        ''' equals 0.
        ''' </summary>
        Private _mTaskAction As Enums.CompressionTaskActionEnum = Enums.CompressionTaskActionEnum.Compress
        Private _mZipCompressionLevel As Enums.CompressionLevelEnum = Enums.CompressionLevelEnum.Maximum
        Private _mZipCompressionType As Enums.CompressionTypeEnum = Enums.CompressionTypeEnum.Zip
        Private _mPassword As String = String.Empty
        ''' <summary>
        ''' Source and destination hold the name of a package variable or of a file connection
        ''' manager, chosen by the matching Is...Variable flag; HydrateObject turns that name into
        ''' the path.
        ''' </summary>
        Private _mSource As String = String.Empty
        Private _mIsSourceVariable As Boolean = False
        Private _mDestination As String = String.Empty
        Private _mIsDestinationVariable As Boolean = False
        ''' <summary>
        ''' Execute assigns it from CompressionType on each run, and HydrateObject fills it.
        ''' </summary>
        Private _mCompression As CompressionBase
        ''' <summary>
        ''' The self-extracting, subdirectory, level and temporary-directory settings reach the
        ''' wrapper only when it implements IZip.
        ''' </summary>
        Private _mCreateSelfExtractingExe As Boolean = False
        Private _mIncludeSubdirectories As Boolean = False
        Private _mOverwriteDestination As Boolean = False
        Private _mTempDirectory As String = String.Empty
        ''' <summary>
        ''' This task passes the code page on to the wrapper without checking it.
        ''' </summary>
        Private _mCodePage As Integer
#End Region

#Region "Properties"

        ''' <summary>
        ''' The password is copied to the wrapper; Validate does not look at it.
        ''' </summary>
        <TaskProperty()> _
        <System.ComponentModel.PasswordPropertyText(True)> _
        Public Property Password() As String
            Get
                Return Me._mPassword
            End Get
            Set(ByVal value As String)
                Me._mPassword = value
            End Set
        End Property

        ''' <summary>
        ''' True makes Source the name of a variable whose value is the path. False makes it a file
        ''' connection manager name, whose usage type Validate then checks.
        ''' </summary>
        <TaskProperty()> _
        Public Property IsSourceVariable() As Boolean
            Get
                Return Me._mIsSourceVariable
            End Get
            Set(ByVal value As Boolean)
                Me._mIsSourceVariable = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property IncludeSubdirectories() As Boolean
            Get
                Return Me._mIncludeSubdirectories
            End Get
            Set(ByVal value As Boolean)
                Me._mIncludeSubdirectories = value
            End Set
        End Property

        ''' <summary>
        ''' This flag means the same for Destination. When it is True, Validate skips every
        ''' usage-type check on the destination.
        ''' </summary>
        <TaskProperty()> _
        Public Property IsDestinationVariable() As Boolean
            Get
                Return Me._mIsDestinationVariable
            End Get
            Set(ByVal value As Boolean)
                Me._mIsDestinationVariable = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property CreateSelfExtractingExe() As Boolean
            Get
                Return Me._mCreateSelfExtractingExe
            End Get
            Set(ByVal value As Boolean)
                Me._mCreateSelfExtractingExe = value
            End Set
        End Property

        ''' <summary>
        ''' The type chooses the wrapper in Execute and the checks in Validate; a value of 0 fails
        ''' validation.
        ''' </summary>
        <TaskProperty()> _
        Public Property CompressionType() As Enums.CompressionTypeEnum
            Get
                Return Me._mZipCompressionType
            End Get
            Set(ByVal value As Enums.CompressionTypeEnum)
                Me._mZipCompressionType = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property TaskAction() As Enums.CompressionTaskActionEnum
            Get
                Return Me._mTaskAction
            End Get
            Set(ByVal value As Enums.CompressionTaskActionEnum)
                Me._mTaskAction = value
            End Set
        End Property

        ''' <summary>
        ''' The compression level only reaches wrappers that implement IZip.
        ''' </summary>
        <TaskProperty()> _
        Public Property ZipCompressionLevel() As Enums.CompressionLevelEnum
            Get
                Return Me._mZipCompressionLevel
            End Get
            Set(ByVal value As Enums.CompressionLevelEnum)
                Me._mZipCompressionLevel = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property Source() As String
            Get
                Return Me._mSource
            End Get
            Set(ByVal value As String)
                Me._mSource = value
            End Set
        End Property

        ''' <summary>
        ''' Validate only checks this for the Zip type: an empty value passes, and a non-empty one
        ''' must be an existing folder.
        ''' </summary>
        <TaskProperty()> _
        Public Property TemporaryDirectory() As String
            Get
                Return Me._mTempDirectory
            End Get
            Set(ByVal value As String)
                Me._mTempDirectory = value
            End Set
        End Property


        <TaskProperty()> _
        Public Property Destination() As String
            Get
                Return Me._mDestination
            End Get
            Set(ByVal value As String)
                Me._mDestination = value
            End Set
        End Property

        ''' <summary>
        ''' When False, the wrappers throw if the destination file already exists. When True, the
        ''' Bz2 and GZip compress branches delete the file first.
        ''' </summary>
        <TaskProperty()> _
        Public Property OverwriteDestination() As Boolean
            Get
                Return Me._mOverwriteDestination
            End Get
            Set(ByVal value As Boolean)
                Me._mOverwriteDestination = value
            End Set
        End Property

        ''' <summary>
        ''' The code page is stored and handed to the wrapper as is.
        ''' </summary>
        <TaskProperty()> _
        Public Property CodePage() As Integer
            Get
                Return Me._mCodePage
            End Get
            Set(ByVal value As Integer)
                Me._mCodePage = value
            End Set
        End Property

#End Region

#Region "Validate/Execute/Helper functions"

        ''' <summary>
        ''' Validates to ensure that the task was set up properly.
        ''' </summary>
        ''' <param name="connections"></param>
        ''' <param name="variableDispenser"></param>
        ''' <param name="componentEvents"></param>
        ''' <param name="log"></param>
        ''' <returns></returns>

        Public Overrides Function Validate(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging) As DTSExecResult
            ' The license check comes before any settings check.
            Licensing.CheckLicense("IsCompressionTaskEnabled")
            ' Stored for the GetUsageType calls below.
            Me._mConnections = connections
            Me._mVariables = variableDispenser
            Me._mEvents = componentEvents

            ' Checks run in order and the first failure returns at once, so only one error is
            ' reported per validation.
            If Me._mTaskAction = 0 Then
                componentEvents.FireError(0, "Validate", "Please select what the task action.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            If Me._mZipCompressionType = 0 Then
                componentEvents.FireError(0, "Validate", "Please select the compression type.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            ' A name that is Nothing or empty means no variable or connection manager was chosen.
            If Me._mSource Is Nothing OrElse Me._mSource.Length = 0 Then
                componentEvents.FireError(0, "Validate", "Please select the source variable or connection manager.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            If Me._mDestination Is Nothing OrElse Me._mDestination.Length = 0 Then
                componentEvents.FireError(0, "Validate", "Please select the destination variable or connection manager.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            ' Temporary direcory for zip operations
            If Me._mZipCompressionType = Enums.CompressionTypeEnum.Zip Then
                ' An empty path means no temporary directory is used; only a set path has to
                ' exist.
                If Not String.IsNullOrEmpty(Me._mTempDirectory) Then
                    If Not Directory.Exists(Me._mTempDirectory) Then
                        componentEvents.FireError(0, "Validate", String.Format("The directory defined as the Temporary Directory ('{0}') was not found.", Me._mTempDirectory), String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            End If

            ' These local copies feed the format and direction checks below.
            Dim mZipCompressionType As Enums.CompressionTypeEnum
            mZipCompressionType = Me._mZipCompressionType
            Dim mIsSourceVariable As Boolean
            mIsSourceVariable = Me._mIsSourceVariable
            Dim mIsDestinationVariable As Boolean
            mIsDestinationVariable = Me._mIsDestinationVariable

            Dim mTaskAction As Enums.CompressionTaskActionEnum
            mTaskAction = Me._mTaskAction

            ' The single-file formats need a source connection manager whose usage is CreateFile
            ' or FileExists, so a folder manager fails. A source variable is not checked here
            ' because its value is only read at run time, where the Bz2 and GZip wrappers reject
            ' folders.
            If (mZipCompressionType = Enums.CompressionTypeEnum.Bz2) Or (mZipCompressionType = Enums.CompressionTypeEnum.GZip) Or (mZipCompressionType = Enums.CompressionTypeEnum.Z) Then
                If Not mIsSourceVariable Then
                    Dim mUsageType As DTSFileConnectionUsageType = Me.GetUsageType(_mSource)

                    If Not ((mUsageType = DTSFileConnectionUsageType.CreateFile) OrElse (mUsageType = DTSFileConnectionUsageType.FileExists)) Then
                        componentEvents.FireError(0, "Validate", "GZip, Bz2 and Z file types can only be used with file manager that have a usage type of Create File or Existing File. Directories cannot be used.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If

                End If
            End If


            If (mZipCompressionType = Enums.CompressionTypeEnum.Bz2) Or (mZipCompressionType = Enums.CompressionTypeEnum.GZip) Or (mZipCompressionType = Enums.CompressionTypeEnum.Z) Then
                If Not mIsSourceVariable Then
                    Dim mUsageType As DTSFileConnectionUsageType = Me.GetUsageType(_mSource)

                    If Not ((mUsageType = DTSFileConnectionUsageType.CreateFile) OrElse (mUsageType = DTSFileConnectionUsageType.FileExists)) Then
                        componentEvents.FireError(0, "validate", "gzip, bz2 and z file types can only be used with file manager that have a usage type of create file or existing file. directories cannot be used.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            End If

            ' Compression writes one file in every format, so a destination connection manager
            ' must be a file one; a destination variable is accepted unchecked by the empty
            ' branch.
            If (mTaskAction = Enums.CompressionTaskActionEnum.Compress) Then
                ' Destination has to be a file.. so ensure that all of the scenarios are still on the up and up
                If mIsDestinationVariable Then
                ElseIf Not (Me.GetUsageType(_mDestination) = DTSFileConnectionUsageType.CreateFile OrElse Me.GetUsageType(_mDestination) = DTSFileConnectionUsageType.FileExists) Then
                    componentEvents.FireError(0, "validate", "the destination connection manager must have a usage type of create file or existing file. directories cannot be used for the destination.", String.Empty, 0)
                    Return DTSExecResult.Failure
                End If
            Else ' decompress
                ' The decompression rule depends on the format. Zip extracts into a folder, so the
                ' manager must be CreateFolder or FolderExists; Bz2 and Z write a single file.
                ' GZip has no branch here, and its wrapper accepts either a file or an existing
                ' folder.
                If mIsDestinationVariable Then
                ElseIf (mZipCompressionType = Enums.CompressionTypeEnum.Zip) Then
                    If Not ((Me.GetUsageType(_mDestination) = DTSFileConnectionUsageType.CreateFolder) OrElse (Me.GetUsageType(_mDestination) = DTSFileConnectionUsageType.FolderExists)) Then
                        componentEvents.FireError(0, "validate", "the destination connection manager must have a usage type of create folder or existing folder.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                ElseIf ((mZipCompressionType = Enums.CompressionTypeEnum.Bz2) Or (mZipCompressionType = Enums.CompressionTypeEnum.Z)) Then
                    If Not ((Me.GetUsageType(_mDestination) = DTSFileConnectionUsageType.CreateFile) OrElse (Me.GetUsageType(_mDestination) = DTSFileConnectionUsageType.FileExists)) Then
                        componentEvents.FireError(0, "validate", "the destination connection manager must have a usage type of create file or existing file for bz2 and z compression.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                End If
            End If

            Return DTSExecResult.Success
        End Function

        ''' <summary>
        ''' Retrieves the usage type of the specified file connection manager 
        ''' </summary>
        ''' <param name="managerName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetUsageType(ByVal managerName As String) As Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType
            ' Finds the manager by name in the stored collection, reads its FileUsageType property
            ' and parses that text into the enum, ignoring case. For example, the text
            ' "FileExists" returns DTSFileConnectionUsageType.FileExists.
            Dim mConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Me._mConnections(managerName)
            Dim mValue As Object = mConnectionManager.Properties("FileUsageType").GetValue(mConnectionManager)
            Return CType(System.Enum.Parse(GetType(Microsoft.SqlServer.Dts.Runtime.DTSFileConnectionUsageType), mValue.ToString, True), DTSFileConnectionUsageType)
        End Function

        ''' <summary>
        ''' The is where we actually do the work of compressing the files
        ''' </summary>
        ''' <param name="connections"></param>
        ''' <param name="variableDispenser"></param>
        ''' <param name="componentEvents"></param>
        ''' <param name="log"></param>
        ''' <param name="transaction"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Execute(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging, ByVal transaction As Object) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
            Try

                ' These fields are stored before HydrateObject runs, because it reads variables,
                ' connections and events from them.
                Me._mConnections = connections
                Me._mVariables = variableDispenser
                Me._mEvents = componentEvents

                ' Each of the four types gets a new wrapper instance on every run.
                Select Case Me._mZipCompressionType
                    Case Enums.CompressionTypeEnum.Zip
                        Me._mCompression = New ZipWrapper
                    Case Enums.CompressionTypeEnum.GZip
                        Me._mCompression = New GZipWrapper
                    Case Enums.CompressionTypeEnum.Bz2
                        Me._mCompression = New Bz2Wrapper
                    Case Enums.CompressionTypeEnum.Z
                        Me._mCompression = New ZWrapper
                End Select

                ' This call must follow the wrapper's creation, because it writes into
                ' _mCompression.
                HydrateObject()


                'Fire a component event here
                Me._mEvents.FireInformation(0, "CompressionTask.Execute", Me._mTaskAction.ToString + " " + Me._mCompression.Source + " to " + Me._mCompression.Destination + " using " + Me._mZipCompressionType.ToString, "", 0, False)
                ' Wrappers report failure by throwing, so returning normally here means success.
                Me._mCompression.Execute(componentEvents)

                Return DTSExecResult.Success
            Catch ex As Exception
                componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try
        End Function

        ''' <summary>
        ''' Creates objects and fills their properties.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub HydrateObject()
            ' Copies the shared settings into the wrapper. A variable source or destination takes
            ' the variable's value through ToString; otherwise it takes the string that
            ' GetFileConnectionManager returns for the named connection manager.
            With Me._mCompression
                .Password = Me._mPassword
                If Me._mIsSourceVariable = True Then
                    .Source = SharedMethods.GetVariable(Me._mVariables, Me._mSource).ToString
                Else
                    .Source = SharedMethods.GetFileConnectionManager(Me._mConnections, Me._mEvents, _mSource)
                End If

                If Me._mIsDestinationVariable = True Then
                    .Destination = SharedMethods.GetVariable(Me._mVariables, Me._mDestination).ToString
                Else
                    .Destination = SharedMethods.GetFileConnectionManager(Me._mConnections, Me._mEvents, _mDestination)
                End If
                .TaskAction = Me._mTaskAction
                .OverwriteDestination = Me._mOverwriteDestination
                .CodePage = Me._mCodePage
            End With
            ' Options that only apply to Zip go only to wrappers that implement IZip; other
            ' wrappers never receive them.
            If TypeOf (Me._mCompression) Is IZip Then
                CType(Me._mCompression, IZip).CreateSelfExtractingExe = Me._mCreateSelfExtractingExe
                CType(Me._mCompression, IZip).ZipCompressionLevel = Me._mZipCompressionLevel
                CType(Me._mCompression, IZip).IncludeSubdirectories = Me._mIncludeSubdirectories
                CType(Me._mCompression, IZip).TemporaryDirectory = Me._mTempDirectory
            End If
        End Sub

#End Region

#Region "IDTSComponentPersist Members"

        ''' <summary>
        ''' Loads the task properties when the package is loaded from disk.
        ''' </summary>
        ''' <param name="node"></param>
        ''' <param name="infoEvents"></param>
        ''' <remarks></remarks>
        Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, infoEvents)
        End Sub

        ''' <summary>
        ''' Saves the task properties when the package is saved.
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <param name="infoEvents"></param>
        ''' <remarks></remarks>
        Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
            PropertyPersister.SaveToXML(Me, doc)
        End Sub

#End Region

    End Class
End Namespace
