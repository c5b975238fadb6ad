Imports System.Globalization
Imports System.IO

Namespace EmailConnectionManager
''' <summary>
''' Base for mail connections. Derived classes implement TestConnect and SessionLog, and use the
''' protected helpers to copy a Chilkat email and save its files.
''' </summary>
Public MustInherit Class BaseMailConnection

    Protected Sub New()
    End Sub

    Public Property UserName As String = String.Empty

    Public Property ServerPort As Integer = 0

    Public Property Password As String = String.Empty

    Public Property ServerAddress As String = String.Empty
    Public Property ServerTimeout As Integer

    Public MustOverride Sub TestConnect()

    ''' <summary>
    ''' Overridable no-op, so connections that hold no session need not override it.
    ''' </summary>
    Public Overridable Sub ReleaseConnection()
        ' Do nothing!
    End Sub

    Public Property KeepSessionLog As Boolean = False
    Public MustOverride ReadOnly Property SessionLog As String

    ''' <summary>
    ''' Exact format with invariant culture. A date with a trailing comment or without the weekday
    ''' fails to parse, and the Chilkat dates are kept.
    ''' </summary>
    Private Const EmailHeaderDateUtcFormatString As String = "ddd, dd MMM yyyy HH:mm:ss K"
    Private Const EmailHeaderFieldDelimiter As Char = ":"c
    Private Const EmailHeaderDateFieldName As String = "date"

    ''' <summary>
    ''' Scans the raw header for the first line starting with "date" and parses the text after its
    ''' colon. Any field name beginning with "date" counts. Returns False when no such line exists,
    ''' the line has no colon, or parsing fails.
    ''' </summary>
    Private Shared Function TryGetEmailHeaderDate(ByVal email As Chilkat.Email, ByRef outDate As Date) As Boolean
        If email Is Nothing Then Throw New ArgumentNullException("email")
        Dim headerBytes = System.Text.Encoding.UTF8.GetBytes(email.Header)
        If headerBytes Is Nothing Then Return False

        Dim dateString As String = Nothing
        'Chilkat only decodes the header in a structured way if the email contained within it is decoded correctly based on its multipart encoding and content encoding, meaning that sometimes it gets garbled, i.e. the actual body of the email is present in the Header property,
        'which contains mime headers and not the uuencoded body of the message, which results in the other header fields like X-Priority, From, EmailDate to be garbled - meaning that CDO documents in some protocols don't tell us the email was sent at. Therefore we manually look at the raw header's masquerading
        'Date field
        Using readStream As New MemoryStream(headerBytes)
            Using reader As New StreamReader(readStream)
                Dim headerLine As String = reader.ReadLine()
                While headerLine IsNot Nothing
                    ' Lowercasing makes the field name match regardless of case; the date text is
                    ' lowercased too.
                    headerLine = headerLine.ToLower(CultureInfo.InvariantCulture)
                    If headerLine.StartsWith(EmailHeaderDateFieldName, StringComparison.InvariantCulture) Then
                        Dim colonIndex As Integer = headerLine.IndexOf(EmailHeaderFieldDelimiter)
                        ' A date line without a colon ends the scan; later lines are not tried.
                        If colonIndex = -1 Then Exit While
                        dateString = headerLine.Substring(colonIndex + 1)
                        Exit While
                    End If
                    headerLine = reader.ReadLine()
                End While
            End Using
        End Using

        If dateString Is Nothing Then Return False
        ' With AssumeUniversal but no AdjustToUniversal, the parsed value comes back as local
        ' time.
        Dim returnValue = Date.TryParseExact(dateString.Trim(), EmailHeaderDateUtcFormatString, CultureInfo.InvariantCulture.DateTimeFormat, DateTimeStyles.AssumeUniversal, outDate)

        Return returnValue
    End Function

    Protected Shared Function CopyChilkatEmailToEmailMessage(ByVal email As Chilkat.Email) As EmailMessage

        If email Is Nothing Then Throw New ArgumentNullException("email")
        Dim emailMessage As New EmailMessage

        'Set the basic text body of the email - although the original email might be HTML, Chilkat out of the box gets the relevant text and removes the HTML tags
        Dim plainTextBody As String = email.GetPlainTextBody()
        ' Body is assigned only when a plain-text part exists.
        If plainTextBody IsNot Nothing Then emailMessage.Body = plainTextBody
        emailMessage.OriginalMessage = email
        emailMessage.EmailDateLocal = email.LocalDate
        emailMessage.EmailDateUTC = email.EmailDate
        emailMessage.From = email.From
        emailMessage.FromAddress = email.FromAddress
        emailMessage.FromName = email.FromName
        emailMessage.Header = email.Header
        emailMessage.Subject = email.Subject
        emailMessage.Size = email.Size

        'we reparse the email date from header field if we can (it can tell us structured information that Chilkat can't)
        Dim dateHeader As Date
        ' Must come after the Chilkat date assignments above, so that a parsable header date
        ' overrides them. The parsed value is already local, so ToLocalTime leaves it unchanged
        ' and ToUniversalTime converts it.
        If TryGetEmailHeaderDate(email, dateHeader) Then
            emailMessage.EmailDateLocal = TimeZone.CurrentTimeZone.ToLocalTime(dateHeader)
            emailMessage.EmailDateUTC = TimeZone.CurrentTimeZone.ToUniversalTime(dateHeader)
        End If

        Dim htmlBody As String = email.GetHtmlBody()
        If htmlBody IsNot Nothing Then emailMessage.BodyHTML = htmlBody
        emailMessage.MessageTo = GetMessageTo(email)

        Dim xPriority As String = email.GetHeaderField("X-Priority")
        If xPriority IsNot Nothing AndAlso xPriority.Length > 0 Then
            ' Only the first character is parsed, e.g. "3 (Normal)" gives 3. A leading space or
            ' non-digit leaves the priority unset.
            If xPriority.Length > 1 Then xPriority = xPriority.Substring(0, 1)
            Dim priorityValue As Integer
            If Int32.TryParse(xPriority, NumberStyles.Integer, CultureInfo.InvariantCulture, priorityValue) Then
                emailMessage.Priority = priorityValue
            End If
        End If
        ' Keys are Chilkat indexes 0 to NumAttachments - 1. With no attachments the dictionary is
        ' left unassigned, and the same applies to related items.
        If email.NumAttachments > 0 Then
            emailMessage.Attachments = New Dictionary(Of Integer, String)
            For i As Integer = 0 To email.NumAttachments - 1

                emailMessage.Attachments.Add(i, email.GetAttachmentFilename(i))

            Next
        End If

        If email.NumRelatedItems > 0 Then
            emailMessage.RelatedItems = New Dictionary(Of Integer, String)
            For i As Integer = 0 To email.NumRelatedItems() - 1

                emailMessage.RelatedItems.Add(i, email.GetRelatedFilename(i))

            Next
        End If

        Return emailMessage

    End Function

    ''' <summary>
    ''' Joins all To recipients with ";" and no spaces, e.g. two recipients give "a;b". Returns an
    ''' empty string when there are none.
    ''' </summary>
    Private Shared Function GetMessageTo(ByVal email As Chilkat.Email) As String
        'Added multiple Email TOs to capture all email Tos along with proper delimiters
        'that can then be parsed by the receiving application

        Dim messagesTo As New Text.StringBuilder(100)

        For i As Integer = 0 To email.NumTo - 1
            If messagesTo.Length > 0 Then
                messagesTo.Append(";")
            End If
            messagesTo.Append(email.GetTo(i))
        Next

        Return messagesTo.ToString()
    End Function

    ''' <summary>
    ''' Each file goes into its own folder named by a new GUID, so same-named attachments don't
    ''' collide. attachmentsPath is joined without a separator, so it must end with "\". Files saved
    ''' before a failure stay on disk. The wrapper exception carries only the subject and the
    ''' original message text.
    ''' </summary>
    Protected Shared Function SaveAttachments(ByVal email As Chilkat.Email, ByRef attachments As Dictionary(Of Integer, String), attachmentsPath As String) As Dictionary(Of Integer, String)
        If attachments Is Nothing Then Throw New ArgumentNullException("attachments")
        If email Is Nothing Then Throw New ArgumentNullException("email")
        Try
            Dim formattedAttachmentsNames As New Dictionary(Of Integer, String)
            For Each attachmentId As Integer In attachments.Keys
                Dim attachmentName As String = attachments(attachmentId)
                Dim uniqueId As String = Guid.NewGuid().ToString()
                Dim formattedAttachmentName As String = String.Format(CultureInfo.InvariantCulture, "{0}\{1}", uniqueId, attachmentName)
                If Not email.SaveAttachedFile(attachmentId, attachmentsPath & uniqueId) Then Throw New IOException("Could not save attachment " & attachmentName & ".")
                formattedAttachmentsNames.Add(attachmentId, attachmentsPath & formattedAttachmentName)
            Next
            Return formattedAttachmentsNames
        Catch ex As Exception
            Throw New SaveAttachmentsFailedException("Could not save attachments for email " & email.Subject & ". " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same scheme as SaveAttachments, applied to related items such as embedded images. Failures
    ''' also raise SaveAttachmentsFailedException.
    ''' </summary>
    Protected Shared Function SaveRelatedFiles(ByVal email As Chilkat.Email, ByRef attachments As Dictionary(Of Integer, String), attachmentsPath As String) As Dictionary(Of Integer, String)
        If attachments Is Nothing Then Throw New ArgumentNullException("attachments")
        If email Is Nothing Then Throw New ArgumentNullException("email")
        Try
            Dim formattedRelatedNames As New Dictionary(Of Integer, String)
            For Each attachmentId As Integer In attachments.Keys
                Dim attachmentName As String = attachments(attachmentId)
                Dim uniqueId As String = Guid.NewGuid().ToString()
                Dim formattedAttachmentName As String = String.Format(CultureInfo.InvariantCulture, "{0}\{1}", uniqueId, attachmentName)
                If Not email.SaveRelatedItem(attachmentId, attachmentsPath & uniqueId) Then Throw New IOException("Could not save related item " & attachmentName & ".")
                formattedRelatedNames.Add(attachmentId, attachmentsPath & formattedAttachmentName)
            Next
            Return formattedRelatedNames
        Catch ex As Exception
            Throw New SaveAttachmentsFailedException("Could not save related files (embedded images) for email " & email.Subject & ". " & ex.Message)
        End Try
    End Function

End Class
End Namespace
