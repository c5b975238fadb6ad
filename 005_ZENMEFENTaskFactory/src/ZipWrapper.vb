Imports System.IO
Imports Chilkat

''' <summary>
''' Wraps one Chilkat Zip object, created in the constructor and reused by every Execute.
''' Compress builds a zip or self-extracting exe from a file or folder, and Decompress extracts
''' every entry of a zip into a folder.
''' </summary>
Public Class ZipWrapper
    Inherits CompressionBase
    Implements IZip

    'Do we want to create a self extracting exe instead of a zip file
    Public Property CreateSelfExtractingExe() As Boolean Implements IZip.CreateSelfExtractingExe
        Get
            Return _mCreateSelfExtractingExe
        End Get
        Set(ByVal value As Boolean)
            _mCreateSelfExtractingExe = value
        End Set
    End Property

    'Do we want to include subdirectories (only valid for a zipfile that is being created from a folder)
    Public Property IncludeSubdirectories() As Boolean Implements IZip.IncludeSubdirectories
        Get
            Return _mIncludeSubdirectories
        End Get
        Set(ByVal value As Boolean)
            _mIncludeSubdirectories = value
        End Set
    End Property

    Public Property TemporaryDirectory() As String Implements IZip.TemporaryDirectory
        Get
            Return _mTempDirectory
        End Get
        Set(ByVal value As String)
            _mTempDirectory = value
        End Set
    End Property

    Public Property ZipCompressionLevel() As ZENMEFEN.TaskFactory.Enums.CompressionLevelEnum Implements IZip.ZipCompressionLevel
        Get
            Return _mZipCompressionLevel
        End Get
        Set(ByVal value As ZENMEFEN.TaskFactory.Enums.CompressionLevelEnum)
            _mZipCompressionLevel = value
        End Set
    End Property

    Private _mCreateSelfExtractingExe As Boolean = False
    Private _mIncludeSubdirectories As Boolean = False
    Private _mTempDirectory As String = String.Empty
    Private _mZipCompressionLevel As ZENMEFEN.TaskFactory.Enums.CompressionLevelEnum = Enums.CompressionLevelEnum.None
    Private _mZip As Zip
    Private _mEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents

    ''' <summary>
    ''' The events object is stored first because both branches raise warnings or errors through
    ''' it. A TaskAction other than Compress or Decompress does nothing.
    ''' </summary>
    Public Overrides Sub Execute(ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)

        'Assign object level variable for tracking errors during LoadSource
        _mEvents = componentEvents

        'Based on what action we want to take, call the appropriate method
        Select Case TaskAction
            Case Enums.CompressionTaskActionEnum.Compress
                'Compress a directory or file into a destination
                ExecuteCompress()
            Case Enums.CompressionTaskActionEnum.Decompress
                'Decompress a file into a destination directory
                ExecuteDecompress()
        End Select
    End Sub

    Private Sub ExecuteCompress()

        'Set the compression level that was chosen 
        _mZip.SetCompressionLevel(ZipCompressionLevel)

        _mZip.OemCodePage = CodePage

        ' Are we compressing a directory or a specific file?
        If Right(Source, 1) = "\" Then
            ' A trailing backslash is trimmed so the folder check and the "\*" pattern below
            ' get a plain path, e.g. "C:\in\" becomes "C:\in".
            Source = Source.Substring(0, Source.Length - 1)
        End If

        Dim destinationFilePath As String = Destination
        Dim compressDirectory As Boolean = False
        Dim extension As String = ".zip"

        'Now check
        If Directory.Exists(destinationFilePath) Then
            ' This check runs before any delete, so a folder path never reaches File.Delete.
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        ' A source that is neither a folder nor a file stops the task before the destination
        ' is touched.
        If Directory.Exists(Source) Then
            compressDirectory = True
        ElseIf Not File.Exists(Source) Then
            Throw New Exception(Source & " does not exist")
        End If

        'If the file exists, delete it only if the OverWriteDestination property is set to true
        If OverwriteDestination AndAlso File.Exists(destinationFilePath) Then
            ' An existing destination is removed only when overwrite is allowed. Otherwise the
            ' task stops here, before the archive is started.
            File.Delete(destinationFilePath)
        ElseIf Not OverwriteDestination AndAlso File.Exists(destinationFilePath) Then
            Throw New Exception("The file " & Destination & " exists and the setting for Overwrite Destination is set to false")
        End If

        'Set a temporary directory, Chilkat uses the alloted temporary space required to preform the task, then releases it
        If String.IsNullOrEmpty(TemporaryDirectory) Then
            ' With no temporary directory set, the user's Personal folder is used for
            ' Chilkat's working space.
            _mZip.TempDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Else
            _mZip.TempDir = TemporaryDirectory
        End If


        'Wait to start the zip process and then when we write the exe (this insures that we add in all the files and directories before proceeding for this to work correctly, otherwise you get an error about an expected file)
        If Not _mZip.NewZip(destinationFilePath) Then
            ' Files are appended only after NewZip succeeds. A failure stops the task with
            ' Chilkat's error text.
            Throw New Exception("Could not create " & destinationFilePath & ". Error was " & _mZip.LastErrorText)
        End If

        ' For a folder, "\*" adds its contents rather than the folder itself, and subfolders
        ' follow IncludeSubdirectories.
        Dim appended As Boolean
        If compressDirectory Then
            'Include sub-directories if this property is set to true
            appended = _mZip.AppendFiles(Source & "\*", _mIncludeSubdirectories)
        Else
            appended = _mZip.AppendOneFileOrDir(Source, False)
        End If
        If Not appended Then
            Throw New Exception("Could not add " & Source & " to " & destinationFilePath & ". Error was " & _mZip.LastErrorText)
        End If

        'If the user wants to create a self extracting exe file instead of a zip file
        If _mCreateSelfExtractingExe Then

            'This creates an executable file that automatically decompresses itself
            _mZip.AutoTemp = True

            'Set the password
            If Password.Trim().Length > 0 Then
                ' Only the exe path sets Encryption before the password. The zip branch below
                ' sets PasswordProtect and the password only.
                _mZip.Encryption = 4
                _mZip.EncryptKeyLength = 128
                _mZip.PasswordProtect = True
                _mZip.SetPassword(Password)
            End If

            'Now write the exe file and close out the original zip file
            If Not _mZip.WriteExe(destinationFilePath) Then
                Throw New Exception("Could not create file: " & _mZip.LastErrorText)
            End If
            ' This records the kind of file actually written so the check below compares
            ' against it. For example, Destination "out.zip" with the exe option gives ".exe"
            ' and raises the warning.
            extension = ".exe"
        Else
            'Set the compression level that was chosen 
            _mZip.SetCompressionLevel(_mZipCompressionLevel)

            'Set the password
            If Password.Trim.Length > 0 AndAlso Not _mCreateSelfExtractingExe Then
                _mZip.PasswordProtect = True
                _mZip.SetPassword(Password)
            End If

            'Write the zip and close it to release the file handle
            If Not _mZip.WriteZipAndClose() Then
                Throw New Exception("Could not create " & destinationFilePath & ". Error was " & _mZip.LastErrorText)
            End If
        End If

        ' A mismatch only warns, because the file has already been written by this point.
        If extension <> Path.GetExtension(Destination) Then
            _mEvents.FireWarning(0, "CompressionTask", "The extension for the destination ('" & Path.GetExtension(Destination) & "') does not match the extension for the file created ('" & extension & "'). You may have trouble opening this file.", "", 0)
        End If

    End Sub

    ''' <summary>
    ''' Extracts every entry of the zip at Source into the Destination folder, creating that
    ''' folder if needed.
    ''' </summary>
    Private Sub ExecuteDecompress()

        _mZip.OemCodePage = CodePage

        'Check to see if the file EXISTS, if not throw an exception
        If Not File.Exists(Source) Then
            Throw New FileNotFoundException(Source)
        End If

        If Not Directory.Exists(Destination) Then
            ' The folder is created first so each entry's Extract gets an existing target.
            Directory.CreateDirectory(Destination)
        End If

        'Read and Decompress the input file
        If Not _mZip.OpenZip(Source) Then
            ' The message is taken from the OpenZip error node of LastErrorXml rather than
            ' from the full log text.
            Dim err As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/OpenZip/error", _mZip.LastErrorXml)
            _mEvents.FireError(0, "ExecuteDecompress", "Could not open '" & Source & "'. Error was '" & err & "'", "", 0)
            Exit Sub
        End If
        Dim numEntries As Integer = _mZip.NumEntries

        'Set Password
        If Password.Trim().Length > 0 Then
            ' The password is verified before any entry is extracted, so a wrong password
            ' stops the task with nothing written.
            _mZip.DecryptPassword = Password
            If Not _mZip.VerifyPassword() Then
                _mZip.CloseZip()
                Throw New Exception("The password for the zip file " & Source & " is invalid.")
            End If
        End If

        _mZip.OverwriteExisting = OverwriteDestination

        Dim ctr As Integer = 0
        ' Entries run from index 0 to numEntries - 1, and an empty archive skips the loop. A
        ' failed entry raises an error event, and the loop continues with the next one.
        Do While ctr <= numEntries - 1
            Dim e As ZipEntry = _mZip.GetEntryByIndex(ctr)

            If Not e.Extract(Destination) Then
                Dim err As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Extract/error", _mZip.LastErrorXml)
                _mEvents.FireError(0, "ExecuteDecompress", "Could not extract '" & e.FileName & "' from '" & Source & "'. Error was: " & err, "", 0)
            End If

            ctr = ctr + 1
        Loop

        _mZip.CloseZip()

    End Sub

    ''' <summary>
    ''' Each instance gets its own Zip object, unlocked before any use.
    ''' </summary>
    Sub New()
        _mZip = New Zip()

        'Unlock the Chilkat component with the license code
        _mZip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
    End Sub
End Class
