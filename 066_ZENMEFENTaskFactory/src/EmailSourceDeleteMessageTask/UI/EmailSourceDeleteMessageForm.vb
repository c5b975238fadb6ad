' Provides the design-time editor dialog for a task that deletes or moves downloaded email
' messages, editing three task-host properties: the mail connection name, the message IDs variable
' and the destination folder. The constructor stores the task host and design services, and the
' Load handler fills both combo boxes before reading the saved properties back into the controls.
' Choosing a "create new" entry in either combo box calls the SSIS design services and then
' reloads that list with the new item selected. On OK the selections are validated and written
' back to the task host only when no errors are found, and the dialog then closes with an OK
' result.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports DevExpress.XtraEditors
Imports System.Windows.Forms

Namespace EmailSourceDeleteMessageTask.UI
Public Class EmailSourceDeleteMessageForm
    Inherits BaseForm

#Region "Constructor(s)"
    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, _
                    ByVal serviceProvider As IServiceProvider, _
                    ByVal connectionService As IDtsConnectionService, _
                    ByVal variableService As IDtsVariableService)

        ' Any failure while applying the DevExpress skin is swallowed, so the dialog still opens
        ' with the default look.
        ShowLoading("DevExpress.XtraBars", "")
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Try
            IsFreeTask = False
            ' Add any initialization after the InitializeComponent() call.
            _taskHost = taskHost
            ' The same host is also kept as a DtsContainer because PromptAndCreateVariable needs
            ' the container that will own a newly created variable.
            _packageDTS = taskHost
            _connections = connections
            _serviceProvider = serviceProvider
            _connectionService = connectionService
            _variableService = variableService
        Catch exception As Exception
            ' Errors here are shown to the user without rethrowing, so the form still finishes
            ' constructing and hides the loading indicator.
            MessageHandler.ShowErrorMessage(exception.Message, "Error", Me, False)
        End Try
        HideLoading()
    End Sub
#End Region

