' Editor dialog for a task that deletes or moves downloaded email messages. The constructor stores
' the TaskHost, its connections and the designer service provider. Load then fills the connection
' and variable lists, and only after that copies the three saved task properties into the
' controls. Picking a "create" entry in either combo box opens the matching designer service and
' rebuilds that list with the new item selected. Values go back to the TaskHost only when OK
' passes ValidateForm.
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.EmailConnectionManager
Imports ZENMEFEN.TaskFactory.SharedMethods

Namespace EmailSourceDeleteMessageTask.UI
Public Class EmailSourceDeleteMessageForm
    Inherits BaseForm
#Region "Global Variables"
    Private mTaskHost As TaskHost
    Private mConnections As Connections
    Private mServiceProvider As IServiceProvider
    Private mConnectionString As String = String.Empty
    Private mConnectionService As Design.IDtsConnectionService
    ''' <summary>
    ''' Holds the same object as mTaskHost, since a TaskHost is a DtsContainer. It is passed as the
    ''' owning container when a new variable is created.
    ''' </summary>
    Private dtsContainer As DtsContainer
    Private vars As Variables

#End Region

    Private mDtsVariableService As Design.IDtsVariableService
    Private parentWindow As System.Windows.Forms.IWin32Window
    ''' <summary>
    ''' The getter always returns a fixed help key, and the setter discards any value assigned.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-deleteemail"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

#Region "Private Methods"

    ''' <summary>
    ''' Each saved property is applied only when it is non-null and non-empty, so an unset property
    ''' leaves the default selection made during Load. Load calls this after both lists are filled,
    ''' so the saved names are set against populated lists.
    ''' </summary>
    Private Sub LoadPackageProperties()
        ' Load Data
        If GetProperty(mTaskHost, "MailConnection") IsNot Nothing AndAlso GetProperty(mTaskHost, "MailConnection").ToString.Length > 0 Then
            Me.EmailConnectionManagerComboBox.SelectedItem = GetProperty(mTaskHost, "MailConnection")
        End If
        If GetProperty(mTaskHost, "MessageIDsVariable") IsNot Nothing AndAlso GetProperty(mTaskHost, "MessageIDsVariable").ToString.Length > 0 Then
            Me.MessageIdsVariableComboBox.SelectedItem = GetProperty(mTaskHost, "MessageIDsVariable")
        End If
        If GetProperty(mTaskHost, "FolderToMoveMessagesTo") IsNot Nothing AndAlso GetProperty(mTaskHost, "FolderToMoveMessagesTo").ToString.Length > 0 Then
            Me.FolderToMoveMessagesToTextbox.Text = GetProperty(mTaskHost, "FolderToMoveMessagesTo").ToString
        End If

    End Sub
    ''' <summary>
    ''' Writes the combo texts and the folder text to the task. It is called only from
    ''' OKButton_Click after validation. A combo with no selection would throw on ToString, and the
    ''' OK handler reports that error.
    ''' </summary>
    Private Sub SaveTaskValues()
        SetValue(mTaskHost, "MailConnection", Me.EmailConnectionManagerComboBox.SelectedItem.ToString)
        SetValue(mTaskHost, "MessageIDsVariable", Me.MessageIdsVariableComboBox.SelectedItem.ToString)
        SetValue(mTaskHost, "FolderToMoveMessagesTo", Me.FolderToMoveMessagesToTextbox.Text)
    End Sub

#End Region

#Region "Public Methods"
    Public Sub New(ByVal taskHost As TaskHost, _
                   ByVal connections As Connections, _
                   ByVal serviceProvider As IServiceProvider, _
                   ByVal connectionService As Design.IDtsConnectionService, _
                   ByVal variableService As Design.IDtsVariableService)

        ' The loading indicator stays up for the whole constructor and is hidden at its end, even
        ' when an assignment fails.
        ShowLoading("DevExpress.XtraBars", "")

        ' Skin setup errors are swallowed so the editor still opens with default styling.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        Me.InitializeComponent()
        Try
            Me.IsFreeTask = False
            Me.mTaskHost = taskHost
            Me.mConnections = connections
            Me.mServiceProvider = serviceProvider
            Me.mConnectionService = connectionService
            Me.mDtsVariableService = variableService
            Me.dtsContainer = taskHost

        Catch error_ As Exception
            ShowErrorMessage(error_.Message, "Error", Me, False)
        End Try
        HideLoading()
    End Sub

#End Region

