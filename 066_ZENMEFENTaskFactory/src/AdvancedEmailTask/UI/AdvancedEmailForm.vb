Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedEmailTask.UI
    ''' <summary>
    ''' Editor of the Advanced Email and SMS task's properties: the mail connection, the addresses, subject, priority,
    ''' the message (typed in, or read from a file connection or a variable), attachments and the log file.
    ''' </summary>
    Public Class AdvancedEmailForm
        Inherits BaseForm

        Private ReadOnly _taskHost As TaskHost

        Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections)
            ShowLoading("DevExpress.XtraBars", "")
            InitializeComponent()
            Try
                _taskHost = taskHost
                ' The mail connections the task can send through: the package's email connection managers.
                For Each item As ConnectionManager In connections
                    If item.CreationName IsNot Nothing AndAlso item.CreationName.Contains("EmailConnectionManager") Then
                        MailConnectionComboBox.Properties.Items.Add(item.Name)
                    End If
                Next
                PriorityComboBox.Properties.Items.AddRange([Enum].GetNames(GetType(Enums.MessagePriority)))
                MessageSourceTypeComboBox.Properties.Items.AddRange([Enum].GetNames(GetType(Enums.MessageSourceEnum)))
                LoadTaskSettings()
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
            HideLoading()
        End Sub

        Private Function PropertyText(ByVal name As String) As String
            Dim value = SharedMethods.GetProperty(_taskHost, name)
            Return If(value Is Nothing, String.Empty, value.ToString())
        End Function

        Private Sub LoadTaskSettings()
            MailConnectionComboBox.EditValue = PropertyText("MailConnection")
            SendToTextbox.Text = PropertyText("SendTo")
            SendFromTextbox.Text = PropertyText("SendFrom")
            SendToCCTextbox.Text = PropertyText("SendToCC")
            SendToBCCTextbox.Text = PropertyText("SendToBCC")
            SubjectTextbox.Text = PropertyText("Subject")
            PriorityComboBox.EditValue = [Enum].GetName(GetType(Enums.MessagePriority), Convert.ToInt32(SharedMethods.GetProperty(_taskHost, "Priority")))
            MessageSourceTypeComboBox.EditValue = [Enum].GetName(GetType(Enums.MessageSourceEnum), Convert.ToInt32(SharedMethods.GetProperty(_taskHost, "MessageSourceType")))
            MessageSourceTextbox.Text = PropertyText("MessageSource")
            MessageTextbox.Text = PropertyText("Message")
            UsePlainTextCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "UsePlainText"))
            PlainTextMessageTextbox.Text = PropertyText("PlainTextMessage")
            AttachmentsTextbox.Text = PropertyText("Attachments")
            LogFilePathTextbox.Text = PropertyText("LogFilePath")
        End Sub

        Private Sub SaveTaskSettings()
            SharedMethods.SetValue(_taskHost, "MailConnection", Convert.ToString(MailConnectionComboBox.EditValue))
            SharedMethods.SetValue(_taskHost, "SendTo", SendToTextbox.Text)
            SharedMethods.SetValue(_taskHost, "SendFrom", SendFromTextbox.Text)
            SharedMethods.SetValue(_taskHost, "SendToCC", SendToCCTextbox.Text)
            SharedMethods.SetValue(_taskHost, "SendToBCC", SendToBCCTextbox.Text)
            SharedMethods.SetValue(_taskHost, "Subject", SubjectTextbox.Text)
            SharedMethods.SetValue(_taskHost, "Priority", [Enum].Parse(GetType(Enums.MessagePriority), Convert.ToString(PriorityComboBox.EditValue)))
            SharedMethods.SetValue(_taskHost, "MessageSourceType", [Enum].Parse(GetType(Enums.MessageSourceEnum), Convert.ToString(MessageSourceTypeComboBox.EditValue)))
            SharedMethods.SetValue(_taskHost, "MessageSource", MessageSourceTextbox.Text)
            SharedMethods.SetValue(_taskHost, "Message", MessageTextbox.Text)
            SharedMethods.SetValue(_taskHost, "UsePlainText", UsePlainTextCheckbox.Checked)
            SharedMethods.SetValue(_taskHost, "PlainTextMessage", PlainTextMessageTextbox.Text)
            SharedMethods.SetValue(_taskHost, "Attachments", AttachmentsTextbox.Text)
            SharedMethods.SetValue(_taskHost, "LogFilePath", LogFilePathTextbox.Text)
        End Sub

        Private Sub AdvancedEmailForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
            TaskNameLabel.Text = "Advanced Email and SMS Task"
            TaskDescriptionLabel.Text = "Configure the properties below to send a rich text / html email or sms message."
            IconPictureBox.Image = My.Resources.AdvancedEmailSMS_small
        End Sub

        Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveButton.Click
            Try
                SaveTaskSettings()
                Me.DialogResult = DialogResult.OK
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-advancedemail"
            End Get
            Set(ByVal value As String)
            End Set
        End Property
    End Class
End Namespace
