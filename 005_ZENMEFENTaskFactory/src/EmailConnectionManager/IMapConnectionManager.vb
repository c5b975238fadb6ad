' Reads, deletes and moves messages in a single IMAP mailbox through one Chilkat.Imap session that
' every public operation reuses. Each operation first calls SetCommonProperties, then
' ConnectAndLoginToServer, then selects RootFolder, so port, timeout, encryption and logging are
' applied before any connect or login. GetEmail turns column filters into an IMAP SEARCH string
' where it can, fetches the matching messages as one bundle, and then applies every filter again
' on the client before keeping a message. DeleteMessages and MoveMessages flag messages as Deleted
' and then expunge, and they report per-message failures through NonCriticalErrorThrown instead of
' stopping.
Imports System.Globalization
Imports Chilkat

Namespace EmailConnectionManager
    ''' <summary>
    ''' Connection settings such as ServerPort, ServerTimeout, ServerAddress, UserName and Password
    ''' come from BaseMailConnection. This class adds the encryption mode and the mailbox name.
    ''' </summary>
    Public Class IMapConnectionManager : Inherits BaseMailConnection : Implements IMapConnection, IIncomingMailConnection

        ''' <summary>
        ''' Raised for per-message failures in DeleteMessages and MoveMessages, so the caller hears
        ''' about each message that could not be changed while the loop carries on.
        ''' </summary>
        Public Event NonCriticalErrorThrown(errorMessage As String) Implements IIncomingMailConnection.NonCriticalErrorThrown

        ''' <summary>
        ''' None is the default, so SetCommonProperties leaves both Ssl and StartTls off unless a
        ''' caller sets this property.
        ''' </summary>
        Private mEncryptionType As Enums.MailEncryptionTypeEnum = Enums.MailEncryptionTypeEnum.None
        ''' <summary>
        ''' Mailbox passed to SelectMailbox by every operation.
        ''' </summary>
        Private mRootFolder As String = String.Empty

        ''' <summary>
        ''' One Imap object per instance, shared by all methods. Its connection and login stay open
        ''' between calls until ReleaseConnection disconnects.
        ''' </summary>
        Private mConnection As New Chilkat.Imap()
        Public Sub New()
            MyBase.New()

            ' The component is unlocked once here, before any property is set or any connect is
            ' tried.
            mConnection.UnlockComponent("CHILKAT-UNLOCK-CODE")
        End Sub
        ''' <summary>
        ''' Disconnects the shared session. The object is kept, so a later call to
        ''' ConnectAndLoginToServer opens a new connection on the same instance.
        ''' </summary>
        Public Overrides Sub ReleaseConnection()
            If mConnection IsNot Nothing Then
                mConnection.Disconnect()
            End If
        End Sub
        ''' <summary>
        ''' Must run before ConnectAndLoginToServer, because these values are read when the
        ''' connection is opened.
        ''' </summary>
        Public Sub SetCommonProperties()
            mConnection.Port = ServerPort
            mConnection.ReadTimeout = ServerTimeout
            ' Both flags are cleared first so that a mode left over from an earlier call cannot
            ' stay on. For example, changing EncryptionType from SSL to TLS leaves only StartTls
            ' set.
            mConnection.Ssl = False
            mConnection.StartTls = False
            If EncryptionType = Enums.MailEncryptionTypeEnum.SSL Then
                mConnection.Ssl = True
            ElseIf EncryptionType = Enums.MailEncryptionTypeEnum.TLS Then
                mConnection.StartTls = True
            End If

            ' SessionLog only has content when this flag was on during the session.
            mConnection.KeepSessionLog = Me.KeepSessionLog

        End Sub

        ''' <summary>
        ''' Runs the full connect, login and folder-select sequence that real operations use, then
        ''' disconnects. Any failure surfaces as an EmailConnectionFailedException that carries the
        ''' server's error text.
        ''' </summary>
        Public Overrides Sub TestConnect()
            SetCommonProperties()
            ConnectAndLoginToServer()

            If Not (mConnection.SelectMailbox(RootFolder)) Then
                ' Joins the library's error text with the raw IMAP response so the caller can see
                ' why the folder was refused.
                Throw New EmailConnectionFailedException(ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", mConnection.LastErrorXml) & ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/ImapResponse", mConnection.LastErrorXml))
            End If
            ReleaseConnection()

        End Sub
        ''' <summary>
        ''' Skips Connect when a connection already exists and skips Login when already logged in.
        ''' Calling it again on a live session therefore does nothing, and the session is reused.
        ''' </summary>
        Private Sub ConnectAndLoginToServer()

            ' Connect to an IMAP server:

            If Not mConnection.IsConnected Then
                If Not (mConnection.Connect(ServerAddress)) Then

                    ' Tries the structured error from LastErrorXml first, and falls back to
                    ' LastErrorText when the XPath gives nothing.
                    Dim error1 As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Connect/error", mConnection.LastErrorXml)

                    If String.IsNullOrEmpty(error1) Then
                        error1 = mConnection.LastErrorText
                    End If

                    Throw New EmailConnectionFailedException(error1)
                End If
            End If


            If Not mConnection.IsLoggedIn Then
                If Not (mConnection.Login(UserName, Password)) Then
                    ' Adds the server's last raw response, because the parsed login error alone
                    ' may not say why the credentials were rejected.
                    Throw New EmailConnectionFailedException(String.Format(CultureInfo.InvariantCulture, "{0} - Last Response: {1}", ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Login/error", mConnection.LastErrorXml), mConnection.LastResponse))
                End If
            End If
        End Sub

        Public Property EncryptionType() As Enums.MailEncryptionTypeEnum Implements IMapConnection.EncryptionType
            Get
                Return mEncryptionType
            End Get
            Set(ByVal value As Enums.MailEncryptionTypeEnum)
                mEncryptionType = value
            End Set
        End Property
        Public Property RootFolder() As String Implements IMapConnection.RootFolder
            Get
                Return mRootFolder
            End Get
            Set(ByVal value As String)
                mRootFolder = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the messages in RootFolder that pass every filter. MessageID is set to the IMAP
        ''' UID. When attachmentsPath is given, attachments and related parts are written under it.
        ''' </summary>
        Public Function GetEmail(ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), Optional ByVal attachmentsPath As String = Nothing, Optional ByVal filterDelimiter As String = "") As IList(Of EmailMessage) Implements IIncomingMailConnection.GetEmail

            SetCommonProperties()
            ConnectAndLoginToServer()

            'Select an IMAP mailbox
            If Not (mConnection.SelectMailbox(RootFolder)) Then
                Dim error1 As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", mConnection.LastErrorXml)
                Throw New EmailConnectionFailedException("Could not connect to folder: " & RootFolder & " - " & error1)
            End If

            ' Because of this, Search returns UIDs instead of sequence numbers, and GetImapUid on
            ' each fetched message gives the value later used as MessageID.
            Dim fetchUIDs As Boolean = True
            Dim searchCriteria As String = "ALL"
            If ((Not columnFilters Is Nothing) AndAlso (columnFilters.Count > 0)) Then
                ' The server search only narrows the set. Filters it cannot express, for example
                ' BODY, are left to ShouldMessageBeIncluded further down.
                searchCriteria = GetMessageFilters(columnFilters, filterDelimiter)
                ' there was a filter we could not handle on the server, do them all on the client
                If String.IsNullOrEmpty(searchCriteria) Then
                    ' An empty result means a filter text held the delimiter. Searching ALL
                    ' fetches everything, and the client-side check then does all of the
                    ' filtering.
                    searchCriteria = "ALL"
                End If
            End If

            ' A Nothing result means the search failed. An empty match still returns a set, which
            ' leads to an empty bundle and an empty list.
            Dim msgSet As Chilkat.MessageSet = mConnection.Search(searchCriteria, fetchUIDs)
            If msgSet Is Nothing Then
                Throw New RetrieveEmailFailedException(mConnection.LastErrorXml)
            End If

            ' Note: it is much more efficient to do one fetchBundle, and then iterate over the bundle object than
            ' perform a separate mConnection.FetchEmail for each message.
            Dim bundle As Chilkat.EmailBundle = mConnection.FetchBundle(msgSet)
            If bundle Is Nothing Then
                Throw New RetrieveEmailFailedException(ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/FetchBundle/error", mConnection.LastErrorXml))
            End If

            Dim emails As New List(Of EmailMessage)()
            Dim uids As New List(Of Integer)()

            ' The bundle keeps the server's order. Messages that fail the client filters are
            ' dropped, so the result can be shorter than MessageCount.
            For i As Integer = 0 To bundle.MessageCount - 1


                Dim chilkatEmail As Chilkat.Email = bundle.GetEmail(i)

                Dim intUID As Integer = chilkatEmail.GetImapUid

                uids.Add(intUID)

                ' The Chilkat email object is kept in chilkatEmail, because saving attachments
                ' below still reads the file data from it.
                Dim newEmail As EmailMessage = BaseMailConnection.CopyChilkatEmailToEmailMessage(chilkatEmail)
                newEmail.MessageID = intUID.ToString(CultureInfo.InvariantCulture)

                ' check if the email passes the columnFilters
                ' should the email be included in the package
                If (ShouldMessageBeIncluded(newEmail, columnFilters, filterDelimiter)) Then
                    ' Save the attachments in the Temp directory.
                    If ((Not attachmentsPath Is Nothing) AndAlso (attachmentsPath.Length > 0)) Then
                        ' The path is normalised to end in a backslash so file names can be
                        ' appended directly. The parameter itself is updated, so this only changes
                        ' it once.
                        If (Not (attachmentsPath.EndsWith("\", StringComparison.InvariantCulture))) Then
                            attachmentsPath = (attachmentsPath + "\")
                        End If

                        ' Save the attachments in the Temp directory.
                        If (Not (newEmail.Attachments) Is Nothing) Then
                            ' The attachment list is replaced with whatever SaveAttachments
                            ' returns for files written under attachmentsPath.
                            newEmail.Attachments = BaseMailConnection.SaveAttachments(chilkatEmail, newEmail.Attachments, attachmentsPath)
                        End If

                        If (Not (newEmail.RelatedItems) Is Nothing) Then
                            newEmail.RelatedItems = BaseMailConnection.SaveRelatedFiles(chilkatEmail, newEmail.RelatedItems, attachmentsPath)
                        End If

                    End If
                    emails.Add(newEmail)
                End If

            Next

            Return emails

        End Function
        ''' <summary>
        ''' Flags each given message as Deleted on the server, then expunges once so all flagged
        ''' messages are removed together.
        ''' </summary>
        Public Sub DeleteMessages(ByVal messages As List(Of Chilkat.Email)) Implements IIncomingMailConnection.DeleteMessages

            If messages Is Nothing Then
                Throw New ArgumentNullException("messages")
            End If

            SetCommonProperties()
            ConnectAndLoginToServer()

            ' Select an IMAP mailbox
            If Not (mConnection.SelectMailbox(RootFolder)) Then
                Dim error1 As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", mConnection.LastErrorXml)
                Throw New EmailConnectionFailedException("Could not connect to folder: " & RootFolder & " - " & error1)
            End If

            ' it is probably best to tell the user it couldnt delete a message, but keep going
            Dim chilkatEmail As Chilkat.Email
            For Each chilkatEmail In messages

                ' A failed flag does not stop the loop. That message stays undeleted, and the
                ' caller is told through the event.
                If (mConnection.SetMailFlag(chilkatEmail, "Deleted", 1) = False) Then
                    RaiseEvent NonCriticalErrorThrown("Could not delete message from server with message subject '" & chilkatEmail.Subject & "'")
                End If

            Next

            ' Expunge permanently removes every message in the selected folder that carries the
            ' Deleted flag, not only the ones flagged in this call.
            mConnection.Expunge()

        End Sub
        ''' <summary>
        ''' Moves messages by copying each one by UID into folder and then flagging the original as
        ''' Deleted. The final Expunge removes the originals.
        ''' </summary>
        Public Sub MoveMessages(ByVal messages As List(Of Chilkat.Email), ByVal folder As String) Implements IIncomingMailConnection.MoveMessages

            If messages Is Nothing Then
                Throw New ArgumentNullException("messages")
            End If

            SetCommonProperties()
            ConnectAndLoginToServer()

            ' Select an IMAP mailbox
            If Not (mConnection.SelectMailbox(RootFolder)) Then
                Dim errorText As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", mConnection.LastErrorXml)
                Throw New EmailConnectionFailedException("Could not connect to folder: " & RootFolder & " - " & errorText)
            End If

            ' it is probably best to tell the user it couldnt move a message, but keep going
            Dim chilkatEmail As Chilkat.Email
            For Each chilkatEmail In messages

                ' The second argument tells Copy that the number is a UID, which fits the UIDs
                ' GetEmail stored.
                If mConnection.Copy(chilkatEmail.GetImapUid, True, folder) Then

                    ' It is possible to copy the same message multiple times.
                    If (mConnection.SetMailFlag(chilkatEmail, "Deleted", 1) = False) Then
                        Dim errorText As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SetMailFlag/error", mConnection.LastErrorXml)

                        RaiseEvent NonCriticalErrorThrown("Could not delete message from server with message subject '" & chilkatEmail.Subject & "'. Error was : " & errorText)
                    End If
                Else
                    ' When the copy fails, the original is not flagged, so it stays in RootFolder.
                    Dim errorText As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Copy/error", mConnection.LastErrorXml)

                    RaiseEvent NonCriticalErrorThrown("Could not move message from server with message id '" & chilkatEmail.Subject & "'. Error was : " & errorText)
                End If

            Next

            mConnection.Expunge()

        End Sub

        ''' <summary>
        ''' Filters are combined with AND. The first filter that rejects the message returns False
        ''' straight away, and column names are compared without regard to case.
        ''' </summary>
        Private Shared Function ShouldMessageBeIncluded(ByVal email As EmailMessage, ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), ByVal filterDelimeter As String) As Boolean

            Dim includeMessage As Boolean = True

            For Each columnName As String In columnFilters.Keys
                Dim filter As EmailColumnFilter = columnFilters(columnName)

                Select Case columnName.ToUpper(CultureInfo.InvariantCulture)

                    Case "MESSAGEID"
                        includeMessage = filter.ValidateFilterValue(email.MessageID, filterDelimeter)

                    Case "DATESENT"
                        ' The local send date is turned into text with the invariant culture
                        ' before matching, so a filter value must use that same text form to
                        ' match.
                        includeMessage = filter.ValidateFilterValue(email.EmailDateLocal.ToString(CultureInfo.InvariantCulture), filterDelimeter)

                    Case "BODY"
                        includeMessage = filter.ValidateFilterValue(email.Body, filterDelimeter)

                    Case "BODYHTML"
                        includeMessage = filter.ValidateFilterValue(email.BodyHTML, filterDelimeter)

                    Case "SUBJECT"
                        includeMessage = filter.ValidateFilterValue(email.Subject, filterDelimeter)

                    Case "FROMEMAIL"
                        ' For non-Equals filters, a match on FromAddress or FromName is enough,
                        ' and Continue For moves on to the next filter. Otherwise the full From
                        ' value decides. An Equals filter is not checked here and lets every
                        ' message through.
                        If filter.FilterType <> "Equals" Then
                            includeMessage = filter.ValidateFilterValue(email.FromAddress, filterDelimeter)
                            If Not includeMessage Then
                                includeMessage = filter.ValidateFilterValue(email.FromName, filterDelimeter)
                            End If
                            If includeMessage Then
                                Continue For
                            End If
                            includeMessage = filter.ValidateFilterValue(email.From, filterDelimeter)

                        Else
                            includeMessage = True
                        End If

                    Case "TO"
                        If filter.FilterType <> "Equals" Then
                            includeMessage = filter.ValidateFilterValue(email.MessageTo, filterDelimeter)
                        Else
                            includeMessage = True
                        End If

                    ' Exists and Does Not Exist look only at whether any attachments exist. Any
                    ' other filter type passes when at least one attachment name matches.
                    Case "ATTACHMENTS"

                        ' Filter uses "does not exist" and "exists" instead of "contains"
                        ' when filtering with empty FilterText.

                        If filter.FilterType = "Exists" Then
                            includeMessage = False  'Default to False and test for true.

                            If (email.Attachments IsNot Nothing) Then
                                If (email.Attachments.Count > 0) Then
                                    includeMessage = True
                                End If
                            End If
                        ElseIf filter.FilterType = "Does Not Exist" Then
                            includeMessage = False 'Default to False and test for false.

                            If (email.Attachments IsNot Nothing) Then
                                If (email.Attachments.Count > 0) Then
                                    ' Leaves the Select with includeMessage still False, so a
                                    ' message that has attachments is rejected.
                                    Exit Select
                                End If
                            End If

                            ' Reached only when the message has no attachments.
                            includeMessage = True
                        Else
                            Dim anAttachmentMatched As Boolean = False
                            Dim pair As KeyValuePair(Of Integer, String)

                            If (email.Attachments IsNot Nothing) Then
                                ' The dictionary value holds the attachment name, and that name is
                                ' what the filter text is checked against.
                                For Each pair In email.Attachments

                                    If filter.ValidateFilterValue(pair.Value, filterDelimeter) Then
                                        anAttachmentMatched = True
                                        Exit For
                                    End If

                                Next
                            End If

                            includeMessage = anAttachmentMatched

                        End If

                    Case "PRIORITY"
                        ' Priority is matched as invariant-culture text.
                        includeMessage = filter.ValidateFilterValue(email.Priority.ToString(CultureInfo.InvariantCulture), filterDelimeter)

                    Case Else
                        'Don't filter on unknown column.
                        includeMessage = True
                End Select

                If Not includeMessage Then
                    Return False
                End If
            Next

            Return includeMessage

        End Function

        ''' <summary>
        ''' Builds the IMAP SEARCH string from the filters, with terms joined by single spaces. For
        ''' example, FROMEMAIL "bob" followed by SIZE Greater Than 5000 gives FROM "bob" LARGER
        ''' 5000. It returns an empty string when a delimited filter forces everything to be
        ''' filtered on the client.
        ''' </summary>
        Private Shared Function GetMessageFilters(ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), ByVal filterDelimeter As String) As String
            Dim searchCriteria As String = String.Empty

            For Each columnName As String In columnFilters.Keys
                Dim filter As EmailColumnFilter = columnFilters(columnName)

                ' A space is added before every filter. Filters that add nothing, such as BODY and
                ' SUBJECT, leave a trailing space, which the TrimEnd below removes.
                If (searchCriteria.Length > 0) Then
                    searchCriteria = searchCriteria + " "
                End If

                Select Case columnName.ToUpper(CultureInfo.InvariantCulture)

                    Case "BODY"

                    Case "SUBJECT"

                    Case "FROMEMAIL"
                        ' filterDelimeter is not empty and the user has entered a string with the delimiter
                        ' we will have to filter all the messages on the client side
                        If Not String.IsNullOrEmpty(filterDelimeter) AndAlso filter.FilterText.Contains(filterDelimeter) Then
                            Return String.Empty
                        End If
                        searchCriteria = searchCriteria + "FROM " + QuoteImapString(filter.FilterText)


                    Case "TO"
                        If Not String.IsNullOrEmpty(filterDelimeter) AndAlso filter.FilterText.Contains(filterDelimeter) Then
                            Return String.Empty
                        End If
                        searchCriteria = searchCriteria + "TO " + QuoteImapString(filter.FilterText)

                    Case "DATESENT"
                        searchCriteria += GetDateFilterText(filter)

                    Case "SIZE"
                        searchCriteria += GetSizeFilter(filter)

                    Case "MESSAGEID"
                        ' filterDelimeter is not empty and the user has entered a string with the delimiter
                        ' we will have to filter all the messages on the client side
                        If Not String.IsNullOrEmpty(filterDelimeter) AndAlso filter.FilterText.Contains(filterDelimeter) Then
                            Return String.Empty
                        End If
                        ' The filter text is used as a raw UID or UID set, without quotes.
                        searchCriteria = searchCriteria + "UID " + filter.FilterText

                    Case Else
                        'Don't filter on the server, we can do it in the final step

                End Select
                searchCriteria = searchCriteria.TrimEnd()
            Next

            Return searchCriteria
        End Function
        ''' <summary>
        ''' Wraps text as an IMAP quoted string, escaping backslashes before quotes so the added
        ''' escapes are not escaped again. For example, a"b\c becomes "a\"b\\c", and Nothing becomes
        ''' "".
        ''' </summary>
        Private Shared Function QuoteImapString(ByVal text As String) As String
            If text Is Nothing Then
                Return """"""
            End If
            Return """" + text.Replace("\", "\\").Replace("""", "\""") + """"
        End Function
        ''' <summary>
        ''' Maps size comparisons to LARGER or SMALLER with the text as given, for example Greater
        ''' Than with 5000 gives LARGER 5000. Other types add no server term, and the client side
        ''' has no SIZE check.
        ''' </summary>
        Private Shared Function GetSizeFilter(ByVal filter As EmailColumnFilter) As String

            Select Case filter.FilterType
                Case "Greater Than"
                    Return "LARGER " + filter.FilterText
                Case "Less Than"
                    Return "SMALLER " + filter.FilterText
                Case Else
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' Convert.ToDateTime throws a FormatException when FilterText cannot be parsed as a date,
        ''' and that exception leaves GetEmail.
        ''' </summary>
        Private Shared Function GetDateFilterText(ByVal filter As EmailColumnFilter) As String

            Select Case filter.FilterType
                Case "After"
                    ' SINCE compares against the server's internal date, while SENTBEFORE and
                    ' SENTON use the message's Date header.
                    Return "SINCE " + GetRFC822Date(Convert.ToDateTime(filter.FilterText, CultureInfo.InvariantCulture))

                Case "Before"
                    Return "SENTBEFORE " + GetRFC822Date(Convert.ToDateTime(filter.FilterText, CultureInfo.InvariantCulture))

                Case "Sent On"
                    Return "SENTON " + GetRFC822Date(Convert.ToDateTime(filter.FilterText, CultureInfo.InvariantCulture))

                ' Any other type adds nothing to the server search.
                Case Else
                    'Filter Using Span

                    'Removing Filter By Span for IMAP
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' Uses the dd-MMM-yyyy form that IMAP search dates need, with an invariant English month
        ''' abbreviation, whatever the current culture is.
        ''' </summary>
        Private Shared Function GetRFC822Date(ByVal theDate As Date) As String
            Return (theDate.ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture))
        End Function

        ''' <summary>
        ''' Only has content when KeepSessionLog was true at the time SetCommonProperties last ran.
        ''' </summary>
        Public Overrides ReadOnly Property SessionLog() As String
            Get
                Return mConnection.SessionLog
            End Get
        End Property

        ''' <summary>
        ''' Returns False instead of failing when no Imap object exists. Otherwise it reports the
        ''' library's own connection state.
        ''' </summary>
        Friend ReadOnly Property IsConnected() As Boolean
            Get
                If mConnection Is Nothing Then
                    Return False
                Else
                    Return mConnection.IsConnected
                End If
            End Get
        End Property

    End Class
End Namespace
