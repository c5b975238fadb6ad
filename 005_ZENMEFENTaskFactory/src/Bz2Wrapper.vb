' Compresses one file into a .bz2 file, or decompresses one, as a CompressionBase implementation
' around a single Chilkat.Bz2 object. Execute keeps the event sink and branches on TaskAction.
' Each branch checks the paths and the overwrite rule before calling Chilkat, and turns a False
' result into an exception that carries LastErrorText.
Imports System.IO

Public Class Bz2Wrapper
    Inherits CompressionBase
    ''' <summary>
    ''' One Chilkat instance per wrapper, unlocked in the constructor and reused by both branches.
    ''' </summary>
    Private ReadOnly _mBz2 As New Chilkat.Bz2
    Private ReadOnly _mExtension As String = ".bz2"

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
        ' Fix the source
        If Right(Me.Source, 1) = "\" Then
            Me.Source = Me.Source.Substring(0, Me.Source.Length - 1)
        End If
        Dim mDestination As String
        mDestination = Me.Destination
        ' A .bz2 output needs a file name, so an existing folder as the destination is refused
        ' before any work starts.
        If Directory.Exists(mDestination) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        ' Bz2 holds a single stream, so a folder as the source is rejected.
        If Directory.Exists(Me.Source) Then
            Throw New Exception("A Bz2 file cannot be used with a directory. Please choose a source that is a single file")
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

        ' The extension check only runs after a successful write, and it only warns. For example,
        ' "out.zip" yields ".zip" against ".bz2", and the file is still kept.
        If _mBz2.CompressFile(Me.Source, mDestination) Then
            If _mExtension <> System.IO.Path.GetExtension(Me.Destination) Then
                _mEvents.FireWarning(0, "CompressionTask", _
                    "The extension for the destination file ('" & System.IO.Path.GetExtension(Me.Destination) & "') does not match the extension for the file created ('" & _mExtension & "'). You may have trouble opening this file.", _
                    "", 0)
            End If
        Else
            Throw New Exception("Could not compress " + Me.Source + ":" + _mBz2.LastErrorText)
        End If

    End Sub

    ''' <summary>
    ''' Decompression needs a file destination, because a .bz2 file carries no stored name to
    ''' place inside a folder. An existing file is replaced only when OverwriteDestination is set.
    ''' </summary>
    Private Sub ExecuteDecompress()
        If File.Exists(Me.Source) = False Then
            Throw New FileNotFoundException(Me.Source)
        End If
        If Directory.Exists(Me.Destination) Then
            Throw New Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If
        If Not Me.OverwriteDestination AndAlso File.Exists(Me.Destination) Then
            Throw New Exception("The file " + Me.Destination + " exists and the setting for Overwrite Destination is set to false")
        End If
        ' A False result from Chilkat becomes an exception, so the task reports the failure
        ' through its catch block.
        If _mBz2.UncompressFile(Me.Source, Me.Destination) = False Then
            Throw New Exception("Could not decompress " + Me.Source + " to " + Me.Destination + ":" + _mBz2.LastErrorText)
        End If

    End Sub
    ''' <summary>
    ''' The component is unlocked before any compress or decompress call can run on it.
    ''' </summary>
    Public Sub New()

        Me._mBz2.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")

    End Sub
End Class