#Region "Private Member Variables"

    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _noVarSelected As String = String.Empty
    Private _connectionService As IDtsConnectionService
    Private _packageDTS As DtsContainer
    Private _variables As Variables
    Private _variableService As IDtsVariableService
    Private _parentWindow As IWin32Window

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Each property is applied only when it is non-null and non-empty, so an unconfigured task
    ''' keeps the default selections set while the lists were loaded.
    ''' </summary>
    Private Sub LoadTaskSettings()

        'email connection
        If SharedMethods.GetProperty(_taskHost, "MailConnection") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "MailConnection").ToString.Length > 0 Then
                EmailConnectionManagerComboBox.SelectedItem = SharedMethods.GetProperty(_taskHost, "MailConnection")
            End If
        End If

        'message IDs variable
        If SharedMethods.GetProperty(_taskHost, "MessageIDsVariable") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "MessageIDsVariable").ToString.Length > 0 Then
                MessageIdsVariableComboBox.SelectedItem = SharedMethods.GetProperty(_taskHost, "MessageIDsVariable")
            End If
        End If

        'Folder to move messages to
        If SharedMethods.GetProperty(_taskHost, "FolderToMoveMessagesTo") IsNot Nothing Then
            If SharedMethods.GetProperty(_taskHost, "FolderToMoveMessagesTo").ToString.Length > 0 Then
                FolderToMoveMessagesToTextbox.Text = SharedMethods.GetProperty(_taskHost, "FolderToMoveMessagesTo").ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Relies on ValidateTask having passed first; the combo box selections are stored as their
    ''' display strings and the folder text is stored as typed, including an empty string.
    ''' </summary>
    Private Sub SaveTaskSettings()

        SharedMethods.SetValue(_taskHost, "MailConnection", EmailConnectionManagerComboBox.SelectedItem.ToString)
        SharedMethods.SetValue(_taskHost, "MessageIDsVariable", MessageIdsVariableComboBox.SelectedItem.ToString)

        'move/delete
        SharedMethods.SetValue(_taskHost, "FolderToMoveMessagesTo", FolderToMoveMessagesToTextbox.Text)

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' The lists must be filled before LoadTaskSettings, because it restores saved values by
    ''' selecting matching items that must already exist.
    ''' </summary>
    Private Sub EmailSourceDeleteMessageForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadEmailConnectionManagers(String.Empty)
            'Load the variables in the combo boxes
            LoadVariablesIntoComboBox(MessageIdsVariableComboBox, String.Empty, _taskHost.Variables, TypeCode.Object)


            'This should always be after setting up the combo boxes
            LoadTaskSettings()

            'Set the task name and description
            Me.TaskNameLabel.Text = "Email Source Delete or Move Messages Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to delete or move the messages downloaded in Email Source"
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("EmailSource_small"), System.Drawing.Image)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch, with the placeholder at index 0 and the create-new sentinel
    ''' at index 1 ahead of the real connections.
    ''' </summary>
    Protected Sub LoadEmailConnectionManagers(ByVal selectedConnectionManager As String)
        EmailConnectionManagerComboBox.Properties.Items.Clear()
        EmailConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
        EmailConnectionManagerComboBox.Properties.Items.Add("<Create New Email Connection>")
        Dim cService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        For Each item As ConnectionManager In _connections
            If item.CreationName IsNot Nothing Then
                ' Only connections whose creation name contains this text are considered, and each
                ' one is listed only if GetConnection succeeds; any exception silently leaves that
                ' connection out.
                If item.CreationName.Contains("EmailConnectionManager") Then
                    'make sure we have a valid email connection.
                    Try
                        Dim pwConnectionManager As ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager = CType(_connections(item.Name).InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager)
                        Dim ftpClient As IIncomingMailConnection = pwConnectionManager.GetConnection()
                        EmailConnectionManagerComboBox.Properties.Items.Add(item.Name)
                        ' For each listed connection the connection service is also asked to add
                        ' it to the package.
                        Dim x As Boolean = cService.AddConnectionToPackage(item)

                    Catch ex As Exception

                    End Try
                End If
            End If
        Next

        ' Example: after creating a connection named "Mail 1", passing that name selects it; an
        ' empty string selects the placeholder at index 0.
        If selectedConnectionManager.Length > 0 Then
            EmailConnectionManagerComboBox.SelectedItem = selectedConnectionManager
        Else
            EmailConnectionManagerComboBox.SelectedIndex = 0
        End If
    End Sub


    ''' <summary>
    ''' Picking the sentinel opens the SSIS new-connection dialog for this connection type; the
    ''' first returned connection is reloaded into the list and selected. If the dialog is
    ''' cancelled, the sentinel stays selected and ValidateTask rejects it.
    ''' </summary>
    Private Sub EmailConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailConnectionManagerComboBox.SelectedIndexChanged
        Try
            If EmailConnectionManagerComboBox.SelectedItem IsNot Nothing AndAlso EmailConnectionManagerComboBox.SelectedItem.ToString() = "<Create New Email Connection>" Then
                Dim cService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                If cService IsNot Nothing Then
                    Dim list As ArrayList = cService.CreateConnection("EmailConnectionManager")
                    If list IsNot Nothing Then
                        If list.Count > 0 Then
                            Dim connenctionManager As ConnectionManager = TryCast(list(0), ConnectionManager)
                            LoadEmailConnectionManagers(connenctionManager.Name)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ShowExpressionsWindow(_taskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Invalid input only shows a message and leaves the dialog open; settings are saved and
    ''' DialogResult is set only when ValidateTask returns an empty string.
    ''' </summary>
    Private Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        Try
            Dim errors As String = ValidateTask()
            If (errors.Length) > 0 Then
                MessageHandler.ShowMessage(errors, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If
            SaveTaskSettings()
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Collects one message per line, and an empty result means the form is valid. Example: if both
    ''' combo boxes are left on their placeholders, two lines are returned.
    ''' </summary>
    Private Function ValidateTask() As String
        Dim errors As String = String.Empty

        ' Both the placeholder and the create-new sentinel count as no selection.
        If EmailConnectionManagerComboBox.SelectedItem.ToString = SelectConnectionManager OrElse EmailConnectionManagerComboBox.SelectedItem.ToString = "<Create New Email Connection>" Then
            errors &= "Please select a connection manager" & Environment.NewLine
        End If

        If MessageIdsVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
            errors &= "Please select a message id's variable" & Environment.NewLine
        End If

        Return errors

    End Function

    ''' <summary>
    ''' A null selection is ignored so that clearing or reloading the list does not trigger variable
    ''' creation.
    ''' </summary>
    Private Sub MessageIdsVariableComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles MessageIdsVariableComboBox.SelectedIndexChanged
        Try
            If MessageIdsVariableComboBox.SelectedItem Is Nothing Then
                Exit Sub
            ElseIf MessageIdsVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                'create a new variable       
                _variableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                ' Prompts to create a variable of type Object, offering "Messages" in the "User"
                ' namespace. The list is then reloaded and the new variable selected as
                ' "Namespace::Name", for example "User::Messages" if the suggested values are
                ' kept.
                Dim variable As Variable = _variableService.PromptAndCreateVariable(_parentWindow, _packageDTS, _
                                    "Messages", "User", GetType(Object))
                If variable IsNot Nothing Then
                    LoadVariablesIntoComboBox(MessageIdsVariableComboBox, String.Format("{0}::{1}", variable.Namespace, variable.Name), _taskHost.Variables, TypeCode.Object)
                Else
                    ' If the prompt is cancelled, the selection moves back to the first entry, so
                    ' the create-new entry never stays selected.
                    MessageIdsVariableComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub FolderToMoveMessagesToTextbox_TextChanged(sender As Object, e As EventArgs) Handles FolderToMoveMessagesToTextbox.TextChanged
        Try
            ' The hint label is shown whenever the folder text contains a backslash and hidden
            ' otherwise; any exception here is ignored.
            If FolderToMoveMessagesToTextbox.Text.Contains("\") Then
                SlashesLabel.Visible = True
            Else
                SlashesLabel.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Always returns the same fixed help key; the setter ignores assigned values, so the key
    ''' cannot be changed from outside.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-deleteemail"
        End Get
        Set(value As String)
            'do nothing
        End Set
    End Property
#End Region
End Class
End Namespace
