''' <summary>
''' Handles a single file in bz2 format only. A directory is rejected as either the source or the
''' destination.
''' </summary>
Public Class Bz2Wrapper
    Inherits CompressionBase
#Region "Class level variables"
    Private ReadOnly _zip As Chilkat.Bz2
    Private ReadOnly _defaultExtension As String
    Dim _componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents
#End Region

    Public Sub New()

        _zip = New Chilkat.Bz2
        _defaultExtension = ".bz2"

        _zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")

    End Sub

#Region "Overriden methods"
    Public Overrides Sub Execute(componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)
        ' This is kept for the extension warning in CompressFile, so it must be set before
        ' CompressFile runs.
        _componentEvents = componentEvents

        ' Any other TaskAction value does nothing.
        Select Case Me.TaskAction

            Case Enums.CompressionTaskActionEnum.Compress
                CompressFile()

            Case Enums.CompressionTaskActionEnum.Decompress
                DeCompressFile()

        End Select

    End Sub
#End Region

#Region "Compress and Decompress"
    Private Sub CompressFile()

        Dim destinationFile As String

        'make sure that the directory doesn't end with \, since it will cause an error in .net 4
        If (Right(Source, 1) = "\") Then
            Source = Source.Substring(0, Source.Length - 1)
        End If


        destinationFile = Destination


        If System.IO.Directory.Exists(destinationFile) Then
            Throw New System.Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        If System.IO.Directory.Exists(Source) Then
            Throw New System.Exception("A Bz2 file cannot be used with a directory. Please choose a source that is a single file")
        End If

        If Not System.IO.File.Exists(Source) Then
            Throw New System.Exception(Source & " does not exist")
        Else

            'check to see if the file exists and overwritedestination is true
            If OverwriteDestination Then
                If System.IO.File.Exists(destinationFile) Then
                    System.IO.File.Delete(destinationFile)
                End If

                'if the file doesn't exist and overwrite destination is false, throw an error
            ElseIf Not OverwriteDestination Then
                If System.IO.File.Exists(destinationFile) Then
                    Throw New System.Exception("The file " & Destination & " exists and the setting for Overwrite Destination is set to false")
                End If

            End If

        End If

        'we don't need to check to overwritedestination, since we've already checked for it
        If _zip.CompressFile(Source, destinationFile) Then

            'if we have an extension in Work.CompressedFileExtension (set through the UI), make sure that 
            'the final filename will match that value. You cannot append a user-defined extension to a 
            'constructed filename in the destination.
            If _defaultExtension <> System.IO.Path.GetExtension(Destination) Then
                _componentEvents.FireWarning(0, "CompressionTask", String.Concat("The extension for the destination file ('", System.IO.Path.GetExtension(Destination), "') does not match the extension for the file created ('", _defaultExtension, "'). You may have trouble opening this file."), "", 0)
            End If

        Else
            Throw New System.Exception(String.Concat("Could not compress ", Source, ":", _zip.LastErrorText))
        End If

    End Sub

    ''' <summary>
    ''' An existing destination is replaced only when OverwriteDestination is set.
    ''' </summary>
    Private Sub DeCompressFile()

        If Not System.IO.File.Exists(Source) Then
            Throw New System.IO.FileNotFoundException(Source)
        End If

        If System.IO.Directory.Exists(Destination) Then
            Throw New System.Exception("Directories cannot be used as the destination for compressed files. Please choose a destination that points to a file.")
        End If

        If Not OverwriteDestination AndAlso System.IO.File.Exists(Destination) Then
            Throw New System.Exception("The file " & Destination & " exists and the setting for Overwrite Destination is set to false")
        End If

        If Not _zip.UncompressFile(Source, Destination) Then
            Throw New System.Exception(String.Concat("Could not decompress ", Source, " to ", Destination, ":", _zip.LastErrorText))
        End If
    End Sub
#End Region

End Class
