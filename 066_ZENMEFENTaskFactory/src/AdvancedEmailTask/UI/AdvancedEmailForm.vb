Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports DevExpress.XtraEditors
Imports System.Windows.Forms

Namespace AdvancedEmailTask.UI
    ''' <summary>
    ''' Editor of the Advanced Email and SMS task's properties: the mail (SMTP) connection, the addresses, subject,
    ''' priority, the message (typed in, or read from a file connection or a variable), attachments and the log file.
    ''' </summary>
    Public Class AdvancedEmailForm
        Inherits BaseForm

#Region "Constructor(s)"
        Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, _
                        ByVal serviceProvider As IServiceProvider, _
                        ByVal connectionService As IDtsConnectionService, _
                        ByVal variableService As IDtsVariableService)

            ShowLoading("DevExpress.XtraBars", "")
            InitializeComponent()

            Try
                IsFreeTask = False
                _taskHost = taskHost
                _connections = connections
                _serviceProvider = serviceProvider
                _connectionService = connectionService
                _variableService = variableService
            Catch exception As Exception
                MessageHandler.ShowErrorMessage(exception.Message, "Error", Me, False)
            End Try
            HideLoading()
        End Sub
#End Region

#Region "Private Member Variables"

        Private Const CreateNewEmailConnection As String = "<Create New Email Connection>"
        Private _taskHost As TaskHost
        Private _connections As Connections
        Private _serviceProvider As IServiceProvider
        Private _connectionService As IDtsConnectionService
        Private _variableService As IDtsVariableService

#End Region

