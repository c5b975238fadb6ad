Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Text

Namespace EmailConnectionManager

    ''' <summary>
    ''' The outgoing (SMTP) account of the Email connection manager. Each SendMail opens its own
    ''' SMTP session; TLS and SSL both turn on an encrypted session (STARTTLS).
    ''' </summary>
    Public Class SMTPConnectionManager
        Inherits BaseMailConnection
        Implements IOutgoingMailConnection

        Private _encryptionType As Enums.MailEncryptionTypeEnum = Enums.MailEncryptionTypeEnum.None
        Private _reuseConnection As Boolean
        Private ReadOnly _sessionLog As New StringBuilder()

        Public Property EncryptionType As Enums.MailEncryptionTypeEnum Implements IOutgoingMailConnection.EncryptionType
            Get
                Return _encryptionType
            End Get
            Set(value As Enums.MailEncryptionTypeEnum)
                _encryptionType = value
            End Set
        End Property

        Public Overrides Property ReuseConnection As Boolean
            Get
                Return _reuseConnection
            End Get
            Set(value As Boolean)
                _reuseConnection = value
            End Set
        End Property

        Public Overrides ReadOnly Property SessionLog As String
            Get
                Return _sessionLog.ToString()
            End Get
        End Property

        ''' <summary>
        ''' No session stays open between sends.
        ''' </summary>
        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Return False
            End Get
        End Property

        Private Sub Log(ByVal text As String)
            If KeepSessionLog Then
                _sessionLog.AppendLine(text)
            End If
        End Sub

        Private Function CreateClient() As SmtpClient
            Dim client As New SmtpClient(ServerAddress)
            If ServerPort > 0 Then
                client.Port = ServerPort
            End If
            If ServerTimeout > 0 Then
                client.Timeout = ServerTimeout * 1000
            End If
            client.EnableSsl = (_encryptionType <> Enums.MailEncryptionTypeEnum.None)
            If Not String.IsNullOrEmpty(UserName) Then
                client.Credentials = New NetworkCredential(UserName, Password)
            End If
            Return client
        End Function

        Private Shared Sub AddAddresses(ByVal target As MailAddressCollection, ByVal addresses As String)
            If String.IsNullOrEmpty(addresses) Then
                Return
            End If
            For Each address As String In addresses.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If address.Trim().Length > 0 Then
                    target.Add(address.Trim())
                End If
            Next
        End Sub

        Public Sub SendMail(ByVal messageTo As String, ByVal subject As String, ByVal body As String, ByVal sendFrom As String, ByVal cc As String, ByVal bcc As String,
                            ByVal attachments() As String, ByVal priority As Enums.MessagePriority, Optional ByVal usePlainText As Boolean = False) Implements IOutgoingMailConnection.SendMail
            Using message As New MailMessage()
                message.From = New MailAddress(sendFrom)
                AddAddresses(message.To, messageTo)
                AddAddresses(message.CC, cc)
                AddAddresses(message.Bcc, bcc)
                message.Subject = subject
                message.Body = body
                message.IsBodyHtml = Not usePlainText
                Select Case priority
                    Case Enums.MessagePriority.High
                        message.Priority = MailPriority.High
                    Case Enums.MessagePriority.Low
                        message.Priority = MailPriority.Low
                    Case Else
                        message.Priority = MailPriority.Normal
                End Select
                If attachments IsNot Nothing Then
                    For Each attachmentPath As String In attachments
                        If Not String.IsNullOrEmpty(attachmentPath) Then
                            message.Attachments.Add(New Attachment(attachmentPath))
                        End If
                    Next
                End If

                Using client As SmtpClient = CreateClient()
                    Try
                        Log(String.Format(CultureInfo.InvariantCulture, "Sending '{0}' to {1} through {2}:{3}", subject, messageTo, ServerAddress, ServerPort))
                        client.Send(message)
                        Log("Sent")
                    Catch ex As SmtpException
                        Log(ex.Message)
                        Throw New SendMailFailedException(ex.Message)
                    End Try
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Opens a connection to the server and checks that it greets with an SMTP 220 reply.
        ''' </summary>
        Public Overrides Sub TestConnect()
            Try
                Using tcp As New TcpClient()
                    Dim timeout As Integer = If(ServerTimeout > 0, ServerTimeout * 1000, 30000)
                    tcp.ReceiveTimeout = timeout
                    tcp.SendTimeout = timeout
                    tcp.Connect(ServerAddress, If(ServerPort > 0, ServerPort, 25))
                    Using reader As New StreamReader(tcp.GetStream(), Encoding.ASCII)
                        Dim greeting As String = reader.ReadLine()
                        Log(greeting)
                        If greeting Is Nothing OrElse Not greeting.StartsWith("220", StringComparison.Ordinal) Then
                            Throw New EmailConnectionFailedException("The server did not answer as an SMTP server: " & greeting)
                        End If
                    End Using
                End Using
            Catch ex As SocketException
                Throw New EmailConnectionFailedException(ex.Message)
            Catch ex As IOException
                Throw New EmailConnectionFailedException(ex.Message)
            End Try
        End Sub

    End Class

End Namespace
