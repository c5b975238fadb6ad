' Compresses one file into a gzip file, or decompresses one, as a CompressionBase implementation
' around a Chilkat.Gzip object. Execute keeps the event sink and branches on TaskAction. Each
' branch checks its paths and the overwrite rule before calling Chilkat, and turns a False result
' into an exception carrying LastErrorText. When decompressing into an existing folder, the file
' name stored in the gzip file is used, and IsInsideFolder rejects a name that would land outside
' that folder.
Imports System.IO


Public Class GZipWrapper
    Inherits CompressionBase
    Private ReadOnly _mGZip As New Chilkat.Gzip
    ''' <summary>
    ''' This extension is compared with the destination's only to raise a warning.
    ''' </summary>
    Private Const MExtension As String = ".gz"
    ''' <summary>
    ''' Stored by Execute so that ExecuteCompress can raise its extension warning.
    ''' </summary>
    Private _mEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents

    Public Overrides Sub Execute(ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)
        _mEvents = componentEvents
        ' There is no Case Else, so any other action value returns without doing anything.
        Select Case Me.TaskAction
            Case Enums.CompressionTaskActionEnum.Compress
                Me.ExecuteCompress()
            Case Enums.CompressionTaskActionEnum.Decompress
                Me.ExecuteDecompress()
        End Select
    End Sub

    Private Sub ExecuteCompress()
        ' Make sure directory sep is not the last piece
        If Right(Me.Source, 1) = "\" Then
            Me.Source = Me.Source.Substring(0, Me.Source.Length - 1)
        End If

        Dim mDestination As String
        mDestination = Me.Destination
        ' Compressed output must be a file, so an existing folder as the destination fails before
        ' any work.
        If Directory.Exists(Me.Destination) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        ' Gzip holds one stream, so a folder as the source is rejected.
        If Directory.Exists(Me.Source) Then
            Throw New Exception("A GZip file needs a source to be a single file.")
        End If

        'Check to see if the source files exists.
        If File.Exists(Me.Source) = False Then
            Throw New Exception(Me.Source + " does not exist")
        End If
        'Check to see if destination exists and if overwrite is true delete the destination.
        If Me.OverwriteDestination = True Then
            If File.Exists(mDestination) = True Then
                File.Delete(mDestination)
            End If
        ElseIf Me.OverwriteDestination = False Then
            If File.Exists(mDestination) Then
                Throw New Exception("The file " + Me.Destination + " exists and the setting for Overwrite Destination is set to false")
            End If
        End If

        If _mGZip.CompressFile(Me.Source, mDestination) Then
            ' This only warns, after a successful write. For example, "out.zip" yields ".zip"
            ' against ".gz", and the file is still kept.
            If MExtension <> System.IO.Path.GetExtension(Me.Destination) Then
                _mEvents.FireWarning(0, "CompressionTask", _
                    "The extension for the destination file ('" & System.IO.Path.GetExtension(Me.Destination) & "') does not match the extension for the file created ('.gz'). You may have trouble opening this file.", _
                    "", 0)
            End If
        Else
            Throw New Exception("Could not compress " + Me.Source + ":" + _mGZip.LastErrorText)
        End If

    End Sub

    Private Sub ExecuteDecompress()
        If File.Exists(Me.Source) = False Then
            Throw New FileNotFoundException(Me.Source)
        End If
        ' When the destination is an existing folder, ExamineFile reads the name recorded in the
        ' gzip file and it is appended to the folder. For example, C:\out plus a.txt gives
        ' C:\out\a.txt, which becomes the destination.
        If Directory.Exists(Me.Destination) Then
            _mGZip.ExamineFile(Me.Source)
            Dim mTarget As String = Me.Destination + "\" + _mGZip.Filename
            ' A stored name such as ..\x.txt resolves outside the folder and is refused before
            ' anything is written.
            If Not IsInsideFolder(Me.Destination, mTarget) Then
                Throw New Exception("The file name stored in " + Me.Source + " does not point to a file inside " + Me.Destination)
            End If
            Me.Destination = mTarget
        End If
        ' Unlike compression, nothing is deleted here; with overwrite set, the existing path goes
        ' straight to UncompressFile.
        If Not Me.OverwriteDestination AndAlso File.Exists(Me.Destination) Then
            Throw New Exception("The file " + Me.Destination + " exists and the setting for Overwrite Destination is set to false")
        End If
        If _mGZip.UncompressFile(Me.Source, Me.Destination) = False Then
            Throw New Exception("Could not decompress " + Me.Source + " to " + Me.Destination + ":" + _mGZip.LastErrorText)
        End If
    End Sub

    ''' <summary>
    ''' Normalizes both paths and makes the folder end in exactly one separator, then requires the
    ''' target to start with it. For example, C:\out becomes C:\out\, so C:\out\a.txt passes while
    ''' C:\outside\a.txt and C:\x.txt fail.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal folder As String, ByVal target As String) As Boolean
        Dim mFolder As String = Path.GetFullPath(folder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar
        Dim mTarget As String = Path.GetFullPath(target)
        ' The length test rejects a target equal to the folder itself, such as one built from an
        ' empty stored name.
        Return mTarget.Length > mFolder.Length AndAlso mTarget.StartsWith(mFolder, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' The component is unlocked before either branch can use it.
    ''' </summary>
    Public Sub New()
        Me._mGZip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
    End Sub
End Class
