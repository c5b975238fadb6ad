' Compresses one file into a .z file or uncompresses one, using Chilkat's UnixCompress inside an
' SSIS task. Execute stores the component events sink and then dispatches on TaskAction to the
' compress or decompress routine. Both routines read Source, Destination and OverwriteDestination
' from the base class and share the one compressor built by the constructor. Failures are raised
' as exceptions; only an extension mismatch after compressing is reported as a warning.
Imports Chilkat

Public Class ZWrapper
    Inherits CompressionBase

    Private Const MExtension As String = ".z"
    ''' <summary>
    ''' Created once in the constructor and reused by every Execute call.
    ''' </summary>
    Private ReadOnly _mZip As UnixCompress
    ''' <summary>
    ''' Set by Execute before either routine runs, because ExecuteCompress needs it to raise the
    ''' extension warning.
    ''' </summary>
    Private _mEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents

    Public Overrides Sub Execute(ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)

        'Assign object level variable for tracking errors during LoadSource
        _mEvents = componentEvents

        'Based on what action we want to take, call the appropriate method
        Select Case TaskAction
            ' A TaskAction that matches neither case falls through, and nothing happens.
            Case Enums.CompressionTaskActionEnum.Compress
                'Compress a directory or file into a destination
                ExecuteCompress()
            Case Enums.CompressionTaskActionEnum.Decompress
                'Decompress a file into a destination directory
                ExecuteDecompress()
        End Select

    End Sub

    Private Sub ExecuteCompress()

        ' Are we compressing a directory or a specific file?
        If Right(Source, 1) = "\" Then
            ' Removes one trailing backslash, so C:\in\a.txt\ becomes C:\in\a.txt; this also
            ' changes the inherited Source value itself.
            Source = Source.Substring(0, Source.Length - 1)
        End If

        Dim destinationFilePath As String = Destination

        If IO.Directory.Exists(Destination) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        ' Only an existing single file is accepted, and these checks run before anything at the
        ' destination is deleted.
        If IO.Directory.Exists(Source) Then
            Throw New Exception("A .Z file cannot be used with a directory. Please choose a source that is a single file")
        ElseIf Not IO.File.Exists(Source) Then
            Throw New Exception(Source & " does not exist")
        End If

        'If the file exists, delete it only if the OverWriteDestination property is set to true
        If OverwriteDestination AndAlso IO.File.Exists(destinationFilePath) Then
            ' The old file is removed before compressing, so a failed compression leaves no
            ' destination file.
            IO.File.Delete(destinationFilePath)
        ElseIf Not OverwriteDestination AndAlso IO.File.Exists(destinationFilePath) Then
            Throw New Exception("The file " & Destination & " exists and the setting for Overwrite Destination is set to false")
        End If

        If _mZip.CompressFile(Source, destinationFilePath) Then
            ' The comparison ignores case, so .Z gives no warning; a mismatch only warns, and the
            ' file is still kept.
            If Not String.Equals(MExtension, IO.Path.GetExtension(Destination), StringComparison.OrdinalIgnoreCase) Then
                _mEvents.FireWarning(0, "CompressionTask", "The extension for the destination file ('" & IO.Path.GetExtension(Destination) & "') does not match the extension for the file created ('.z'). You may have trouble opening this file.", "", 0)
            End If
        Else
            Throw New Exception("Could not compress " & Source & ":" & _mZip.LastErrorText)
        End If

    End Sub

    Private Sub ExecuteDecompress()
        Dim destinationDirectoryPath As String = String.Empty

        If Not IO.File.Exists(Source) Then
            Throw New IO.FileNotFoundException(Source)
        End If

        ' A Destination that is not an existing directory is used as the output file path.
        ' Otherwise the output goes inside that directory, named after the source without its last
        ' extension: C:\in\data.csv.z into C:\out gives C:\out\data.csv.
        If Not IO.Directory.Exists(Destination) Then
            destinationDirectoryPath = Destination
        Else
            destinationDirectoryPath = IO.Path.Combine(Destination, IO.Path.GetFileNameWithoutExtension(Source))
        End If

        ' When overwriting is allowed, nothing is deleted here, unlike in the compress path.
        If Not OverwriteDestination AndAlso IO.File.Exists(destinationDirectoryPath) Then
            Throw New Exception("The file " & destinationDirectoryPath & " exists and the setting for Overwrite Destination is set to false")
        End If

        If Not _mZip.UncompressFile(Source, destinationDirectoryPath) Then
            Throw New Exception("Could not decompress " & Source & " to " & Destination & ":" & _mZip.LastErrorText)
        End If

    End Sub

    Sub New()
        _mZip = New UnixCompress()

        'Unlock the Chilkat component with the license code
        _mZip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
    End Sub

End Class
