Imports ZENMEFEN.TaskFactory.SFTP

Public Class EdtFtpNetProSftpTests

    <Fact>
    Public Sub Connect_WithoutConnectionType_FailsValidationBeforeContactingAServer()
        Dim connection As New EdtFtpNetProSftp() With {.Host = "127.0.0.1", .Port = 1}

        Dim ex = Assert.Throws(Of Exception)(Sub() connection.Connect())

        Assert.Contains("Connection type is not set", ex.Message)
        Assert.False(connection.IsConnected)
    End Sub

    ''' <summary>
    ''' A plain FTP server on the loopback address: it logs anyone in, keeps a working folder per
    ''' session and lists the entries given for each folder (a name ending in "/" is a folder).
    ''' </summary>
    Private NotInheritable Class LoopbackFtpServer
        Implements IDisposable

        Private ReadOnly _listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Private ReadOnly _folders As Dictionary(Of String, String())

        Public Sub New(ByVal folders As Dictionary(Of String, String()))
            _folders = folders
            _listener.Start()
            Dim accepting As New Threading.Thread(AddressOf Accept) With {.IsBackground = True}
            accepting.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return DirectCast(_listener.LocalEndpoint, Net.IPEndPoint).Port
            End Get
        End Property

        Private Sub Accept()
            Try
                While True
                    Dim client = _listener.AcceptTcpClient()
                    Dim session As New Threading.Thread(Sub() Serve(client)) With {.IsBackground = True}
                    session.Start()
                End While
            Catch ex As Exception
                ' The listener was stopped.
            End Try
        End Sub

        Private Sub Serve(ByVal client As Net.Sockets.TcpClient)
            Using client
                Dim reader As New IO.StreamReader(client.GetStream(), Text.Encoding.ASCII)
                Dim writer As New IO.StreamWriter(client.GetStream(), Text.Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                Dim folder = "/"
                Dim passive As Net.Sockets.TcpListener = Nothing
                Try
                    writer.WriteLine("220 ready")
                    Do
                        Dim line = reader.ReadLine()
                        If line Is Nothing Then Exit Do
                        Dim parts = line.Split(New Char() {" "c}, 2)
                        Dim argument = If(parts.Length > 1, parts(1), String.Empty)
                        Select Case parts(0).ToUpperInvariant()
                            Case "USER"
                                writer.WriteLine("331 password please")
                            Case "PASS"
                                writer.WriteLine("230 logged in")
                            Case "SYST"
                                writer.WriteLine("215 UNIX Type: L8")
                            Case "PWD"
                                writer.WriteLine("257 """ & folder & """ is the current folder")
                            Case "CWD"
                                Dim target = If(argument.StartsWith("/"), argument, folder.TrimEnd("/"c) & "/" & argument)
                                If _folders.ContainsKey(target) Then
                                    folder = target
                                    writer.WriteLine("250 ok")
                                Else
                                    writer.WriteLine("550 no such folder")
                                End If
                            Case "TYPE", "OPTS", "MODE", "STRU", "NOOP"
                                writer.WriteLine("200 ok")
                            Case "PASV"
                                passive = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
                                passive.Start()
                                Dim dataPort = DirectCast(passive.LocalEndpoint, Net.IPEndPoint).Port
                                writer.WriteLine(String.Format("227 Entering Passive Mode (127,0,0,1,{0},{1})", dataPort \ 256, dataPort Mod 256))
                            Case "LIST"
                                writer.WriteLine("150 listing")
                                Using data = passive.AcceptTcpClient()
                                    Dim listing As New IO.StreamWriter(data.GetStream(), Text.Encoding.ASCII) With {.NewLine = vbCrLf}
                                    For Each entry In _folders(folder)
                                        If entry.EndsWith("/") Then
                                            listing.WriteLine("drwxr-xr-x 2 owner group 4096 Jan 01 00:00 " & entry.TrimEnd("/"c))
                                        Else
                                            listing.WriteLine("-rw-r--r-- 1 owner group 5 Jan 01 00:00 " & entry)
                                        End If
                                    Next
                                    listing.Flush()
                                End Using
                                passive.Stop()
                                writer.WriteLine("226 done")
                            Case "QUIT"
                                writer.WriteLine("221 bye")
                                Exit Do
                            Case Else
                                writer.WriteLine("502 not implemented")
                        End Select
                    Loop
                Catch ex As IO.IOException
                    ' The client went away.
                End Try
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Stop()
        End Sub
    End Class

    Private Shared Function ConnectionTo(ByVal server As LoopbackFtpServer) As EdtFtpNetProSftp
        Return New EdtFtpNetProSftp() With {.ConnectionType = ConnectionType.FTP, .Host = "127.0.0.1", .Port = server.Port, .Username = "anna", .Password = "secret"}
    End Function

    <Fact>
    Public Sub DoesRemoteFileExist_FindsAFileInAOneLetterFolder()
        Using server As New LoopbackFtpServer(New Dictionary(Of String, String()) From {
                {"/", {"a/"}},
                {"/a", {"data.csv"}}})
            Dim connection = ConnectionTo(server)

            Assert.True(connection.DoesRemoteFileExist("a/data.csv"))
            Assert.Equal("/", connection.WorkingDirectory)
        End Using
    End Sub

    <Fact>
    Public Sub UploadFile_OfALocalFileThatCannotBeRead_FailsInsteadOfRetrying()
        Dim localFile = IO.Path.GetTempFileName()
        Try
            Using server As New LoopbackFtpServer(New Dictionary(Of String, String()) From {{"/", {}}}),
                  writing As New IO.FileStream(localFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.None)
                Dim connection = ConnectionTo(server)
                Dim failure As Exception = Nothing
                Dim upload As New Threading.Thread(
                    Sub()
                        Try
                            connection.UploadFile(localFile, "data.csv")
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub) With {.IsBackground = True}

                upload.Start()

                ' Each retry waits 10 seconds, so an upload that is still running after 25 has
                ' retried at least twice.
                Assert.True(upload.Join(TimeSpan.FromSeconds(25)), "the upload is still retrying")
                Assert.IsAssignableFrom(Of IO.IOException)(failure)
            End Using
        Finally
            IO.File.Delete(localFile)
        End Try
    End Sub

End Class
