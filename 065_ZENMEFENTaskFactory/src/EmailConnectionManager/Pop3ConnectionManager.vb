Namespace EmailConnectionManager

    ''' <summary>
    ''' The POP3 account of the Email connection manager, over Chilkat.MailMan. POP3 has one
    ''' mailbox and no folders or server-side search, so filters are applied to the downloaded
    ''' messages, and moving a message is not possible.
    ''' </summary>
    Public Class Pop3ConnectionManager
        Inherits BaseMailConnection
        Implements IPop3Connection, IIncomingMailConnection

        Private ReadOnly _connection As Chilkat.MailMan
        Private _reuseConnection As Boolean
        Private _usesSSLConnection As Boolean
        Private _connectionRequiresSPA As Boolean
        Private _connected As Boolean

        Public Sub New()
            _connection = New Chilkat.MailMan()
            Dim success As Boolean = _connection.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
        End Sub

        Public Event NonCriticalErrorThrown As IIncomingMailConnection.NonCriticalErrorThrownEventHandler Implements IIncomingMailConnection.NonCriticalErrorThrown

        Public Property UsesSSLConnection As Boolean Implements IPop3Connection.UsesSSLConnection
            Get
                Return _usesSSLConnection
            End Get
            Set(value As Boolean)
                _usesSSLConnection = value
            End Set
        End Property

        Public Property ConnectionRequiresSPA As Boolean Implements IPop3Connection.ConnectionRequiresSPA
            Get
                Return _connectionRequiresSPA
            End Get
            Set(value As Boolean)
                _connectionRequiresSPA = value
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
                Return _connection.SessionLog
            End Get
        End Property

        Public Overrides ReadOnly Property IsConnected As Boolean
            Get
                Return _connected
            End Get
        End Property

        Private Sub SetCommonProperties()
            _connection.MailHost = ServerAddress
            _connection.MailPort = ServerPort
            _connection.PopUsername = UserName
            _connection.PopPassword = Password
            _connection.PopSsl = _usesSSLConnection
            _connection.Pop3SPA = _connectionRequiresSPA
            _connection.ReadTimeout = ServerTimeout
            _connection.KeepSessionLog = KeepSessionLog
        End Sub

        Private Sub ConnectIfNotConnected()
            If Not _connected Then
                SetCommonProperties()
                If Not _connection.Pop3BeginSession() Then
                    Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Pop3BeginSession/error", _connection.LastErrorXml)
                    If String.IsNullOrEmpty(errorMessage) Then
                        errorMessage = _connection.LastErrorText
                    End If
                    Throw New EmailConnectionFailedException(errorMessage)
                End If
                _connected = True
            End If
        End Sub

        Public Function GetEmail(ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), Optional ByVal attachmentsPath As String = Nothing, Optional ByVal filterDelimiter As String = "") As IList(Of EmailMessage) Implements IIncomingMailConnection.GetEmail
            ConnectIfNotConnected()

            ' CopyMail leaves the messages on the server.
            Dim messages As Chilkat.EmailBundle = _connection.CopyMail()
            If messages Is Nothing Then
                Throw New RetrieveEmailFailedException(_connection.LastErrorText)
            End If

            Dim filteredMessages As New List(Of EmailMessage)
            For i As Integer = 0 To messages.MessageCount - 1
                Dim message As Chilkat.Email = messages.GetEmail(i)
                Dim mailMessage As EmailMessage = CopyChilkatEmailToEmailMessage(message)
                mailMessage.MessageID = message.Uidl
                If MessageMatchesFilters(mailMessage, columnFilters, filterDelimiter) Then
                    If Not String.IsNullOrEmpty(attachmentsPath) Then
                        If Not attachmentsPath.EndsWith("\", StringComparison.InvariantCulture) Then
                            attachmentsPath &= "\"
                        End If
                        If mailMessage.Attachments IsNot Nothing Then mailMessage.Attachments = SaveAttachments(message, mailMessage.Attachments, attachmentsPath)
                        If mailMessage.RelatedItems IsNot Nothing Then mailMessage.RelatedItems = SaveRelatedFiles(message, mailMessage.RelatedItems, attachmentsPath)
                    End If
                    filteredMessages.Add(mailMessage)
                End If
            Next

            ReleaseConnection()
            Return filteredMessages
        End Function

        Private Shared Function MessageMatchesFilters(ByVal mailMessage As EmailMessage, ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), ByVal filterDelimiter As String) As Boolean
            If columnFilters Is Nothing Then
                Return True
            End If
            For Each key As String In columnFilters.Keys
                Dim columnFilter As EmailColumnFilter = columnFilters(key)
                Dim value As String
                Select Case key.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                    Case "MESSAGEID"
                        value = mailMessage.MessageID
                    Case "DATESENT"
                        value = mailMessage.EmailDateLocal.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Case "BODY"
                        value = mailMessage.Body
                    Case "BODYHTML"
                        value = mailMessage.BodyHTML
                    Case "SUBJECT"
                        value = mailMessage.Subject
                    Case "FROMEMAIL"
                        value = mailMessage.From
                    Case "TO"
                        value = mailMessage.MessageTo
                    Case "PRIORITY"
                        value = mailMessage.Priority.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Case Else
                        Continue For
                End Select
                If Not columnFilter.ValidateFilterValue(value, filterDelimiter) Then
                    Return False
                End If
            Next
            Return True
        End Function

        Public Sub DeleteMessages(ByVal messages As List(Of Chilkat.Email)) Implements IIncomingMailConnection.DeleteMessages
            If messages Is Nothing Then
                Throw New ArgumentNullException("messages")
            End If
            ConnectIfNotConnected()
            For Each mailMessage As Chilkat.Email In messages
                If Not _connection.DeleteEmail(mailMessage) Then
                    RaiseEvent NonCriticalErrorThrown("Could not delete message from server with message subject '" & mailMessage.Subject & "'")
                End If
            Next
            ' POP3 removes the marked messages when the session ends.
            _connection.Pop3EndSession()
            _connected = False
        End Sub

        Public Sub MoveMessages(ByVal messages As List(Of Chilkat.Email), ByVal folder As String) Implements IIncomingMailConnection.MoveMessages
            Throw New NotSupportedException("POP3 mailboxes have no folders, so messages cannot be moved.")
        End Sub

        Public Overrides Sub ReleaseConnection()
            If _connected AndAlso Not ReuseConnection Then
                SyncLock Me
                    _connection.Pop3EndSession()
                    _connected = False
                End SyncLock
            End If
        End Sub

        Public Overrides Sub TestConnect()
            ConnectIfNotConnected()
            ReleaseConnection()
        End Sub

    End Class

End Namespace
