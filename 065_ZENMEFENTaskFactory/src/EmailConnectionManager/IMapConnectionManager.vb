Namespace EmailConnectionManager
''' <summary>
''' Reads, deletes and moves mail in one IMAP mailbox through a Chilkat.Imap object, with server,
''' port, timeout and login values taken from the base connection class. Each public operation
''' follows the same order: SetCommonProperties pushes port, timeout and encryption onto the Chilkat
''' object, then ConnectIfNotConnected connects and logs in, then the RootFolder mailbox is
''' selected. GetEmail turns column filters into an IMAP SEARCH string for the server. It then
''' checks every fetched message again on the client with MessageMatchesFilters, because some
''' filters cannot be expressed on the server. Per-message failures during delete or move raise
''' NonCriticalErrorThrown instead of throwing, and ReleaseConnection disconnects only when
''' ReuseConnection is off.
''' </summary>
Public Class IMapConnectionManager
    Inherits BaseMailConnection
	Implements IMapConnection, IIncomingMailConnection

	Public Sub New()
		' The Chilkat object exists from construction onward, so the later members can use it
		' without checking for Nothing; the Boolean unlock result is not checked.
		_connection = New Chilkat.Imap()
		Dim Success As Boolean = _connection.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")
	End Sub
#Region "Fields"

	Private _connection As Chilkat.Imap
	''' <summary>
	''' Defaults to no encryption, so SetCommonProperties turns both Ssl and StartTls off unless a
	''' caller picks SSL or TLS.
	''' </summary>
	Private _encryptionType As Enums.MailEncryptionTypeEnum = Enums.MailEncryptionTypeEnum.None
	Private _reuseConnection As Boolean
	''' <summary>
	''' Every operation selects this mailbox; with the default empty string, SelectMailbox receives
	''' an empty name.
	''' </summary>
	Private _rootFolder As String = String.Empty

#End Region

#Region "Properties"

	Public Property EncryptionType() As Enums.MailEncryptionTypeEnum Implements IMapConnection.EncryptionType
		Get
			Return _encryptionType
		End Get
		Set(value As Enums.MailEncryptionTypeEnum)
			_encryptionType = value
		End Set
	End Property

	Public Overrides Property ReuseConnection() As Boolean
		Get
			Return _reuseConnection
		End Get
		Set(value As Boolean)
			_reuseConnection = value
		End Set
	End Property


	Public Property RootFolder() As String Implements IMapConnection.RootFolder
		Get
			Return _rootFolder
		End Get
		Set(value As String)
			_rootFolder = value
		End Set
	End Property


	Public Overrides ReadOnly Property SessionLog() As String
		Get
			' Text is only collected when KeepSessionLog was true at the last SetCommonProperties
			' call.
			Return _connection.SessionLog
		End Get
	End Property

	Public Overrides ReadOnly Property IsConnected() As Boolean
		Get
			' The Nothing check lets the property be read safely even when no Chilkat object is
			' present.
			Return If(_connection Is Nothing, False, _connection.IsConnected)
		End Get
	End Property

#End Region

#Region "Events"

	''' <summary>
	''' Raised for a message that could not be flagged, copied or moved, so the remaining messages
	''' in the list are still processed.
	''' </summary>
	Public Event NonCriticalErrorThrown As IIncomingMailConnection.NonCriticalErrorThrownEventHandler Implements IIncomingMailConnection.NonCriticalErrorThrown

#End Region

#Region "Methods"

	Public Sub DeleteMessages(ByVal messages As System.Collections.Generic.List(Of Chilkat.Email)) Implements IIncomingMailConnection.DeleteMessages
		If messages Is Nothing Then
			Throw New ArgumentNullException("messages")
		End If

		SetCommonProperties()
		' Connecting and logging in must come after SetCommonProperties, since port, SSL and
		' timeout only affect a connection that has not been made yet.
		ConnectIfNotConnected()

		If Not _connection.SelectMailbox(RootFolder) Then
			Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", _connection.LastErrorXml)
			Throw New EmailConnectionFailedException("Could not connect to folder: " & RootFolder & " - " & errorMessage)
		End If

		For Each mailMessage In messages
			' Setting the Deleted flag only marks the message; it stays on the server until the
			' Expunge below.
			If Not _connection.SetMailFlag(mailMessage, "Deleted", 1) Then
				RaiseEvent NonCriticalErrorThrown("Could not delete message from server with message subject '" & mailMessage.Subject & "'")
			End If
		Next

		' Expunge runs even if some flags failed, so every message that was marked is removed and
		' the unmarked ones stay.
		_connection.Expunge()

	End Sub


	''' <summary>
	''' Retreieve the email for the account specified.
	''' </summary>
	''' <param name="columnFilters">The filters to be used when retrieving the messsages. Can pass in Nothing to retrieve all emails.</param>
	''' <param name="attachmentsPath">If saving attachments, the folder path to save to.</param>
	''' <param name="filterDelimiter">If filtering and the column to filter is already delimited by the search count in IMAP, add a delimiter to exclude this criteria.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetEmail(ByVal columnFilters As Dictionary(Of String, EmailColumnFilter), Optional ByVal attachmentsPath As String = Nothing, Optional filterDelimiter As String = "") As IList(Of EmailMessage) Implements IIncomingMailConnection.GetEmail
		SetCommonProperties()
		ConnectIfNotConnected()

		If Not _connection.SelectMailbox(RootFolder) Then
			Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", _connection.LastErrorXml)
			Throw New EmailConnectionFailedException("Could not connect to folder: " & RootFolder & " - " & errorMessage)
		End If

		Dim forwardSearch As Boolean = True
		' ALL is the fallback search, used when there are no filters or when
		' ConstructSearchCriteria returns an empty string.
		Dim searchCriteria As String = "ALL"

		If columnFilters IsNot Nothing Then
			If columnFilters.Count > 0 Then
				searchCriteria = ConstructSearchCriteria(columnFilters, filterDelimiter)
				' An empty result here means the filters could not be turned into a server search,
				' so everything is fetched and MessageMatchesFilters does the narrowing.
				If String.IsNullOrEmpty(searchCriteria) Then searchCriteria = "ALL"
			End If
		End If

		Dim messageSet As Chilkat.MessageSet
		' forwardSearch is True, so the returned set holds UIDs, which FetchBundle then fetches.
		messageSet = _connection.Search(searchCriteria, forwardSearch)

		If messageSet Is Nothing Then
			Throw New RetrieveEmailFailedException(_connection.LastErrorXml)
		End If

		Dim messages As Chilkat.EmailBundle
		messages = _connection.FetchBundle(messageSet)

		If messages Is Nothing Then
			Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/FetchBundle/error", _connection.LastErrorXml)
			Throw New RetrieveEmailFailedException(errorMessage)
		End If

		Dim message As Chilkat.Email
		Dim filteredMessages As New List(Of EmailMessage)
		Dim uids As New List(Of Integer)

		For i As Integer = 0 To messages.MessageCount - 1
			message = messages.GetEmail(i)
			' The IMAP UID becomes the MessageID, which is what a MESSAGEID filter compares
			' against and what the UID search term in ConstructSearchCriteria expects.
			Dim uid As Integer = message.GetImapUid()
			uids.Add(uid)


			Dim mailMessage As EmailMessage = CopyChilkatEmailToEmailMessage(message)
			mailMessage.MessageID = uid.ToString(System.Globalization.CultureInfo.InvariantCulture)

			' Messages are filtered on the client too, because BODY, SUBJECT, BODYHTML, PRIORITY
			' and ATTACHMENTS never reach the server search.
			If MessageMatchesFilters(mailMessage, columnFilters, filterDelimiter) = True Then

				If attachmentsPath IsNot Nothing AndAlso attachmentsPath.Length > 0 Then
					' A trailing backslash is added once; on later messages the path already ends
					' with one, so nothing more is appended.
					If attachmentsPath.EndsWith("\", StringComparison.InvariantCulture) = False Then
						attachmentsPath &= "\"
					End If
					' Save the attachments and rename the text in the mailbody
					If mailMessage.Attachments IsNot Nothing Then mailMessage.Attachments = SaveAttachments(message, mailMessage.Attachments, attachmentsPath)
					' Attachments and related files are saved only for messages that passed the
					' filters, and the saved results replace the original collections.
					If mailMessage.RelatedItems IsNot Nothing Then mailMessage.RelatedItems = SaveRelatedFiles(message, mailMessage.RelatedItems, attachmentsPath)
				End If

				filteredMessages.Add(mailMessage)
			End If
		Next

		Return filteredMessages
	End Function

	Public Sub MoveMessages(ByVal messages As System.Collections.Generic.List(Of Chilkat.Email), ByVal folder As String) Implements IIncomingMailConnection.MoveMessages
		If messages Is Nothing Then
			Throw New ArgumentNullException("messages")
		End If

		SetCommonProperties()
		ConnectIfNotConnected()

		If Not _connection.SelectMailbox(RootFolder) Then
			Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", _connection.LastErrorXml)
			Throw New EmailConnectionFailedException("Could not connect to folder: " & RootFolder & " - " & errorMessage)
		End If

		For Each mailMessage In messages
			' The UID flag is True, so the UID read from each email is used to copy it into the
			' target folder.
			If _connection.Copy(mailMessage.GetImapUid(), True, folder) Then
				' The source message is marked Deleted only after a successful copy, so a failed
				' copy leaves the message where it was.
				If Not _connection.SetMailFlag(mailMessage, "Deleted", 1) Then
					Dim imapError As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SetMailFlag/error", _connection.LastErrorXml)
					RaiseEvent NonCriticalErrorThrown("Could not delete message from server with message subject '" & mailMessage.Subject & "'. Error was : " & imapError)
				End If
			Else
				Dim imapError As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Copy/error", _connection.LastErrorXml)
				RaiseEvent NonCriticalErrorThrown("Could not move message from server with message id '" & mailMessage.Subject & "'. Error was : " & imapError)
			End If
		Next
		_connection.Expunge()

	End Sub

	Public Overrides Sub ReleaseConnection()
		If _connection IsNot Nothing Then
			' With ReuseConnection on, the session stays open, and the next operation's
			' ConnectIfNotConnected skips connecting and logging in.
			If ReuseConnection = False Then
				' The lock on Me keeps two callers from running the connected check and Disconnect
				' at the same time.
				SyncLock Me
					If IsConnected Then
						Dim response As Boolean = _connection.Disconnect()
					End If
				End SyncLock
			End If
		End If
	End Sub

	Public Sub SetCommonProperties()
		_connection.Port = ServerPort
		_connection.ReadTimeout = ServerTimeout
		' Both switches are cleared first so an earlier SSL or TLS setting does not carry over
		' when EncryptionType changes.
		_connection.Ssl = False
		_connection.StartTls = False
		If _encryptionType = Enums.MailEncryptionTypeEnum.SSL Then
			_connection.Ssl = True
		ElseIf _encryptionType = Enums.MailEncryptionTypeEnum.TLS Then
			_connection.StartTls = True
		End If
		_connection.KeepSessionLog = KeepSessionLog
	End Sub

	Public Overrides Sub TestConnect()
		SetCommonProperties()
		ConnectIfNotConnected()
		If Not _connection.SelectMailbox(RootFolder) Then
			Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/error", _connection.LastErrorXml)
			Dim response As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/SelectMailbox/ImapResponse", _connection.LastErrorXml)
			' The error text and the server's raw response are joined, giving a caller the IMAP
			' reply behind a failed mailbox select.
			Throw New EmailConnectionFailedException(errorMessage & response)
		End If
		' ReleaseConnection honours ReuseConnection, so a successful test may leave the session
		' open.
		ReleaseConnection()
	End Sub

	Private Shared Function MessageMatchesFilters(ByVal mailMessage As EmailMessage,
												  ByVal columnFilters As Dictionary(Of String, EmailColumnFilter),
												  ByVal filterDelimiter As String) As Boolean
		' Nothing means no filtering, matching the ALL search used by GetEmail.
		If columnFilters Is Nothing Then
			Return True
		End If

		Dim matches As Boolean = True
		For Each key As String In columnFilters.Keys
			Dim columnFilter As EmailColumnFilter = columnFilters(key)

			' Keys are compared in upper case, so a key such as FromEmail matches FROMEMAIL;
			' unknown keys count as a match.
			Select Case key.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
				Case "MESSAGEID"
					matches = columnFilter.ValidateFilterValue(mailMessage.MessageID, filterDelimiter)
				Case "DATESENT"
					' The date is compared as an invariant-culture string of the local send time,
					' so the filter text must match that format.
					matches = columnFilter.ValidateFilterValue(mailMessage.EmailDateLocal.ToString(System.Globalization.CultureInfo.InvariantCulture), filterDelimiter)
				Case "BODY"
					matches = columnFilter.ValidateFilterValue(mailMessage.Body, filterDelimiter)
				Case "BODYHTML"
					matches = columnFilter.ValidateFilterValue(mailMessage.BodyHTML, filterDelimiter)
				Case "SUBJECT"
					matches = columnFilter.ValidateFilterValue(mailMessage.Subject, filterDelimiter)
				Case "FROMEMAIL"
					' For Equals the server FROM search stands in for the client check; other
					' filter types try the address, then the display name, then the full From
					' value.
					If columnFilter.FilterType <> "Equals" Then
						matches = columnFilter.ValidateFilterValue(mailMessage.FromAddress, filterDelimiter)
						If Not matches Then
							matches = columnFilter.ValidateFilterValue(mailMessage.FromName, filterDelimiter)
						End If
						If Not matches Then
							matches = columnFilter.ValidateFilterValue(mailMessage.From, filterDelimiter)
						End If
					Else
						matches = True
					End If
				Case "TO"
					If columnFilter.FilterType <> "Equals" Then
						matches = columnFilter.ValidateFilterValue(mailMessage.MessageTo, filterDelimiter)
					Else
						matches = True
					End If
				Case "ATTACHMENTS"
					If columnFilter.FilterType = "Exists" Then
						matches = False
						' Exists and Does Not Exist look only at whether any attachment is
						' present; other filter types pass if any one attachment value passes.
						If mailMessage.Attachments IsNot Nothing AndAlso mailMessage.Attachments.Count > 0 Then
							matches = True
						End If
					ElseIf columnFilter.FilterType = "Does Not Exist" Then
						matches = False
						If mailMessage.Attachments Is Nothing OrElse mailMessage.Attachments.Count = 0 Then
							matches = True
						End If
					Else
						Dim found As Boolean = False
						If mailMessage.Attachments IsNot Nothing Then
							For Each attachment As KeyValuePair(Of Integer, String) In mailMessage.Attachments
								If columnFilter.ValidateFilterValue(attachment.Value, filterDelimiter) Then
									found = True
									Exit For
								End If
							Next
						End If
						matches = found
					End If
				Case "PRIORITY"
					matches = columnFilter.ValidateFilterValue(mailMessage.Priority.ToString(System.Globalization.CultureInfo.InvariantCulture), filterDelimiter)
				Case Else
					matches = True
			End Select

			If Not matches Then
				' Filters combine with AND: the first key that fails ends the check with False.
				Return False
			End If
		Next

		Return matches
	End Function

	Private Sub ConnectIfNotConnected()
		If Not _connection.IsConnected() Then
			If Not _connection.Connect(ServerAddress) Then
				Dim errorMessage As String = ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Connect/error", _connection.LastErrorXml)
				' When the Connect entry in the error XML yields nothing, the plain LastErrorText
				' is used so the exception still carries a reason.
				If String.IsNullOrEmpty(errorMessage) Then
					errorMessage = _connection.LastErrorText
				End If
				Throw New EmailConnectionFailedException(errorMessage)
			End If
		End If

		' Login is checked apart from the connect step, so a connection that is open but not
		' logged in is still logged in.
		If Not _connection.IsLoggedIn() Then
			If Not _connection.Login(UserName, Password) Then
				Throw New EmailConnectionFailedException(String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0} - Last Response: {1}", ChilkatErrorXmlParser.GetErrorString("//ChilkatLog/Login/error", _connection.LastErrorXml), _connection.LastResponse))
			End If
		End If
	End Sub

#Region "Search Criteria Construction Methods"

	Private Shared Function ConstructDateCriteria(ByVal columnFilter As EmailColumnFilter) As String
		Select Case columnFilter.FilterType
			Case "After"
				' After maps to SINCE; Before and Sent On use the SENT forms, which compare
				' against the message's Date header.
				Return "SINCE " & FormatIMAPDate(Convert.ToDateTime(columnFilter.FilterText, System.Globalization.CultureInfo.InvariantCulture))
			Case "Before"
				Return "SENTBEFORE " & FormatIMAPDate(Convert.ToDateTime(columnFilter.FilterText, System.Globalization.CultureInfo.InvariantCulture))
			Case "Sent On"
				Return "SENTON " & FormatIMAPDate(Convert.ToDateTime(columnFilter.FilterText, System.Globalization.CultureInfo.InvariantCulture))
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Builds one space-separated IMAP SEARCH string, which the server treats as an AND of its
	''' terms; for example FromEmail x plus Size Greater Than 5000 gives FROM "x" LARGER 5000.
	''' </summary>
	Private Shared Function ConstructSearchCriteria(ByVal columnFilters As Dictionary(Of String, EmailColumnFilter),
													ByVal filterDelimiter As String) As String
		Dim searchCriteria As String = String.Empty
		For Each key As String In columnFilters.Keys
			Dim columnFilter As EmailColumnFilter = columnFilters(key)
			If searchCriteria.Length > 0 Then
				searchCriteria &= " "
			End If

			Select Case key.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
				' BODY and SUBJECT add no search term; they are left to MessageMatchesFilters.
				Case "BODY"
				Case "SUBJECT"
				Case "FROMEMAIL"
					If Not String.IsNullOrEmpty(filterDelimiter) Then
						If columnFilter.FilterText.Contains(filterDelimiter) Then
							' A filter text containing the delimiter makes the whole search empty,
							' so GetEmail falls back to ALL and relies on client-side filtering.
							Return String.Empty
						End If
					End If
					searchCriteria = searchCriteria & "FROM """ & columnFilter.FilterText & """"
				Case "TO"
					If Not String.IsNullOrEmpty(filterDelimiter) Then
						If columnFilter.FilterText.Contains(filterDelimiter) Then
							Return String.Empty
						End If
					End If
					searchCriteria = searchCriteria & "TO """ & columnFilter.FilterText & """"
				Case "DATESENT"
					searchCriteria &= ConstructDateCriteria(columnFilter)
				Case "SIZE"
					searchCriteria &= ConstructSizeCriteria(columnFilter)
				Case "MESSAGEID"
					If Not String.IsNullOrEmpty(filterDelimiter) Then
						If columnFilter.FilterText.Contains(filterDelimiter) Then
							Return String.Empty
						End If
					End If
					' The filter text is passed through as a UID set, so a MESSAGEID filter of 42
					' yields UID 42.
					searchCriteria = searchCriteria & "UID " & columnFilter.FilterText
				Case Else
			End Select
			' Trimming removes the separator space added above when a key produced no term, so
			' skipped keys leave no double or trailing spaces.
			searchCriteria = searchCriteria.TrimEnd()
		Next

		Return searchCriteria
	End Function

	Private Shared Function FormatIMAPDate(ByVal value As DateTime) As String
		' IMAP dates need a day, a three-letter English month and a four-digit year; the invariant
		' culture keeps the month name in English.
		Return value.ToString("dd-MMM-yyyy", System.Globalization.CultureInfo.InvariantCulture)
	End Function

	Private Shared Function ConstructSizeCriteria(ByVal columnFilter As EmailColumnFilter) As String
		Select Case columnFilter.FilterType
			Case "Greater Than"
				' The filter text is inserted as is, so it must already be an octet count that
				' IMAP accepts.
				Return "LARGER " & columnFilter.FilterText
			Case "Less Than"
				Return "SMALLER " & columnFilter.FilterText
			Case Else
				Return String.Empty
		End Select
	End Function

#End Region

#End Region

End Class

End Namespace
