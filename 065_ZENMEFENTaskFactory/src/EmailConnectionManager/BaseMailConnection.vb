' Defines the abstract base for mail connections: it holds the server address, port, timeout,
' credentials and session-log flag shared by every connection type, and declares the
' connection-state members each subclass must supply. It also offers shared helpers that work on
' Chilkat.Email objects. CopyChilkatEmailToEmailMessage maps a library message into an
' EmailMessage, using TryGetEmailSendDate to prefer the raw Date header and GetMessageTo to
' flatten the recipients. The attachment and related-item dictionaries it builds are keyed by
' zero-based index. SaveAttachments and SaveRelatedFiles take such a dictionary back and use those
' keys as the library's item indexes when writing files to disk.
Imports System.IO
Imports System.Globalization

Namespace EmailConnectionManager

    ''' <summary>
    ''' Describes a basic mail connection.
    ''' </summary>
    Public MustInherit Class BaseMailConnection

#Region "Fields"
        ''' <summary>
        ''' These are plain stores that subclasses read through the public properties.
        ''' _serverTimeOut has no initializer, so it is 0 until set, like the port.
        ''' </summary>
        Private _serverPort As Integer = 0
        Private _password As String = String.Empty
        Private _serverAddress As String = String.Empty
        Private _serverTimeOut As Integer
        Private _userName As String = String.Empty
        Private _keepSessionLog As Boolean = False

#End Region

        ''' <summary>
        ''' Protected, so only subclasses can create an instance; it sets nothing, so every setting
        ''' comes from the properties afterwards.
        ''' </summary>
        Protected Sub New()

        End Sub

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the user name.
        ''' </summary>
        Public Property UserName() As String
            Get
                Return _userName
            End Get
            Set(value As String)
                _userName = value
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the port.
        ''' </summary>
        Public Property ServerPort() As Integer
            Get
                Return _serverPort
            End Get
            Set(value As Integer)
                _serverPort = value
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the password.
        ''' </summary>
        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(value As String)
                _password = value
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the server.
        ''' </summary>
        Public Property ServerAddress() As String
            Get
                Return _serverAddress
            End Get
            Set(value As String)
                _serverAddress = value
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the server timeout.
        ''' </summary>
        Public Property ServerTimeout() As Integer
            Get
                Return _serverTimeOut
            End Get
            Set(value As Integer)
                _serverTimeOut = value
            End Set
        End Property


        ''' <summary>
        ''' Gets the mail session log.
        ''' </summary>
        Public MustOverride ReadOnly Property SessionLog() As String


        ''' <summary>
        ''' Gets or sets whether the connection has to be reused between validation and actual operation.
        ''' </summary>
        Public MustOverride Property ReuseConnection() As Boolean


        ''' <summary>
        ''' Gets whether a connection is established and live.
        ''' </summary>
        Public MustOverride ReadOnly Property IsConnected() As Boolean
        Public MustOverride Sub TestConnect()

        ''' <summary>
        ''' Releases a connection.
        ''' </summary>
        Public Overridable Sub ReleaseConnection()
        End Sub


        ''' <summary>
        ''' Gets or sets whether the mail session log should be kept.
        ''' </summary>
        Public Property KeepSessionLog() As Boolean
            Get
                Return _keepSessionLog
            End Get
            Set(value As Boolean)
                _keepSessionLog = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Copies the properties from lower level email message to a higher format.
        ''' </summary>
        ''' <param name="email">Incoming email to be copied.</param>
        ''' <returns>An email message entity.</returns>
        Protected Shared Function CopyChilkatEmailToEmailMessage(ByVal email As Chilkat.Email) As EmailMessage

            If (email Is Nothing) Then
                Throw New ArgumentNullException("email")
            End If

            ' Return the mapped values...
            Dim emailMessage As EmailMessage = New EmailMessage()

            ' The plain-text and HTML bodies are copied only when the library returns a value, so
            ' a message without that part keeps the EmailMessage default.
            Dim plainTextBody As String = email.GetPlainTextBody()

            If (plainTextBody IsNot Nothing) Then
                emailMessage.Body = plainTextBody
            End If

            ' A reference to the source library message is kept alongside the mapped values.
            emailMessage.OriginalMessage = email
            ' These two dates come from the library first and are overwritten below only if the
            ' raw Date header parses.
            emailMessage.EmailDateLocal = email.LocalDate
            emailMessage.EmailDateUTC = email.EmailDate
            emailMessage.From = email.From
            emailMessage.FromAddress = email.FromAddress
            emailMessage.FromName = email.FromName
            emailMessage.Header = email.Header
            emailMessage.Subject = email.Subject
            emailMessage.Size = email.Size

            Dim emailDate As DateTime
            ' When the Date header parses, both fields are recomputed from that one value through
            ' the current time zone, so local and UTC agree with each other.
            If (TryGetEmailSendDate(email, emailDate) = True) Then
                emailMessage.EmailDateLocal = TimeZone.CurrentTimeZone.ToLocalTime(emailDate)
                emailMessage.EmailDateUTC = TimeZone.CurrentTimeZone.ToUniversalTime(emailDate)
            End If

            Dim hasHtmlBody As String = email.GetHtmlBody()

            If (hasHtmlBody IsNot Nothing) Then
                emailMessage.BodyHTML = hasHtmlBody
            End If


            ' Additional mapping...
            emailMessage.MessageTo = GetMessageTo(email)

            ' Only the first character of X-Priority is parsed. For example, '3 (Normal)' becomes
            ' '3' and Priority is 3, while a value whose first character is not a digit leaves
            ' Priority unset.
            Dim priority As String = email.GetHeaderField("X-Priority")

            If (String.IsNullOrEmpty(priority) = False) Then

                If (priority.Length > 1) Then
                    priority = priority.Substring(0, 1)
                End If

                Dim parsedPriority As Integer
                If (Integer.TryParse(priority, NumberStyles.Integer, CultureInfo.InvariantCulture, parsedPriority) = True) Then
                    emailMessage.Priority = parsedPriority
                End If
            End If


            ' Handle attachments...
            If (email.NumAttachments > 0) Then

                ' The dictionary is created only when there is at least one attachment; with none,
                ' Attachments keeps the EmailMessage default. Keys are the zero-based library
                ' indexes, which SaveAttachments relies on.
                emailMessage.Attachments = New Dictionary(Of Integer, String)

                For attIdx As Integer = 0 To email.NumAttachments - 1 Step +1
                    emailMessage.Attachments.Add(attIdx, email.GetAttachmentFilename(attIdx))
                Next attIdx

            End If


            ' Check and handle whether the email has related items.
            If (email.NumRelatedItems > 0) Then

                ' Related (embedded) items follow the same pattern: the dictionary is created only
                ' when items exist and is keyed by zero-based index, as SaveRelatedFiles expects.
                emailMessage.RelatedItems = New Dictionary(Of Integer, String)

                For embIdx As Integer = 0 To email.NumRelatedItems - 1 Step +1
                    emailMessage.RelatedItems.Add(embIdx, email.GetRelatedFilename(embIdx))
                Next embIdx

            End If

            Return emailMessage

        End Function

        ''' <summary>
        ''' The text after the colon must match this layout exactly: abbreviated day name, day,
        ''' abbreviated month, four-digit year, 24-hour time, then an offset read by K.
        ''' </summary>
        Private Const ArchiveSendDateHeaderFormat As String = "ddd, dd MMM yyyy HH:mm:ss K"

        ''' <summary>
        ''' The first colon on the Date line splits the name from the value, so the later colons in
        ''' the time stay inside the value.
        ''' </summary>
        Private Const ArchiveHeaderFieldSeparator As Char = ":"c


        ''' <summary>
        ''' The date e-mail header field.
        ''' </summary>
        Private Const ArchiveDateField As String = "date"


        ''' <summary>
        ''' Scans the raw header one line at a time for the first line that begins with 'date' after
        ''' lowercasing, takes the text after its first colon, and parses it with the fixed format.
        ''' It returns False when no such line exists, when the line has no colon, or when the text
        ''' does not match.
        ''' </summary>
        Private Shared Function TryGetEmailSendDate(ByVal email As Chilkat.Email, ByRef emailDate As DateTime) As Boolean

            If (email Is Nothing) Then
                Throw New ArgumentNullException("email")
            End If

            ' The header is turned into UTF-8 bytes only so that a StreamReader can split it into
            ' lines; StreamReader decodes UTF-8 by default and gives back the same text.
            Dim byteRes() As Byte = Text.Encoding.UTF8.GetBytes(email.Header)

            If (byteRes Is Nothing) Then
                Return False
            End If

            Dim dateString As String = Nothing

            Using emailHeaderStream As MemoryStream = New MemoryStream(byteRes)

                Using emailHeaderReader As StreamReader = New StreamReader(emailHeaderStream)

                    Dim currentLine As String = emailHeaderReader.ReadLine()

                    Do While (currentLine IsNot Nothing)

                        ' Lowercasing makes the match case-insensitive, so 'Date:' and 'DATE:'
                        ' both match. The value is lowercased too, so day and month names reach
                        ' the parser in lowercase.
                        currentLine = currentLine.ToLower(CultureInfo.InvariantCulture)

                        If (currentLine.StartsWith(ArchiveDateField, StringComparison.InvariantCulture) = True) Then

                            Dim fieldSeparatorIndex As Integer = currentLine.IndexOf(ArchiveHeaderFieldSeparator)

                            ' A matching line without a colon ends the search with no value, so
                            ' the method returns False instead of looking further.
                            If (fieldSeparatorIndex = -1) Then
                                Exit Do
                            Else
                                dateString = currentLine.Substring(fieldSeparatorIndex + 1)
                                Exit Do
                            End If

                        End If

                        ' Get the next line from the the email header...
                        currentLine = emailHeaderReader.ReadLine()

                    Loop

                End Using

            End Using

            If (dateString Is Nothing) Then
                Return False
            Else
                ' AssumeUniversal applies only when the value carries no offset; otherwise K
                ' supplies the offset. On failure, emailDate is set to its default and False is
                ' returned.
                Return DateTime.TryParseExact(dateString.Trim(),
                                              ArchiveSendDateHeaderFormat,
                                              CultureInfo.InvariantCulture.DateTimeFormat,
                                              DateTimeStyles.AssumeUniversal,
                                              emailDate)
            End If

        End Function


        ''' <summary>
        ''' Joins the To recipients in library order with ';' and no spaces. Two recipients a and b
        ''' give 'a;b', and a message with no To entries gives an empty string.
        ''' </summary>
        Private Shared Function GetMessageTo(ByVal email As Chilkat.Email) As String

            Dim messageTo As Text.StringBuilder = New Text.StringBuilder(100)

            For i As Integer = 0 To email.NumTo - 1 Step +1

                If (messageTo.Length > 0) Then
                    messageTo.Append(";")
                End If

                messageTo.Append(email.GetTo(i))

            Next

            Return messageTo.ToString()

        End Function


        ''' <summary>
        ''' Saves attachments for a message.
        ''' </summary>
        ''' <param name="email">Incoming message which has the actual attachments.</param>
        ''' <param name="attachments">Attachments description for the message.</param>
        ''' <param name="attachmentsPath">Path to save the attachments to.</param>
        ''' <returns>A dictionary of items and the local path where they are saved.</returns>
        Protected Shared Function SaveAttachments(ByVal email As Chilkat.Email, ByRef attachments As Dictionary(Of Integer, String), ByVal attachmentsPath As String) As Dictionary(Of Integer, String)

            ' Both arguments are checked before the Try, so these ArgumentNullExceptions reach the
            ' caller unwrapped, while anything thrown inside the loop becomes
            ' SaveAttachmentsFailedException.
            If (attachments Is Nothing) Then
                Throw New ArgumentNullException("attachments")
            End If

            If (email Is Nothing) Then
                Throw New ArgumentNullException("email")
            End If

            Dim result As Boolean

            Try
                Dim savedAttachments As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

                ' Each key is used directly as the library's attachment index, so the dictionary
                ' must use the same index numbering as this message, as
                ' CopyChilkatEmailToEmailMessage builds it.
                For Each attachmentKey As Integer In attachments.Keys
                    ' Only the file-name part of the stored name is kept. When the stored name
                    ' carried a directory, the attachment is renamed in the message so the saved
                    ' name matches the path recorded below; for example, 'docs\report.pdf' becomes
                    ' 'report.pdf'.
                    Dim attachmentName As String = Path.GetFileName(attachments(attachmentKey))
                    If (attachmentName IsNot Nothing AndAlso attachmentName <> attachments(attachmentKey)) Then
                        email.SetAttachmentFilename(attachmentKey, attachmentName)
                    End If
                    ' Each attachment gets a new GUID folder, so two attachments with the same
                    ' name cannot overwrite each other.
                    Dim attachmentFolder As String = Guid.NewGuid().ToString()
                    Dim attachmentPath As String = String.Format(CultureInfo.InvariantCulture,
                                                                 "{0}\{1}",
                                                                 attachmentFolder,
                                                                 attachmentName)

                    ' attachmentsPath is joined by plain concatenation, so it needs a trailing
                    ' separator. With 'out\' and the name 'a.txt', the file goes to
                    ' 'out\<guid>\a.txt', which is the path recorded in the result.
                    result = email.SaveAttachedFile(attachmentKey, attachmentsPath & attachmentFolder)
                    ' The library reports failure by returning False; it is turned into an
                    ' exception here so the Catch below wraps it like any other error.
                    If (result = False) Then
                        Throw New IOException("Could not save attachment " & attachmentName & ".")
                    End If
                    savedAttachments.Add(attachmentKey, attachmentsPath & attachmentPath)
                Next

                Return savedAttachments
            Catch ex As Exception
                ' Every failure, including the IOException above, is rethrown as
                ' SaveAttachmentsFailedException carrying the subject and the original message
                ' text. No partial dictionary is returned, and files already written stay on disk.
                Throw New SaveAttachmentsFailedException("Could not save attachments for email " & email.Subject & ". " & ex.Message)
            End Try
        End Function


        ''' <summary>
        ''' Saves related items for a message.
        ''' </summary>
        ''' <param name="email">Incoming message which has the actual attachments.</param>
        ''' <param name="attachments">Attachments description for the message.</param>
        ''' <param name="attachmentsPath">Path to save the attachments to.</param>
        ''' <returns>A dictionary of items and the local path where they are saved.</returns>
        Protected Shared Function SaveRelatedFiles(ByVal email As Chilkat.Email, ByRef attachments As Dictionary(Of Integer, String), ByVal attachmentsPath As String) As Dictionary(Of Integer, String)

            ' Mirrors SaveAttachments step for step for related items: keys are related-item
            ' indexes, renaming uses SetRelatedFilename, and saving uses SaveRelatedItem. It uses
            ' the same GUID folder per item and wraps failures the same way.
            If (attachments Is Nothing) Then
                Throw New ArgumentNullException("attachments")
            End If

            If (email Is Nothing) Then
                Throw New ArgumentNullException("email")
            End If

            Dim result As Boolean

            Try
                Dim savedAttachments As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)

                For Each attachmentKey As Integer In attachments.Keys
                    Dim attachmentName As String = Path.GetFileName(attachments(attachmentKey))
                    If (attachmentName IsNot Nothing AndAlso attachmentName <> attachments(attachmentKey)) Then
                        email.SetRelatedFilename(attachmentKey, attachmentName)
                    End If
                    Dim attachmentFolder As String = Guid.NewGuid().ToString()
                    Dim attachmentPath As String = String.Format(CultureInfo.InvariantCulture,
                                                                 "{0}\{1}",
                                                                 attachmentFolder,
                                                                 attachmentName)

                    result = email.SaveRelatedItem(attachmentKey, attachmentsPath & attachmentFolder)
                    If (result = False) Then
                        Throw New IOException("Could not save related item " & attachmentName & ".")
                    End If
                    savedAttachments.Add(attachmentKey, attachmentsPath & attachmentPath)
                Next

                Return savedAttachments
            Catch ex As Exception
                Throw New SaveAttachmentsFailedException("Could not save related files (embedded images) for email " & email.Subject & ". " & ex.Message)
            End Try
        End Function

#End Region


    End Class

End Namespace
