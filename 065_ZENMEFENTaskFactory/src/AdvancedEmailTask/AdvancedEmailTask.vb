' An SSIS task that sends one email through an email connection manager. The body comes from the
' task's own properties, from a file connection or from a package variable. Validate checks the
' required properties before a run and confirms that the named connection yields an outgoing mail
' connection. Execute picks the body, fills variable placeholders into the body and subject,
' sends, and reports each line of a send failure as its own error. Once a mail client has been
' acquired and a log path is set, the client's session log is appended to that file after the send
' attempt. Properties persist through PropertyPersister, and Constants repeats the property names
' and attribute strings.
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.ComponentModel
Imports System.Runtime.InteropServices


Namespace AdvancedEmailTask

	<Guid("37986CE7-1D86-41a2-B74F-45D5AC6FDD78")> _
	<DtsTask(
DisplayName:="TF Advanced Email and SMS Task",
TaskType:="DTS100",
TaskContact:="Advanced Email and SMS Task; Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
Description:="Advanced email and sms task allows you to create rich text / html email and sms messages",
UITypeName:="ZENMEFEN.TaskFactory.AdvancedEmailTask.UI.AdvancedEmailUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
IconResource:="ZENMEFEN.TaskFactory.AdvancedEmailandSMS.ico"
)> _
	<EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
	Public Class AdvancedEmailTask
		Inherits Task
		Implements IDTSComponentPersist

		''' <summary>
		''' Both Validate and Execute overwrite these before using them, so they carry nothing from
		''' one run into the next.
		''' </summary>
		Private _variables As VariableDispenser
		Private _connections As Connections

#Region "Task Properites"

		<TaskProperty()> _
		Public Property Message As String = String.Empty

		<TaskProperty()> _
		Public Property MessageSourceType As Enums.MessageSourceEnum = Enums.MessageSourceEnum.Direct_Input

		<TaskProperty()> _
		Public Property MessageSource As String = String.Empty

		<TaskProperty()> _
		Public Property MailConnection As String = String.Empty

		<TaskProperty()> _
		Public Property SendToType As String = String.Empty

		<TaskProperty()> _
		Public Property Subject As String = String.Empty

		<TaskProperty()> _
		Public Property SendTo As String = String.Empty

		<TaskProperty()> _
		Public Property SendFrom As String = String.Empty

		<TaskProperty()> _
		Public Property SendToCC As String = String.Empty

		<TaskProperty()> _
		Public Property SendToBCC As String = String.Empty

		<TaskProperty()> _
		Public Property Priority As Enums.MessagePriority = Enums.MessagePriority.Normal

		''' <summary>
		''' Pipe-separated paths: Execute splits "a.txt|b.pdf" into two entries, and an empty value
		''' becomes an array holding one empty string.
		''' </summary>
		<TaskProperty()> _
		Public Property Attachments As String = String.Empty

		''' <summary>
		''' Decides between PlainTextMessage and Message only for direct input, but it is passed to
		''' SendMail for every message source.
		''' </summary>
		<TaskProperty()> _
		Public Property UsePlainText As Boolean = False

		<TaskProperty()> _
		Public Property PlainTextMessage As String = String.Empty

		''' <summary>
		''' Has no default, so it starts as Nothing; Execute treats Nothing and empty alike and
		''' skips logging.
		''' </summary>
		<TaskProperty()> _
		Public Property LogFilePath As String

