Imports Chilkat

''' <summary>
''' An outgoing mail connection manager
''' </summary>
Public Interface IOutgoingMailConnection

    ''' <summary>
    ''' Sends the mail.
    ''' </summary>
    ''' <param name="messageTo">The message to.</param>
    ''' <param name="subject">The subject.</param>
    ''' <param name="sendFrom">The send from.</param>
    ''' <param name="body">The body.</param>
    ''' <param name="cc">The cc.</param>
    ''' <param name="bcc">The BCC.</param>
    ''' <param name="attachments">The attachments.</param>
    ''' <param name="priority">The priority.</param>
    ''' <param name="usePlainText">if set to <c>true</c> [use plain text].</param>
    Sub SendMail(
            ByVal messageTo As String, ByVal subject As String, ByVal sendFrom As String, ByVal body As String, ByVal cc As String, ByVal bcc As String,
            ByVal attachments() As String, ByVal priority As Enums.MessagePriority, Optional ByVal usePlainText As Boolean = False)

    ''' <summary>
    ''' Encryption is a connection property rather than a SendMail argument, so it applies to every
    ''' send.
    ''' </summary>
    Property EncryptionType As Enums.MailEncryptionTypeEnum

End Interface

''' <summary>
''' Incoming mail connection manager. With filters From=x, From=y and Subject=z, a message is kept
''' if it matches both From filters or matches the Subject filter. GetEmail returns EmailMessage
''' items, while DeleteMessages and MoveMessages take lists of Email, a different type.
''' </summary>
Public Interface IIncomingMailConnection
    ''' <summary>
    ''' Gets the email.
    ''' </summary>
    ''' <param name="columnFilters">The column filters.  Any emails whose columns don't
    ''' match the filters are abandoned.  To include the email, match ALL filters for columns with the same
    ''' name, then OR together results for columns with different names.</param>
    ''' <param name="attachmentsPath">The attachments path.</param>
    ''' <param name="filterDelimiter">The filter delimiter.</param>
    ''' <returns></returns>
    Function GetEmail(ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), Optional ByVal attachmentsPath As String = Nothing, Optional ByVal filterDelimiter As String = "") As IList(Of EmailMessage)

    ''' <summary>
    ''' Deletes the messages.
    ''' </summary>
    ''' <param name="messages">The messages.</param>
    Sub DeleteMessages(ByVal messages As List(Of Email))

    ''' <summary>
    ''' Moves the messages.
    ''' </summary>
    ''' <param name="messages">The messages.</param>
    ''' <param name="folder">The folder.</param>
    Sub MoveMessages(ByVal messages As List(Of Email), ByVal folder As String)

    ''' <summary>
    ''' Raises a NonCriticalError event including message
    ''' </summary>
    ''' <param name="message"></param>
    Event NonCriticalErrorThrown(message As String)

End Interface
