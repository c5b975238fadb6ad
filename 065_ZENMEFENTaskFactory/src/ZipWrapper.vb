' Wraps a Chilkat Zip object to build a .zip archive or a self-extracting .exe from one file or a
' whole folder, or to extract every entry of an archive into a folder. Settings come from
' CompressionBase (Source, Destination, TaskAction, OverwriteDestination, Password, CodePage) and
' from this class's IZip properties, which must be set before Execute is called. Execute keeps the
' SSIS component events and dispatches on TaskAction. Compression reports failures by throwing,
' while decompression reports an unopenable archive or a failed entry through FireError.
Imports Chilkat
Imports System.IO
Imports GarbeNix.TaskFactory

Public Class ZipWrapper : Inherits CompressionBase : Implements IZip

    Private _createSelfExtractingExe As Boolean = False
    Private _includeSubdirectories As Boolean = False
    Private _temporaryDirectory As String = String.Empty

    Private _zipCompressionLevel As Enums.CompressionLevelEnum = Enums.CompressionLevelEnum.None

    ''' <summary>
    ''' One Zip instance, created in the constructor, serves both paths, so properties set on it in
    ''' one Execute call stay set for the next.
    ''' </summary>
    Private _zip As Chilkat.Zip

    Private _componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents

    Public Sub New()
        _zip = New Chilkat.Zip
        _zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
    End Sub

    Public Property CreateSelfExtractingExe As Boolean Implements IZip.CreateSelfExtractingExe
        Get
            Return _createSelfExtractingExe
        End Get
        Set(ByVal value As Boolean)
            _createSelfExtractingExe = value
        End Set
    End Property

    Public Property TemporaryDirectory As String Implements IZip.TemporaryDirectory
        Get
            Return _temporaryDirectory
        End Get
        Set(ByVal value As String)
            _temporaryDirectory = value
        End Set
    End Property

#Region "Methods"

#Region "Overrides/Overloads"

    Public Overrides Sub Execute(ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)

        _componentEvents = componentEvents

        Select Case MyBase.TaskAction

            Case Enums.CompressionTaskActionEnum.Compress
                ExecuteCompress()

            Case Enums.CompressionTaskActionEnum.Decompress
                ExecuteDecompress()

        End Select

    End Sub

#End Region

