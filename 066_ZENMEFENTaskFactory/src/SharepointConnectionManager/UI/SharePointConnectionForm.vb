' A Windows Forms dialog that edits the SharePoint settings held by an SSIS connection manager.
' Initialize must supply the manager before the form loads. On load, the deployment lookup is
' filled from the enum and the controls are copied from the manager's Properties collection,
' except the two passwords, which come from the inner object. OK runs Validation, asks for
' confirmation when an Online deployment has no https address, then writes the controls back and
' closes with DialogResult.OK. Test Connection builds a separate SharePointConnection from the
' current control values and reports the result of Connect without touching the manager.
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.Enums
Namespace SharepointConnectionManager.UI
Public Class SharePointConnectionForm
    ''' <summary>
    ''' Created with the form and returned by Connection; the test button builds its own instance,
    ''' so testing never changes this one.
    ''' </summary>
    Private _connection As New SharePointConnection
    Private _connectionManager As ConnectionManager
    Private _connections As Connections
    Private serviceProvider As IServiceProvider
    ''' <summary>
    ''' Holds the manager's Name as read during load.
    ''' </summary>
    Private _oldName As String = String.Empty
    Public ReadOnly Property Connection As SharePointConnection
        Get
            Return _connection
        End Get
    End Property
    ''' <summary>
    ''' Must be called before the form is shown. Load reads from the stored connection manager, and
    ''' any error there is reported and saving is turned off.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As IServiceProvider, ByVal connections As Connections)
        ' Stored without checks; load and save both dereference the manager, so a Nothing here
        ' shows up as the load error, which also disables OK.
        Me._connectionManager = connectionManager
        Me.serviceProvider = serviceProvider
        Me._connections = connections
    End Sub
    ''' <summary>
    ''' Writes each control back through the manager's property descriptors. Timeout uses
    ''' Convert.ToInt32, which throws on non-numeric text; OkButton_Click catches that and reports a
    ''' failed save, leaving the dialog open.
    ''' </summary>
    Private Sub SaveToConnectionManager()
        With _connectionManager
            .Properties("Username").SetValue(_connectionManager, UserNameTextbox.Text)
            .Properties("Password").SetValue(_connectionManager, PasswordTextbox.Text)
            .Properties("Timeout").SetValue(_connectionManager, Convert.ToInt32(TimeoutTextbox.Text))
            .Properties("UseProxy").SetValue(_connectionManager, UseProxyCheckbox.Checked)
            .Properties("ProxyHost").SetValue(_connectionManager, ProxyHostTextbox.Text)
            .Properties("ProxyUserName").SetValue(_connectionManager, ProxyUsernameTextbox.Text)
            .Properties("ProxyPassword").SetValue(_connectionManager, ProxyPasswordTextbox.Text)
            .Properties("ServerURL").SetValue(_connectionManager, ServerURLTextbox.Text)
            ' Stores the first column of the selected lookup row, the same value OkButton_Click
            ' compares against Online.
            .Properties("DeploymentType").SetValue(_connectionManager, DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns(0)))
            ' Blank or unparseable port text stores 0 instead of throwing, e.g. "8080" stores 8080
            ' while "80a" or "" stores 0.
            If ProxyPortTextbox.Text.Trim.Length > 0 Then
                Dim portNumber As Integer
                If Int32.TryParse(ProxyPortTextbox.Text, portNumber) Then
                    .Properties("ProxyPort").SetValue(_connectionManager, Convert.ToInt32(ProxyPortTextbox.Text))
                Else
                    .Properties("ProxyPort").SetValue(_connectionManager, 0)
                End If
            Else
                .Properties("ProxyPort").SetValue(_connectionManager, 0)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns an empty string when every check passes, otherwise one newline-terminated message
    ''' per failed check. For example, a blank URL with the proxy ticked and port "abc" yields two
    ''' lines. Proxy fields are checked only while the proxy box is ticked, and timeout is not
    ''' checked here.
    ''' </summary>
    Private Function Validation() As String
        Dim validationString As String = String.Empty
        If ServerURLTextbox.Text.Trim.Length = 0 Then
            validationString += "Enter a server url" & Environment.NewLine
        End If
        If UseProxyCheckbox.Checked Then
            If ProxyHostTextbox.Text.Trim.Length = 0 Then
                validationString += "Enter the proxy host url" & Environment.NewLine
            End If
            If ProxyPortTextbox.Text.Trim.Length = 0 Then
                validationString += "Enter a proxy port" & Environment.NewLine
            Else
                Dim portNumber As Integer
                If Not Int32.TryParse(ProxyPortTextbox.Text, portNumber) Then
                    validationString += "Invalid proxy port" & Environment.NewLine
                End If
            End If
        End If
        Return validationString
    End Function

    'load the connection information from the connection manager
    'if the control needs populated
    Private Sub frmSharepointConnectionSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any exception while filling the lookup or reading the manager disables OK, so a
        ' half-loaded form cannot be saved over the stored values.
        Try
            CommonMethods.LoadComboBoxWithEnum(DeploymentTypeLookupEdit, GetType(SharepointDeploymentType), "Choose Deployment")
            LoadFromConnectionManager()
        Catch ex As Exception
            OkButton.Enabled = False
            MessageHandler.ShowErrorMessage("Could not load the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub LoadFromConnectionManager()
        With _connectionManager
            ' Passwords are read through the inner object's methods rather than the Properties
            ' collection used for the other values.
            Dim conn As SharepointConnectionManager = _connectionManager.InnerObject
            UserNameTextbox.Text = .Properties("Username").GetValue(_connectionManager).ToString
            PasswordTextbox.Text = conn.GetPassword
            TimeoutTextbox.Text = .Properties("Timeout").GetValue(_connectionManager).ToString

            UseProxyCheckbox.Checked = Convert.ToBoolean(.Properties("UseProxy").GetValue(_connectionManager))
            ProxyHostTextbox.Text = .Properties("ProxyHost").GetValue(_connectionManager).ToString
            ProxyPasswordTextbox.Text = conn.GetProxyPassword
            ProxyUsernameTextbox.Text = .Properties("ProxyUserName").GetValue(_connectionManager).ToString
            ProxyPortTextbox.Text = .Properties("ProxyPort").GetValue(_connectionManager).ToString
            ServerURLTextbox.Text = .Properties("ServerURL").GetValue(_connectionManager).ToString
            ' The stored value is cast to the enum so the lookup selects the matching entry.
            DeploymentTypeLookupEdit.EditValue = CType(.Properties("DeploymentType").GetValue(_connectionManager), SharepointDeploymentType)
            _oldName = .Properties("Name").GetValue(_connectionManager).ToString
        End With
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until the text is a 32-bit integer of zero or more. Empty
    ''' text fails TryParse, so clearing the box also cancels.
    ''' </summary>
    Private Sub ProxyPortTextbox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ProxyPortTextbox.Validating
        'validate the value entered
        Dim port As New Integer
        If Not Int32.TryParse(ProxyPortTextbox.Text, port) Then
            e.Cancel = True
        Else
            If port < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub UseProxyCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UseProxyCheckbox.CheckedChanged
        ' The proxy fields are editable only while the box is ticked. This also runs when load
        ' sets Checked to a value different from the current state.
        ProxyGroupControl.Enabled = UseProxyCheckbox.Checked
    End Sub
#Region "Test Server Connection"
    Private Sub frmSharepointConnectionSettings_TestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestConnection.Click
        Try
            Dim connectionToTest As New SharePointConnection
            With connectionToTest
                .ServerURL = ServerURLTextbox.Text
                .ServerPassword = PasswordTextbox.Text
                .ServerTimeout = Convert.ToInt32(TimeoutTextbox.Text)
                .ServerUserName = UserNameTextbox.Text
                .DeploymentType = DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns(0))
                If .DeploymentType = SharepointDeploymentType.Online Then
                    If Not .ServerURL.StartsWith("https") Then
                        If MessageHandler.ShowMessage("You have selected 'Online' deployment and have not specified a secure server address (i.e. https://). Are you sure your online server doesn't use https? Click 'No' to cancel and add https to your Server URL.", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = DialogResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
                If UseProxyCheckbox.Checked Then
                    .UseProxy = True
                    With connectionToTest
                        .ProxyUserName = ProxyUsernameTextbox.Text
                        .ProxyPassword = ProxyPasswordTextbox.Text
                        .ProxyPort = Convert.ToInt32(ProxyPortTextbox.Text)
                        .ProxyServer = ProxyHostTextbox.Text
                    End With
                End If
                ' A false result carries its reason in ConnectionError, which is shown as
                ' information rather than as an error.
                If Not .Connect() Then
                    MessageHandler.ShowMessage(.ConnectionError, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Else
                    MessageHandler.ShowMessage("Connection succeeded", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                End If
            End With
        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex.Message, False, "Error", Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Applies the same rule as the port box: the text must parse as an integer of zero or more.
    ''' </summary>
    Private Sub TimeoutTextbox_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TimeoutTextbox.Validating
        'validate the value entered
        Dim port As New Integer
        If Not Int32.TryParse(TimeoutTextbox.Text, port) Then
            e.Cancel = True
        Else
            If port < 0 Then
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validation messages come first, then the https confirmation, then the save. DialogResult is
    ''' set only after SaveToConnectionManager returns, so a conversion error during save leaves the
    ''' dialog open with a message.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try
            Dim val As String = Validation()
            If val.Length > 0 Then
                MessageHandler.ShowMessage(val, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                If CType(DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns(0)), SharepointDeploymentType) = SharepointDeploymentType.Online Then
                    If Not ServerURLTextbox.Text.StartsWith("https") Then
                        If MessageHandler.ShowMessage("You have selected 'Online' deployment and have not specified a secure server address (i.e. https://). Are you sure your online server doesn't use https? Click 'No' to cancel and add https to your Server URL. Click 'Yes' to ignore and save.", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing) = DialogResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
                SaveToConnectionManager()
                ' Setting DialogResult on a modally shown form closes it and reports OK to the
                ' caller.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not save the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try

    End Sub
End Class
End Namespace