#Region "Private Methods"

        Private Function PropertyText(ByVal name As String) As String
            Dim value = SharedMethods.GetProperty(_taskHost, name)
            Return If(value Is Nothing, String.Empty, value.ToString())
        End Function

        ''' <summary>
        ''' Runs after the combo boxes are filled, as it selects from them by value.
        ''' </summary>
        Private Sub LoadTaskSettings()
            If PropertyText(Constants.PROPERTY_MAILCONNECTION).Length > 0 Then
                EmailConnectionManagerComboBox.SelectedItem = PropertyText(Constants.PROPERTY_MAILCONNECTION)
            End If
            SendFromTextbox.Text = PropertyText(Constants.PROPERTY_SENDFROM)
            SendToTextbox.Text = PropertyText(Constants.PROPERTY_SENDTO)
            SendToTypeTextbox.Text = PropertyText(Constants.PROPERTY_SENDTOTYPE)
            SendToCCTextbox.Text = PropertyText(Constants.PROPERTY_SENDTOCC)
            SendToBCCTextbox.Text = PropertyText(Constants.PROPERTY_SENDTOBCC)
            SubjectTextbox.Text = PropertyText(Constants.PROPERTY_SUBJECT)
            PriorityComboBox.EditValue = [Enum].GetName(GetType(Enums.MessagePriority), Convert.ToInt32(SharedMethods.GetProperty(_taskHost, Constants.PROPERTY_PRIORITY)))
            ' Setting the source type fills the source list, which then selects the saved connection or variable.
            MessageSourceTypeComboBox.EditValue = [Enum].GetName(GetType(Enums.MessageSourceEnum), Convert.ToInt32(SharedMethods.GetProperty(_taskHost, Constants.PROPERTY_MESSAGESOURCETYPE)))
            MessageTextbox.Text = PropertyText(Constants.PROPERTY_MESSAGE)
            UsePlainTextCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, Constants.PROPERTY_USE_PLAIN_TEXT))
            PlainTextMessageTextbox.Text = PropertyText(Constants.PROPERTY_PLAINTEXTMESSAGE)
            AttachmentsTextbox.Text = PropertyText(Constants.PROPERTY_ATTACHMENTS)
            LogFilePathTextbox.Text = PropertyText("LogFilePath")
        End Sub

        Private Sub SaveTaskSettings()
            ' ValidateTask has already rejected the placeholder items.
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_MAILCONNECTION, EmailConnectionManagerComboBox.SelectedItem.ToString)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_SENDFROM, SendFromTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_SENDTO, SendToTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_SENDTOTYPE, SendToTypeTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_SENDTOCC, SendToCCTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_SENDTOBCC, SendToBCCTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_SUBJECT, SubjectTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_PRIORITY, [Enum].Parse(GetType(Enums.MessagePriority), Convert.ToString(PriorityComboBox.EditValue)))
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_MESSAGESOURCETYPE, SelectedSourceType())
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_MESSAGESOURCE, If(SelectedSourceType() = Enums.MessageSourceEnum.Direct_Input, String.Empty, MessageSourceComboBox.SelectedItem.ToString))
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_MESSAGE, MessageTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_USE_PLAIN_TEXT, UsePlainTextCheckbox.Checked)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_PLAINTEXTMESSAGE, PlainTextMessageTextbox.Text)
            SharedMethods.SetValue(_taskHost, Constants.PROPERTY_ATTACHMENTS, AttachmentsTextbox.Text)
            SharedMethods.SetValue(_taskHost, "LogFilePath", LogFilePathTextbox.Text)
        End Sub

        Private Function SelectedSourceType() As Enums.MessageSourceEnum
            Return CType([Enum].Parse(GetType(Enums.MessageSourceEnum), Convert.ToString(MessageSourceTypeComboBox.EditValue)), Enums.MessageSourceEnum)
        End Function

        ''' <summary>
        ''' Index 0 is the placeholder and index 1 the create item. Only email connections that give an outgoing
        ''' (SMTP) connection are listed: the task sends through nothing else.
        ''' </summary>
        Protected Sub LoadEmailConnectionManagers(ByVal selectedConnectionManager As String)
            EmailConnectionManagerComboBox.Properties.Items.Clear()
            EmailConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
            EmailConnectionManagerComboBox.Properties.Items.Add(CreateNewEmailConnection)
            For Each item As ConnectionManager In _connections
                If item.CreationName IsNot Nothing AndAlso item.CreationName.Contains(Constants.EMAIL_CONNECTION_MANAGER) Then
                    Try
                        Dim mailConnectionManager As ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager = CType(item.InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager)
                        Dim outgoing As IOutgoingMailConnection = CType(mailConnectionManager.GetConnection(), IOutgoingMailConnection)
                        EmailConnectionManagerComboBox.Properties.Items.Add(item.Name)
                    Catch ex As Exception

                    End Try
                End If
            Next

            If selectedConnectionManager.Length > 0 Then
                EmailConnectionManagerComboBox.SelectedItem = selectedConnectionManager
            Else
                EmailConnectionManagerComboBox.SelectedIndex = 0
            End If
        End Sub

        ''' <summary>
        ''' Typed-in messages need no source; a file message names a file connection, a variable message a variable.
        ''' </summary>
        Private Sub LoadMessageSources(ByVal selectedSource As String)
            Select Case SelectedSourceType()
                Case Enums.MessageSourceEnum.File
                    LoadFileConnectionManagers(MessageSourceComboBox, _connections, selectedSource, False)
                Case Enums.MessageSourceEnum.Variable
                    LoadVariablesIntoComboBox(MessageSourceComboBox, selectedSource, _taskHost.Variables, TypeCode.String)
                Case Else
                    MessageSourceComboBox.Properties.Items.Clear()
            End Select
            MessageSourceComboBox.Enabled = SelectedSourceType() <> Enums.MessageSourceEnum.Direct_Input
        End Sub

        ''' <summary>
        ''' Returns an empty string when the settings are valid, else one newline-terminated message per problem.
        ''' </summary>
        Private Function ValidateTask() As String
            Dim errors As String = String.Empty

            If EmailConnectionManagerComboBox.SelectedItem Is Nothing OrElse EmailConnectionManagerComboBox.SelectedIndex < 2 Then
                errors &= "Please select a connection manager" & Environment.NewLine
            End If

            If SelectedSourceType() <> Enums.MessageSourceEnum.Direct_Input AndAlso (MessageSourceComboBox.SelectedItem Is Nothing OrElse MessageSourceComboBox.SelectedIndex < 2) Then
                errors &= "Please select the file connection or variable that holds the message" & Environment.NewLine
            End If

            Return errors
        End Function

#End Region

#Region "Form Events"

        Private Sub AdvancedEmailForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                LoadEmailConnectionManagers(String.Empty)
                PriorityComboBox.Properties.Items.AddRange([Enum].GetNames(GetType(Enums.MessagePriority)))
                MessageSourceTypeComboBox.Properties.Items.AddRange([Enum].GetNames(GetType(Enums.MessageSourceEnum)))

                'This should always be after setting up the combo boxes
                LoadTaskSettings()

                Me.TaskNameLabel.Text = "Advanced Email and SMS Task"
                Me.TaskDescriptionLabel.Text = "Configure the properties below to send a rich text / html email or sms message."
                Me.IconPictureBox.Image = My.Resources.AdvancedEmailSMS_small
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub EmailConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailConnectionManagerComboBox.SelectedIndexChanged
            Try
                ' Picking the create item opens the new-connection dialog, and the reloaded list selects the new
                ' connection.
                If Convert.ToString(EmailConnectionManagerComboBox.SelectedItem) = CreateNewEmailConnection AndAlso _connectionService IsNot Nothing Then
                    Dim list As ArrayList = _connectionService.CreateConnection(Constants.EMAIL_CONNECTION_MANAGER)
                    If list IsNot Nothing AndAlso list.Count > 0 Then
                        LoadEmailConnectionManagers(DirectCast(list(0), ConnectionManager).Name)
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub MessageSourceTypeComboBox_EditValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MessageSourceTypeComboBox.EditValueChanged
            Try
                LoadMessageSources(PropertyText(Constants.PROPERTY_MESSAGESOURCE))
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub MessageSourceComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MessageSourceComboBox.SelectedIndexChanged
            Try
                ' The create items: a new file connection, or a new string variable on the task.
                Select Case Convert.ToString(MessageSourceComboBox.SelectedItem)
                    Case CreateLocalFileConnectionManager
                        If _connectionService Is Nothing Then Exit Sub
                        Dim list As ArrayList = _connectionService.CreateConnection("FILE")
                        If list IsNot Nothing AndAlso list.Count > 0 Then LoadMessageSources(DirectCast(list(0), ConnectionManager).Name)
                    Case CreateNewVariable
                        If _variableService Is Nothing Then Exit Sub
                        Dim variable As Variable = _variableService.PromptAndCreateVariable(Me, _taskHost, "Message", "User", GetType(String))
                        If variable IsNot Nothing Then
                            LoadMessageSources(variable.QualifiedName)
                        Else
                            MessageSourceComboBox.SelectedIndex = 0
                        End If
                End Select
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
        End Sub

        Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
            Try
                ShowExpressionsWindow(_taskHost)
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
            Try
                Dim errors As String = ValidateTask()
                ' The dialog stays open for correction while the settings are invalid.
                If errors.Length > 0 Then
                    MessageHandler.ShowMessage(errors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If
                SaveTaskSettings()
                Me.DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

#End Region

#Region "Properties"
        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-advancedemail"
            End Get
            Set(value As String)
                'do nothing
            End Set
        End Property
#End Region
    End Class
End Namespace
