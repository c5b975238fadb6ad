Imports ZENMEFEN.TaskFactory.SFTP

Public Class EdtFtpNetProSftpTests

    <Fact>
    Public Sub Connect_WithoutConnectionType_FailsValidationBeforeContactingAServer()
        Dim connection As New EdtFtpNetProSftp() With {.Host = "127.0.0.1", .Port = 1}

        Dim ex = Assert.Throws(Of Exception)(Sub() connection.Connect())

        Assert.Contains("Connection type is not set", ex.Message)
        Assert.False(connection.IsConnected)
    End Sub

End Class