#Region "Loading"

    ''' <summary>
    ''' Order matters: filling the lists selects their defaults, and LoadPackageProperties then
    ''' overrides them with the stored values. Any exception in these steps is shown as a message
    ''' rather than closing the form.
    ''' </summary>
    Private Sub EmailSourceDeleteMessageForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            'Load Connections 
            Me.LoadEmailConnectionManagers(String.Empty)

            'Load Variables 
            LoadVariablesIntoComboBox(Me.MessageIdsVariableComboBox, String.Empty, Me.mTaskHost.Variables, TypeCode.Object)

            LoadPackageProperties()
            TaskNameLabel.Text = "Email Source Delete or Move Messages Task"
            TaskDescriptionLabel.Text = "Configure the properties below to delete or move the messages downloaded in Email Source"

            IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("EmailSource_small"), System.Drawing.Image)

        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list from scratch. Index 0 is the SelectConnectionManager placeholder and index
    ''' 1 is the create entry, followed by qualifying managers. For example, with two email managers
    ''' where one's GetConnection throws, the list ends with three items. An empty name selects
    ''' index 0, the placeholder.
    ''' </summary>
    Protected Sub LoadEmailConnectionManagers(ByVal selectedConnectionManager As String)

        EmailConnectionManagerComboBox.Properties.Items.Clear()
        EmailConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
        EmailConnectionManagerComboBox.Properties.Items.Add("<Create New Email Connection>")

        Dim connectionService As Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Design.IDtsConnectionService)), Design.IDtsConnectionService)
        For Each connMngr As ConnectionManager In mConnections
            ' Only managers whose CreationName contains "EmailConnectionManager" are considered; a
            ' null CreationName is skipped.
            If (connMngr.CreationName IsNot Nothing AndAlso connMngr.CreationName.Contains("EmailConnectionManager")) Then
                Try
                    'Test Connection 
                    Dim thisConnection As IIncomingMailConnection = CType(CType(mConnections(connMngr.Name).InnerObject, EmailConnectionManager.EmailConnectionManager).GetConnection(), IIncomingMailConnection)
                    EmailConnectionManagerComboBox.Properties.Items.Add(connMngr.Name)
                    ' Each listed manager is also passed to the connection service's
                    ' AddConnectionToPackage.
                    connectionService.AddConnectionToPackage(connMngr)
                Catch

                End Try

            End If
        Next

        ' Select Item
        If selectedConnectionManager.Length > 0 Then
            Me.EmailConnectionManagerComboBox.SelectedItem = selectedConnectionManager
        Else
            EmailConnectionManagerComboBox.SelectedIndex = 0
        End If
    End Sub

#End Region

#Region "Style Changes"

    ''' <summary>
    ''' Choosing the create entry opens the designer's new-connection dialog, and the first returned
    ''' manager's name is reselected after the reload. If the dialog returns nothing, the combo
    ''' stays on the create entry, which ValidateForm rejects.
    ''' </summary>
    Private Sub EmailConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EmailConnectionManagerComboBox.SelectedIndexChanged
        Try
            If Me.EmailConnectionManagerComboBox.SelectedItem IsNot Nothing AndAlso Me.EmailConnectionManagerComboBox.SelectedItem.ToString = "<Create New Email Connection>" Then
                Dim connectionService As Design.IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(Design.IDtsConnectionService)), Design.IDtsConnectionService)
                If connectionService IsNot Nothing Then
                    Dim listOfConnections As ArrayList = connectionService.CreateConnection("EmailConnectionManager")
                    If listOfConnections IsNot Nothing AndAlso listOfConnections.Count > 0 Then
                        Dim newConnectionManager As ConnectionManager = TryCast(listOfConnections(0), ConnectionManager)
                        Me.LoadEmailConnectionManagers(newConnectionManager.Name)
                    End If
                End If
            End If
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub
#End Region

#Region "Ok / Cancel"

    Private Sub ExpressionsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExpressionsButton.Click
        Try
            ShowExpressionsWindow(mTaskHost)
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog result is set to OK only when validation returns an empty string. Otherwise the
    ''' problems are shown and the form stays open for correction.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        Try
            Dim validationText As String = ValidateForm()
            If validationText.Length > 0 Then
                ShowMessage(validationText, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                SaveTaskValues()
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

#End Region

#Region "Validation"

    ''' <summary>
    ''' Builds one line per problem, and an empty result means the form is valid. For example,
    ''' leaving the connection on its placeholder and the variable on SelectNewVariable yields two
    ''' lines, and the OK handler shows both in one box.
    ''' </summary>
    Private Function ValidateForm() As String
        ' Setup Message Box result
        Dim resultText As String = String.Empty
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' CONNECTION MANAGER
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If EmailConnectionManagerComboBox.SelectedItem.ToString = SelectConnectionManager OrElse EmailConnectionManagerComboBox.SelectedItem.ToString = "<Create New Email Connection>" Then
            resultText &= "Please select a connection manager" & Environment.NewLine
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' VARIABLE SAVE TO
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If MessageIdsVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
            resultText &= "Please select a message id's variable" & Environment.NewLine
        End If


        Return resultText
    End Function
#End Region

    ''' <summary>
    ''' Choosing CreateNewVariable prompts for a new Object variable, suggested as "Messages" in the
    ''' "User" namespace. On success the list is reloaded with "Namespace::Name" selected. On cancel
    ''' the combo falls back to index 0.
    ''' </summary>
    Private Sub MessageIdsVariableComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MessageIdsVariableComboBox.SelectedIndexChanged
        Try
            ' Returns before calling ToString when no item is selected.
            If MessageIdsVariableComboBox.SelectedItem Is Nothing Then Return
            If MessageIdsVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                ' The variable service is fetched again from the service provider, replacing the
                ' one passed to the constructor.
                mDtsVariableService = TryCast(mServiceProvider.GetService(GetType(Design.IDtsVariableService)), Design.IDtsVariableService)

                Dim newVar As Variable = mDtsVariableService.PromptAndCreateVariable(parentWindow, dtsContainer, "Messages", "User", GetType(Object))
                If newVar IsNot Nothing Then
                    LoadVariablesIntoComboBox(Me.MessageIdsVariableComboBox, String.Format("{0}::{1}", newVar.Namespace, newVar.Name), Me.mTaskHost.Variables, TypeCode.Object)
                Else
                    Me.MessageIdsVariableComboBox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' SlashesLabel is shown whenever the folder text contains a backslash and hidden otherwise.
    ''' This runs on each keystroke, and any error here is ignored.
    ''' </summary>
    Private Sub FolderToMoveMessagesToTextbox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles FolderToMoveMessagesToTextbox.TextChanged
        Try
            If Me.FolderToMoveMessagesToTextbox.Text.Contains("\") Then
                Me.SlashesLabel.Visible = True
            Else
                Me.SlashesLabel.Visible = False
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
