' Wraps a Chilkat UnixCompress object to turn one file into a Unix .Z file or expand one back,
' using the TaskAction, Source, Destination and OverwriteDestination values inherited from
' CompressionBase. Execute stores the SSIS component events so the compress path can raise a
' warning, then dispatches on TaskAction; any other action does nothing. Every failure is reported
' by throwing an exception, carrying the library's LastErrorText where the library call failed.
Imports System.IO
Imports Chilkat
Imports GarbeNix.Common

Public Class ZWrapper : Inherits CompressionBase

    Private ReadOnly _z As Chilkat.UnixCompress

    Private Const _extension As String = ".z"

    Private _componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents

    Public Sub New()
        _z = New Chilkat.UnixCompress
        Dim result As Boolean = _z.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
    End Sub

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

#Region "Functions/Subs"

    Private Sub ExecuteCompress()

        ' The trailing backslash is trimmed on the inherited Source itself, so "C:\data\" becomes
        ' "C:\data" and stays that way after the call, before the directory and file checks run.
        If Right(Source, 1) = "\" Then
            Source = Source.Substring(0, Source.Length - 1)
        End If

        Dim Dest As String = Destination

        If System.IO.Directory.Exists(Destination) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        If System.IO.Directory.Exists(Source) Then
            Throw New Exception("A .Z file cannot be used with a directory. Please choose a source that is a single file")
        End If

        If File.Exists(Source) = False Then
            Throw New Exception(Source & " does not exist")
        End If

        ' OverwriteDestination has only two values here: True deletes an existing destination file
        ' before compressing, False aborts if one exists.
        If OverwriteDestination = True Then
            If System.IO.File.Exists(Dest) Then
                System.IO.File.Delete(Dest)
            End If
        ElseIf OverwriteDestination = False Then
            If System.IO.File.Exists(Dest) Then
                Throw New Exception("The file " & Destination & " exists and the setting for Overwrite Destination is set to false")
            End If
        End If

        Dim success As Boolean = _z.CompressFile(Source, Dest)

        If success Then
            ' The check ignores case, so "log.Z" counts as matching ".z"; a mismatch only warns,
            ' and the compressed file is kept.
            If Not String.Equals(_extension, System.IO.Path.GetExtension(Destination), System.StringComparison.OrdinalIgnoreCase) Then
                _componentEvents.FireWarning(0, "CompressionTask", "The extension for the destination file ('" & System.IO.Path.GetExtension(Destination) & "') does not match the extension for the file created ('.z'). You may have trouble opening this file.", String.Empty, 0)
            End If
        Else
            Throw New Exception("Could not compress " & Source & ":" & _z.LastErrorText)
        End If

    End Sub

    Private Sub ExecuteDecompress()

        Dim temp = String.Empty
        If File.Exists(Source) = False Then
            Throw New System.IO.FileNotFoundException(Source)
        End If

        ' The path passed to UncompressFile is Destination when no directory by that name
        ' exists. Otherwise it is the source's name without its extension inside that folder.
        If Directory.Exists(Destination) = False Then
            temp = Destination
        Else
            ' Example: Destination "C:\out" as an existing folder and Source "C:\in\log.txt.Z"
            ' give "C:\out\log.txt", since only the last extension is stripped.
            temp = Path.Combine(Destination, Path.GetFileNameWithoutExtension(Source))
        End If

        ' No file is deleted here when overwriting is allowed; the existing path is passed to
        ' UncompressFile as it stands.
        If Not OverwriteDestination AndAlso File.Exists(temp) Then
            Throw New Exception("The file " & temp & " exists and the setting for Overwrite Destination is set to false")
        End If

        If Not _z.UncompressFile(Source, temp) Then
            Throw New Exception("Could not decompress " & Source & " to " & Destination & ":" & _z.LastErrorText)
        End If

    End Sub
#End Region

End Class