#Region "Subs/Functions"

    Private Sub ExecuteCompress()

        ' OemCodePage is taken from CodePage so entry names are encoded with the code page the
        ' task is configured for.
        _zip.SetCompressionLevel(Me.ZipCompressionLevel)
        _zip.OemCodePage = Me.CodePage

        If Right(Source, 1) = "\" Then
            Source = Source.Substring(0, Source.Length - 1)
        End If

        Dim Dest As String = Destination
        Dim IsDir As Boolean = False

        Dim ActualExtension As String = ".zip"

        If System.IO.Directory.Exists(Dest) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        ' A folder source is allowed and marked with IsDir, which later selects AppendFiles
        ' instead of AppendOneFileOrDir.
        If System.IO.Directory.Exists(Source) Then
            IsDir = True
        Else
            If File.Exists(Source) = False Then
                Throw New Exception(Source & " does not exist")
            End If
        End If

        If OverwriteDestination = True Then
            If System.IO.File.Exists(Dest) Then
                System.IO.File.Delete(Dest)
            End If
        Else
            If System.IO.File.Exists(Dest) Then
                Throw New Exception("The file " & Destination & " exists and the setting for Overwrite Destination is set to false")
            End If
        End If

        ' An empty or Nothing TemporaryDirectory falls back to the current user's Documents folder
        ' as the library's TempDir.
        If String.IsNullOrEmpty(TemporaryDirectory) Then
            _zip.TempDir = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Else : _zip.TempDir = Me.TemporaryDirectory
        End If

        Dim success As Boolean

        ' NewZip starts the archive for Dest; the entries appended next reach disk only through
        ' WriteExe or WriteZipAndClose below.
        success = _zip.NewZip(Dest)

        If success <> True Then
            Throw New Exception("Could not create " & Dest & ". Error was " & _zip.LastErrorText)
        End If

        Dim APIresult As Boolean

        If IsDir Then
            ' Example: Source "C:\data" becomes the pattern "C:\data\*", adding the folder's
            ' files, and its subfolders only when IncludeSubdirectories is True.
            APIresult = _zip.AppendFiles(Source & "\*", Me._includeSubdirectories)
        Else : APIresult = _zip.AppendOneFileOrDir(Source, False)
        End If

        If APIresult <> True Then
            Throw New Exception("Could not add " & Source & " to " & Dest & ". Error was " & _zip.LastErrorText)
        End If

        ' In the self-extracting branch a password is applied with the Encryption, 128-bit key
        ' length and PasswordProtect settings before WriteExe; a password of only spaces counts as
        ' none because of Trim.
        If Me._createSelfExtractingExe = True Then
            _zip.AutoTemp = True

            If Password.Trim.Length > 0 Then
                _zip.Encryption = 4
                _zip.EncryptKeyLength = 128
                _zip.PasswordProtect = True
                _zip.SetPassword(Me.Password)
            End If

            If _zip.WriteExe(Dest) = False Then
                Throw New Exception("Could not create file: " & _zip.LastErrorText)
            End If

            ' ActualExtension becomes ".exe" so the extension check below compares against the
            ' kind of file really written.
            ActualExtension = ".exe"
        Else
            _zip.SetCompressionLevel(Me._zipCompressionLevel)

            If Password.Trim.Length > 0 AndAlso Me._createSelfExtractingExe = False Then
                _zip.PasswordProtect = True
                _zip.SetPassword(Me.Password)
            End If

            If _zip.WriteZipAndClose() = False Then
                Throw New Exception("Could not create " & Dest & ". Error was " & _zip.LastErrorText)
            End If
        End If

        ' This comparison is case-sensitive, so a destination such as "Archive.ZIP" raises the
        ' warning; the warning does not stop the task.
        If ActualExtension <> System.IO.Path.GetExtension(Destination) Then
            _componentEvents.FireWarning(0, "CompressionTask", "The extension for the destination ('" & System.IO.Path.GetExtension(Destination) _
                & "') does not match the extension for the file created ('" & ActualExtension & "'). You may have trouble opening this file.", String.Empty, 0)
        End If
    End Sub

    Private Sub ExecuteDecompress()

        _zip.OemCodePage = Me.CodePage

        If File.Exists(Source) = False Then
            Throw New IO.FileNotFoundException(Source)
        End If

        ' CreateDirectory also creates any missing parent folders, so a nonexistent Destination
        ' path is accepted.
        If Directory.Exists(Destination) = False Then
            IO.Directory.CreateDirectory(Destination)
        End If

        ' An archive that cannot be opened is reported through FireError, with the message read
        ' from LastErrorXml at the OpenZip error node, and the method returns without throwing.
        If Not _zip.OpenZip(Source) Then
            Dim errorString As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/OpenZip/error", _zip.LastErrorXml)
            Dim fireAgain As Boolean = _componentEvents.FireError(0, "ExecuteDecompress", "Could not open '" & Source & "'. Error was '" & errorString & "'", String.Empty, 0)
            Exit Sub
        End If

        Dim numEntries As Integer = _zip.NumEntries

        ' The password for the zip is set in the .DecryptPassword
        ' property of the Zip object.  For a zip that is encrypted
        ' with AES, the .ExpandFiles method will automatically
        ' detect that the zip is encrypted and decrypt using the
        ' password supplied in the .DecryptPassword property.
        ' For non-AES encrypted zips, the .DecryptXX methods
        ' should be called prior to unzipping.

        If Me.Password.Trim.Length > 0 Then
            _zip.DecryptPassword = Me.Password
            ' The password is checked once before any extraction, and the archive is closed before
            ' the exception so it is not left open.
            If _zip.VerifyPassword = False Then
                _zip.CloseZip()
                Throw New Exception("The password for the zip file " & Source & " is invalid.")
            End If
        End If

        ' OverwriteExisting mirrors OverwriteDestination, so the library decides per entry whether
        ' an existing file may be replaced.
        _zip.OverwriteExisting = Me.OverwriteDestination

        For index As Integer = 0 To numEntries - 1

            Dim e As ZipEntry = _zip.GetEntryByIndex(index)

            ' A failed entry is reported through FireError and the loop continues with the next
            ' one, so the folder can end up with only part of the archive.
            If e.Extract(Destination) = False Then
                Dim errorString As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Extract/error", _zip.LastErrorXml)

                Dim fireAgain As Boolean = _componentEvents.FireError(0, "ExecuteDecompress", "Could not extract '" & e.FileName & "' from '" & Source & "'. Error was: " & errorString, String.Empty, 0)
            End If

        Next

        _zip.CloseZip()

    End Sub
#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Holds the level that ExecuteCompress passes to SetCompressionLevel; it defaults to None.
    ''' </summary>
    Public Property ZipCompressionLevel As Enums.CompressionLevelEnum Implements IZip.ZipCompressionLevel
        Get
            Return Me._zipCompressionLevel
        End Get
        Set(ByVal value As Enums.CompressionLevelEnum)
            Me._zipCompressionLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Only read when Source is a folder, as the recursion flag given to AppendFiles.
    ''' </summary>
    Public Property IncludeSubdirectories As Boolean Implements IZip.IncludeSubdirectories
        Get
            Return Me._includeSubdirectories
        End Get
        Set(ByVal value As Boolean)
            Me._includeSubdirectories = value
        End Set
    End Property

#End Region
End Class