#End Region

		Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult

			' Runs ahead of every property check.
			Licensing.CheckLicense("IsAdvancedEmailEnabled")


			_connections = connections
			_variables = variableDispenser

			' The checks run in a fixed order: SendTo, MailConnection, connection type, Subject,
			' then message variables. Each failure returns at once, so only the first problem is
			' reported.
			If Me.SendTo.Length = 0 Then
				componentEvents.FireError(0, "Validate", "Please enter the 'Send To'", String.Empty, 0)
				Return DTSExecResult.Failure
			ElseIf Me.MailConnection.Length = 0 Then
				componentEvents.FireError(0, "Validate", "Please select the 'Mail Connection'", String.Empty, 0)
				Return DTSExecResult.Failure
			Else
				'IOutgoingMailConnection should exist
				Try
					' Both casted values are thrown away; the casts only prove the manager is the
					' email type and its connection implements IOutgoingMailConnection. A missing
					' name, a different manager and another protocol all give the same SMTP
					' message.
					Dim mc As ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager = DirectCast(_connections(Me.MailConnection).InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager)
					Dim conn As IOutgoingMailConnection = DirectCast(mc.GetConnection(), IOutgoingMailConnection)
				Catch ex As Exception
					componentEvents.FireError(0, "Validate", "Please select an email connection manager with a protocol type of 'SMTP'", String.Empty, 0)
					Return DTSExecResult.Failure
				End Try

				If String.IsNullOrEmpty(Me.Subject) OrElse Me.Subject.Length = 0 Then
					componentEvents.FireError(0, "Validate", "Please enter the 'Subject'", String.Empty, 0)
					Return DTSExecResult.Failure
				Else
					' Only Message is test-filled here. The result is discarded, because the call
					' only has to show whether filling throws. PlainTextMessage, file content and
					' variable content are not checked until Execute.
					If Message.Length > 0 Then
						Try
							SharedMethods.ReplaceVariablesInMessage(Message, _variables)
						Catch ex As Exception
							componentEvents.FireError(0, "Validate", (Convert.ToString("Could not validate the message variables. Error is: ") & ex.Message), String.Empty, 0)
							Return DTSExecResult.Failure
						End Try
					End If

					' Base validation is reached only after every task-specific check passes.
					Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
				End If
			End If
		End Function

		Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult

			Me._connections = connections
			Me._variables = variableDispenser

			Dim msg As String = String.Empty
			' Any other source type leaves msg empty, so an empty body is sent.
			If Me.MessageSourceType = Enums.MessageSourceEnum.Direct_Input Then
				If Me.UsePlainText Then
					msg = Me.PlainTextMessage
				Else
					msg = Me.Message
				End If
			ElseIf Me.MessageSourceType = Enums.MessageSourceEnum.File Then
				msg = SharedMethods.GetFileContent(SharedMethods.GetFileConnectionManager(_connections, Me.MessageSource))
			ElseIf Me.MessageSourceType = Enums.MessageSourceEnum.Variable Then
				msg = SharedMethods.GetVariable(variableDispenser, Me.MessageSource).ToString()
			End If

			' These fills run outside the Try, so an exception here leaves Execute without a
			' FireError call.
			Dim filledMessage As String = SharedMethods.ReplaceVariablesInMessage(msg, _variables)
			Dim filledSubject As String = SharedMethods.ReplaceVariablesInMessage(Me.Subject, _variables)
			' Declared outside the Try so the Finally can see it. If lookup or acquisition fails
			' it stays Nothing, and no log is written.
			Dim mailClient As ZENMEFEN.TaskFactory.EmailConnectionManager.SMTPConnectionManager = Nothing
			Try

				Dim mailConn As ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager = DirectCast(connections(Me.MailConnection).InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager)
				mailClient = DirectCast(mailConn.AcquireConnection(Nothing), ZENMEFEN.TaskFactory.EmailConnectionManager.SMTPConnectionManager)

				Try
					mailClient.SendMail(SendTo, filledSubject, filledMessage, SendFrom, SendToCC, SendToBCC, Attachments.Split("|"c), Priority, Me.UsePlainText)
				Catch ex As Exception
					' A multi-line error becomes one error event per non-empty line. For example,
					' "Bad recipient" and "Relay denied" on separate lines give two FireError
					' calls. A message that is empty or holds only newlines gives "Unknown Error".
					Dim msgs As List(Of String) = ex.Message.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).ToList()

					If msgs.Any() Then
						msgs.ForEach(Sub(m) componentEvents.FireError(0, "Execute", m, String.Empty, 0))
					Else
						componentEvents.FireError(0, "Execute", "Unknown Error", String.Empty, 0)
					End If

					' Returning here still runs the outer Finally, so failed sends are logged too.
					Return DTSExecResult.Failure
				End Try
			Catch ex As Exception
				' Catches failures in the connection lookup, the cast to the email manager and the
				' cast to SMTPConnectionManager.
				componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
				Return DTSExecResult.Failure
			Finally
				If Not String.IsNullOrEmpty(Me.LogFilePath) AndAlso mailClient IsNot Nothing Then
					WriteLogFile(Me.LogFilePath, mailClient.SessionLog, componentEvents)
				End If
			End Try

			Return DTSExecResult.Success
		End Function

		Private Sub WriteLogFile(filePath As String, log As String, componentEvents As IDTSComponentEvents)

			Try

				Dim file As System.IO.StreamWriter

				' A new file is created the first time; after that, each run's session log is
				' added to the end with no separator.
				If Not IO.File.Exists(filePath) Then
					file = IO.File.CreateText(filePath)
				Else
					file = IO.File.AppendText(filePath)
				End If

				' The writer is closed even if Write throws. The outer Catch turns any file error
				' into an event and does not change the result Execute returns.
				Try
					file.Write(log)
				Finally
					file.Close()
				End Try
			Catch ex As Exception
				componentEvents.FireError(0, "DEBUG", "An error occurred writing the log file: " & ex.Message, String.Empty, 0)
			End Try
		End Sub

		''' <summary>
		''' Loading and saving both hand this instance to PropertyPersister; infoEvents is passed on
		''' only when loading.
		''' </summary>
		Public Sub LoadFromXML(node As Xml.XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
			PropertyPersister.LoadFromXML(Me, node, infoEvents)
		End Sub

		Public Sub SaveToXML(doc As Xml.XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
			PropertyPersister.SaveToXML(Me, doc)
		End Sub
	End Class

	''' <summary>
	''' These strings must match the property names and the DtsTask attribute values: TaskType,
	''' UITypeName and IconResource.
	''' </summary>
	Public Class Constants

		Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedEmailandSMS.ico"

		Public Const PROPERTY_MESSAGE As String = "Message"
		Public Const PROPERTY_MAILCONNECTION As String = "MailConnection"
		Public Const PROPERTY_SUBJECT As String = "Subject"
		Public Const PROPERTY_SENDTO As String = "SendTo"
		Public Const PROPERTY_SENDTOTYPE As String = "SendToType"
		Public Const PROPERTY_SENDFROM As String = "SendFrom"
		Public Const PROPERTY_SENDTOCC As String = "SendToCC"
		Public Const PROPERTY_SENDTOBCC As String = "SendToBCC"
		Public Const PROPERTY_PRIORITY As String = "Priority"
		Public Const PROPERTY_ATTACHMENTS As String = "Attachments"
		Public Const PROPERTY_USE_PLAIN_TEXT As String = "UsePlainText"
		Public Const PROPERTY_PLAINTEXTMESSAGE As String = "PlainTextMessage"
		Public Const PROPERTY_MESSAGESOURCETYPE As String = "MessageSourceType"
		Public Const PROPERTY_MESSAGESOURCE As String = "MessageSource"

		Public Const EMAIL_CONNECTION_MANAGER As String = "EmailConnectionManager"
		Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedEmailTask.UI.AdvancedEmailUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
		Public Const TASK_TYPE As String = "DTS100"

	End Class

End Namespace
