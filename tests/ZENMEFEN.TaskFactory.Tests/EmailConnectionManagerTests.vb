''' <summary>The Email connection manager's settings through its saved connection string.</summary>
Public Class EmailConnectionManagerTests

    <Fact>
    Public Sub ConnectionString_KeepsTheSavedTimeoutAndSmtpUser()
        Dim saved As New EmailConnectionManager.EmailConnectionManager()
        saved.ServerTimeout = 120
        saved.SMTPConnectionUsername = "mailer"

        Dim loaded As New EmailConnectionManager.EmailConnectionManager()
        loaded.ConnectionString = saved.ConnectionString

        Assert.Equal(120, loaded.ServerTimeout)
        Assert.Equal("mailer", loaded.SMTPConnectionUsername)
    End Sub
End Class
