' Defines an Integration Services control-flow task that sends an email or SMS message through an
' email connection manager. Its settings live in private fields exposed as task properties, and
' PropertyPersister saves and restores them in SaveToXML and LoadFromXML. Validate checks the
' required settings and confirms that the chosen connection yields an outgoing mail connection.
' Execute builds the body from direct input, a file connection or a variable, replaces variables
' in the body and subject, and sends it. Both methods first store the connections and variable
' dispenser in fields for the helpers to read, and when a log path is set Execute then appends the
' SMTP session log.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedEmailTask
<EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Guid("37986CE7-1D86-41a2-B74F-45D5AC6FDD78"), DtsTask(DisplayName:="TF Advanced Email and SMS Task",
  Description:="Advanced email and sms task allows you to create rich text / html email and sms messages",
  TaskContact:="Advanced Email and SMS Task; Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example",
  IconResource:="ZENMEFEN.TaskFactory.AdvancedEmailandSMS.ico",
  TaskType:="DTS100",
  UITypeName:="ZENMEFEN.TaskFactory.AdvancedEmailTask.UI.AdvancedEmailUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")>
Public Class AdvancedEmailTask
    Inherits Microsoft.SqlServer.Dts.Runtime.Task
    Implements IDTSComponentPersist
    ''' <summary>
    ''' These hold the connections and variable dispenser captured at the start of Validate and of
    ''' Execute. The connection lookups and shared helpers below read these fields, not the method
    ''' parameters.
    ''' </summary>
    Private _mVariables As VariableDispenser
    Private _mConnections As Connections
    Private mMessage As String = String.Empty
    ''' <summary>
    ''' Selects where Execute takes the body from. The default, Direct_Input, uses Message or
    ''' PlainTextMessage, while File and Variable use the name held in MessageSource.
    ''' </summary>
    Private mMessageSourceType As Enums.MessageSourceEnum = Enums.MessageSourceEnum.Direct_Input
    Private mMessageSource As String = String.Empty
    Private mMailConnection As String = String.Empty
    Private mSendToType As String = String.Empty
    Private mSubject As String = String.Empty
    Private mSendTo As String = String.Empty
    Private mSendFrom As String = String.Empty
    Private mSendToCC As String = String.Empty
    Private mSendToBCC As String = String.Empty
    Private mPriority As Enums.MessagePriority = Enums.MessagePriority.Normal
    ''' <summary>
    ''' Attachment paths joined by a pipe character. Execute splits on it, so "a.pdf|b.csv" becomes
    ''' two entries.
    ''' </summary>
    Private mAttachments As String = String.Empty
    ''' <summary>
    ''' When set and the source is direct input, PlainTextMessage is sent instead of Message. The
    ''' flag is also passed to SendMail.
    ''' </summary>
    Private mUsePlainText As Boolean = False
    Private mPlainTextMessage As String = String.Empty

    <TaskProperty()> _
    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal value As String)
            mMessage = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property MessageSourceType() As Enums.MessageSourceEnum
        Get
            Return mMessageSourceType
        End Get
        Set(ByVal value As Enums.MessageSourceEnum)
            mMessageSourceType = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property MessageSource() As String
        Get
            Return mMessageSource
        End Get
        Set(ByVal value As String)
            mMessageSource = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property MailConnection() As String
        Get
            Return mMailConnection
        End Get
        Set(ByVal value As String)
            mMailConnection = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property SendToType() As String
        Get
            Return mSendToType
        End Get
        Set(ByVal value As String)
            mSendToType = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property Subject() As String
        Get
            Return mSubject
        End Get
        Set(ByVal value As String)
            mSubject = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property SendTo() As String
        Get
            Return mSendTo
        End Get
        Set(ByVal value As String)
            mSendTo = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property SendFrom() As String
        Get
            Return mSendFrom
        End Get
        Set(ByVal value As String)
            mSendFrom = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property SendToCC() As String
        Get
            Return mSendToCC
        End Get
        Set(ByVal value As String)
            mSendToCC = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property SendToBCC() As String
        Get
            Return mSendToBCC
        End Get
        Set(ByVal value As String)
            mSendToBCC = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property Priority() As Enums.MessagePriority
        Get
            Return mPriority
        End Get
        Set(ByVal value As Enums.MessagePriority)
            mPriority = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property Attachments() As String
        Get
            Return mAttachments
        End Get
        Set(ByVal value As String)
            mAttachments = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property UsePlainText() As Boolean
        Get
            Return mUsePlainText
        End Get
        Set(ByVal value As Boolean)
            mUsePlainText = value
        End Set
    End Property
    <TaskProperty()> _
    Public Property PlainTextMessage() As String
        Get
            Return mPlainTextMessage
        End Get
        Set(ByVal value As String)
            mPlainTextMessage = value
        End Set
    End Property

    ''' <summary>
    ''' When non-empty, Execute appends the SMTP session log to this file after each send attempt
    ''' that acquired a connection.
    ''' </summary>
    <TaskProperty()> _
    Public Property LogFilePath() As String
        Get
            Return _LogFilePath
        End Get
        Set(ByVal value As String)
            _LogFilePath = value
        End Set
    End Property
    Private _LogFilePath As String

    ''' <summary>
    ''' Runs its checks in a fixed order and stops at the first failure, firing a single error:
    ''' license, SendTo, MailConnection, connection type, Subject, then variable syntax in Message.
    ''' Only when all of these pass does it defer to the base validation.
    ''' </summary>
    Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
        Licensing.CheckLicense("IsAdvancedEmailEnabled")
        _mConnections = connections
        _mVariables = variableDispenser

        If mSendTo.Length = 0 Then
            componentEvents.FireError(0, "Validate", "Please enter the 'Send To'", String.Empty, 0)
            Return DTSExecResult.Failure
        ElseIf mMailConnection.Length = 0 Then
            componentEvents.FireError(0, "Validate", "Please select the 'Mail Connection'", String.Empty, 0)
            Return DTSExecResult.Failure
        End If
        'Check that the selected connection manager is in fact an SMTP Connection Manager.

        Try
            ' The lookup and both casts throw if the named connection is absent, is not the email
            ' connection manager, or returns something that is not an outgoing mail connection.
            ' The result is discarded, so any exception here is reported as a wrong protocol.
            Dim noi As IOutgoingMailConnection = DirectCast(DirectCast(_mConnections(mMailConnection).InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager).GetConnection, IOutgoingMailConnection)
        Catch ex As Exception
            componentEvents.FireError(0, "Validate", "Please select an email connection manager with a protocol type of 'SMTP'", String.Empty, 0)
            Return DTSExecResult.Failure
        End Try


        If String.IsNullOrEmpty(mSubject) OrElse mSubject.Length = 0 Then
            componentEvents.FireError(0, "Validate", "Please enter the 'Subject'", String.Empty, 0)
            Return DTSExecResult.Failure
        End If

        If mMessage.Length > 0 Then
            'Fire an in place validate of the message for variable syntax
            Try
                ' The replaced text is discarded. The call runs only so that bad variable syntax
                ' in Message throws during validation rather than at run time.
                SharedMethods.ReplaceVariablesInMessage(mMessage, _mVariables)
            Catch ex As Exception
                componentEvents.FireError(0, "Validate", "Could not validate the message variables. Error is: " & ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try
        End If

        Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
    End Function

    ''' <summary>
    ''' The fields are refreshed before anything else because the helper calls below read
    ''' _mConnections and _mVariables.
    ''' </summary>
    Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
        _mConnections = connections
        _mVariables = variableDispenser

        'Get the message
        Dim msg As String = String.Empty
        ' Picks the body. Direct input uses PlainTextMessage when UsePlainText is set and Message
        ' otherwise. File reads the content of the file connection named by MessageSource, and
        ' Variable takes that variable's value as text. Any other source type leaves the body
        ' empty.
        If mMessageSourceType = Enums.MessageSourceEnum.Direct_Input Then
            If mUsePlainText Then
                msg = mPlainTextMessage
            Else
                msg = mMessage
            End If
        ElseIf mMessageSourceType = Enums.MessageSourceEnum.File Then
            msg = SharedMethods.GetFileContent(SharedMethods.GetFileConnectionManager(_mConnections, mMessageSource))
        ElseIf mMessageSourceType = Enums.MessageSourceEnum.Variable Then
            msg = SharedMethods.GetVariable(variableDispenser, mMessageSource).ToString
        End If

        ' Variable references are replaced only in the body and subject; recipients, sender and
        ' attachments are passed unchanged.
        Dim msgcontents As String = SharedMethods.ReplaceVariablesInMessage(msg, _mVariables)
        Dim mSubject2 As String = SharedMethods.ReplaceVariablesInMessage(mSubject, _mVariables)
        Dim smtpConn As ZENMEFEN.TaskFactory.EmailConnectionManager.SMTPConnectionManager = Nothing
        Try
            ' If acquiring the connection fails, the outer Catch reports it as one error. If
            ' sending fails, the inner Catch handles it.
            smtpConn = DirectCast(DirectCast(_mConnections(mMailConnection).InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager).AcquireConnection(Nothing), ZENMEFEN.TaskFactory.EmailConnectionManager.SMTPConnectionManager)
            Try
                smtpConn.SendMail(mSendTo, mSubject2, msgcontents, mSendFrom, mSendToCC, mSendToBCC, mAttachments.Split("|"c), mPriority, mUsePlainText)
            Catch ex As Exception
                ' A multi-line exception message is split so that each non-empty line becomes its
                ' own error event. For example, "Auth failed", a newline, then "Relay denied"
                ' fires two errors, and a message with no text fires 'Unknown Error'.
                Dim parsedEx As List(Of String) = ex.Message.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries).ToList
                If parsedEx.Any Then
                    parsedEx.ForEach(Sub(errorMessage) componentEvents.FireError(0, "Execute", errorMessage, String.Empty, 0))
                Else
                    componentEvents.FireError(0, "Execute", "Unknown Error", String.Empty, 0)
                End If
                Return DTSExecResult.Failure
            End Try
            'If we end up here everything succeeded
        Catch ex As Exception
            componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
            Return DTSExecResult.Failure
        Finally
            ' This runs on success and on both failure paths, before their Return takes effect, so
            ' the session log is written even when sending failed. It is skipped when the
            ' connection was never acquired.
            If Not String.IsNullOrEmpty(LogFilePath) AndAlso smtpConn IsNot Nothing Then
                WriteLogFile(LogFilePath, smtpConn.SessionLog, componentEvents)
            End If
        End Try

        Return DTSExecResult.Success
    End Function

    ''' <summary>
    ''' Appends to an existing file or creates a new one, writing the session log with no separator.
    ''' The inner Finally closes the writer even if the write throws, and any I/O error is reported
    ''' as an error event and not rethrown.
    ''' </summary>
    Private Sub WriteLogFile(filePath As String, sessionLog As String, componentEvents As IDTSComponentEvents)
        Try
            Dim file As System.IO.StreamWriter
            If System.IO.File.Exists(filePath) = True Then
                file = System.IO.File.AppendText(filePath)
            Else
                file = System.IO.File.CreateText(filePath)
            End If

            Try
                file.Write(sessionLog)
            Finally
                file.Close()
            End Try
        Catch ex As Exception
            componentEvents.FireError(0, "DEBUG", "An error occurred writing the log file: " & ex.Message, String.Empty, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the task's properties from the package XML through PropertyPersister, passing
    ''' infoEvents along; SaveToXML is its counterpart and writes them into doc.
    ''' </summary>
    Public Sub LoadFromXML(node As System.Xml.XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
        PropertyPersister.LoadFromXML(Me, node, infoEvents)
    End Sub
    Public Sub SaveToXML(doc As System.Xml.XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
        PropertyPersister.SaveToXML(Me, doc)
    End Sub
End Class
End Namespace
