Imports System.Xml

''' <summary>The SFTP connection manager keeps its settings when the package is saved and reopened.</summary>
Public Class SftpConnectionManagerTests

    <Fact>
    Public Sub SaveAndLoad_KeepsIgnoreServerIPOff()
        Dim saved As New ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager() With {.Host = "ftp.example", .IgnoreServerIP = False}
        Dim doc As New XmlDocument()
        saved.SaveToXML(doc, Nothing)

        Dim loaded As New ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager()
        loaded.LoadFromXML(doc.DocumentElement, Nothing)

        Assert.Equal("ftp.example", loaded.Host)
        Assert.False(loaded.IgnoreServerIP)
    End Sub

End Class
