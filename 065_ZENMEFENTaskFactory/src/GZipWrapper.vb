' Uses the Gzip component to compress one file into a .gz file, or to expand a .gz file into a
' file or a folder, as chosen by the TaskAction set on the base class. Execute stores the event
' sink for warnings and dispatches on the action. Errors are raised as exceptions for the caller
' to report. When decompressing into a folder, the wrapper takes the file name stored in the
' archive and checks that the result stays inside that folder.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.IO


Public Class GZipWrapper
    Inherits CompressionBase

    ''' <summary>
    ''' One Gzip object per wrapper, unlocked once in the constructor before any compress or
    ''' uncompress call.
    ''' </summary>
    Private ReadOnly _compressionManager As New Chilkat.Gzip
    ''' <summary>
    ''' Used only to warn when the destination name has another extension. The output is written
    ''' either way.
    ''' </summary>
    Private Const _compressedFileExtension As String = ".gz"
    Private _componentEvents As IDTSComponentEvents

#Region " Constructor for Setting the Key "
    Sub New()
        MyBase.New()
        Dim unlocked As Boolean
        unlocked = _compressionManager.UnlockComponent("CHILKAT_UNLOCK_CODE")
    End Sub

#End Region

#Region " Compression Method "
    ''' <summary>
    ''' An action of None matches no Case, so nothing is done.
    ''' </summary>
    Public Overrides Sub Execute(componentEvents As IDTSComponentEvents)
        _componentEvents = componentEvents
        Select Case MyBase.TaskAction
            Case Enums.CompressionTaskActionEnum.Compress
                CompressFile()
                Exit Select
            Case Enums.CompressionTaskActionEnum.Decompress
                UncompressFile()
                Exit Select
        End Select
    End Sub

    Private Sub CompressFile()
        ' Drops one trailing backslash, so C:\data\a.txt\ becomes C:\data\a.txt and the existence
        ' checks below test the file itself.
        If Right(MyBase.Source, 1) = "\" Then
            MyBase.Source = MyBase.Source.Substring(0, MyBase.Source.Length - 1)
        End If

        Dim GZipFileName As String = MyBase.Destination
        If Directory.Exists(MyBase.Destination) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        If Directory.Exists(MyBase.Source) Then
            Throw New Exception("A GZip file needs a source to be a single file.")
        End If

        If Not File.Exists(MyBase.Source) Then
            Throw New Exception(MyBase.Source & " does not exist")
        End If

        'check to see if file exists and overwrite option
        If MyBase.OverwriteDestination Then
            If File.Exists(GZipFileName) Then
                File.Delete(GZipFileName)
            End If
        End If
        If Not MyBase.OverwriteDestination Then
            If File.Exists(GZipFileName) Then
                Throw New Exception("The file " & MyBase.Destination & " exists and the setting for Overwrite Destination is set to false")
            End If
        End If

        'compress the file
        If _compressionManager.CompressFile(MyBase.Source, GZipFileName) Then
            If Not _compressedFileExtension = Path.GetExtension(MyBase.Destination) Then
                _componentEvents.FireWarning(0, "CompressionTask", "The extension for the destination file ('" &
                                              Path.GetExtension(MyBase.Destination) &
                                              "') does not match the extension for the file created ('.gz'). You may have trouble " &
                                              "opening this file.", "", 0)
            End If
        Else
            Throw New Exception("Could not compress " & MyBase.Source & ":" & _compressionManager.LastErrorText)
        End If
    End Sub

    ''' <summary>
    ''' If Destination is an existing folder, the archive header is read to get the stored file
    ''' name, and Destination becomes folder\name. For example, C:\out plus data.csv gives
    ''' C:\out\data.csv. Otherwise Destination is used as the file path.
    ''' </summary>
    Private Sub UncompressFile()

        If Not File.Exists(MyBase.Source) Then Throw New FileNotFoundException(MyBase.Source)

        If Directory.Exists(MyBase.Destination) Then
            Dim fileExists As Boolean = _compressionManager.ExamineFile(MyBase.Source)
            Dim targetPath As String = MyBase.Destination & "\" & _compressionManager.Filename
            ' Rejects a stored name containing .. segments that would resolve outside the
            ' destination folder.
            If Not IsInsideFolder(MyBase.Destination, targetPath) Then
                Throw New Exception("The file name '" & _compressionManager.Filename & "' stored in " & MyBase.Source &
                                    " points outside the destination folder " & MyBase.Destination)
            End If
            ' Rewrites the base Destination, so the overwrite check and error messages below use
            ' the full file path.
            MyBase.Destination = targetPath
        End If

        If Not MyBase.OverwriteDestination AndAlso File.Exists(MyBase.Destination) Then
            Throw New Exception("The file " & MyBase.Destination & " exists and the setting for Overwrite Destination is set to false")
        End If

        If Not _compressionManager.UncompressFile(MyBase.Source, MyBase.Destination) Then
            Throw New Exception("Could not decompress " & MyBase.Source & " to " & MyBase.Destination & ":" &
                                _compressionManager.LastErrorText)
        End If
    End Sub

    ''' <summary>
    ''' Compares full paths without regard to case, after forcing exactly one separator onto the end
    ''' of the folder. Example: folder C:\out and target C:\out\..\x.txt resolve to C:\out\ and
    ''' C:\x.txt, so the check fails. The added separator also stops C:\outer\x.txt from matching
    ''' C:\out.
    ''' </summary>
    Private Shared Function IsInsideFolder(folder As String, target As String) As Boolean
        Dim basePath As String = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) &
                                 Path.DirectorySeparatorChar
        Dim fullTarget As String = Path.GetFullPath(target)
        Return fullTarget.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

End Class
