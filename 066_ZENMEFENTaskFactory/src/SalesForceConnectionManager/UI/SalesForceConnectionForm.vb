' Edits a Salesforce connection manager's settings at design time and can try a login with them.
' Initialize must run before the form loads, because the Load handler reads the stored connection
' manager to fill the authorization-scheme lookup and every control. OK validates the fields,
' writes every control back into the connection manager's properties and closes with
' DialogResult.OK. Test Login runs the same validation, then builds a separate
' SalesForceConnection from the controls without saving anything. The Validating handlers keep the
' numeric boxes parseable, and the proxy checkbox enables or disables the proxy group.
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.SalesForceConnectionManager

Namespace SalesForceConnectionManager.UI
Public Class SalesForceConnectionForm

    ''' <summary>
    ''' Set by Initialize; SetDialogState reads it and SaveCurrentConnectionManager writes to it
    ''' through its named Properties collection.
    ''' </summary>
    Private _connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _connectionName As String = String.Empty

    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As IServiceProvider, ByVal connections As Connections)
        _connectionManager = connectionManager
        _serviceProvider = serviceProvider
        _connections = connections
        ' The authorization scheme picker and its label are hidden whenever IsNet45Installed
        ' returns True. The same flag is passed to the SalesForceConnection built by Test Login.
        AuthSchemeLabel.Visible = Not ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed()
        ProxyAuthorizationSchemeLookupEdit.Visible = Not ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed()
    End Sub

    Private Sub TestLoginButton_Click(sender As Object, e As EventArgs) Handles TestLoginButton.Click


        Try
            Dim msg = GetValidationMessage()
            If msg.Length > 0 Then
                MessageHandler.ShowMessage(msg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else

                ' If everything sucessful, connect
                Dim test As New SalesForceConnection(ZENMEFEN.TaskFactory.SharedMethods.IsNet45Installed())
                test.UserName = UsernameTextbox.Text
                test.Password = PasswordTextbox.Text
                ' GetValidationMessage does not check the timeout, so a non-numeric value throws
                ' here and the Catch below reports it as a failed login.
                test.Timeout = Convert.ToInt32(TimeoutTextbox.Text)

                ' The server URL is taken only from a selected list item; when nothing is
                ' selected, the connection keeps its own default URL.
                If Not ServerURLTextbox.SelectedItem Is Nothing Then
                    test.ServerURL = ServerURLTextbox.SelectedItem.ToString()
                End If

                ' Proxy settings are copied only when the box is checked. Validation has already
                ' ensured the host is non-empty and the port parses, so the port conversion does
                ' not fail.
                If UseProxyCheckbox.Checked Then
                    test.UseProxy = True
                    test.ProxyHost = ProxyHostTextbox.Text
                    test.ProxyPassword = ProxyPasswordTextbox.Text
                    test.ProxyPort = Convert.ToInt32(ProxyPortTextbox.Text)
                    test.ProxyUserName = ProxyUsernameTextbox.Text
                    test.ProxyDomain = ProxyDomainTextbox.Text
                    test.ProxyAuthorizationScheme = CType(ProxyAuthorizationSchemeLookupEdit.EditValue, GarbeNix.Common.Wrappers.AuthorizationScheme)
                End If

                ' Connect reports failure by throwing, so reaching the next line means the login
                ' worked.
                test.Connect()

                Dim result As DialogResult = MessageHandler.ShowMessage("Connected successfully!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If


        Catch ex As Exception
            ' An HTML response means the URL answered with a web page rather than the web service,
            ' so a hint about the Server URL is shown instead of the raw message.
            If (ex.Message.Contains("Client found response content type of 'text/html; charset=UTF-8'")) Then
                MessageHandler.ShowMessage("Could not login. Please verify the Server Url in the Advanced tab is pointing to a valid salesforce.com web service", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                MessageHandler.ShowMessage("Could not login. Error was : " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the box until the text is an integer of zero or more. For example,
    ''' "abc" and "-5" are rejected, while "0" is accepted.
    ''' </summary>
    Private Sub TimeoutTextbox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TimeoutTextbox.Validating
        Dim timeout As Integer = 0
        If Not Integer.TryParse(TimeoutTextbox.Text, timeout) Then
            e.Cancel = True
        Else
            ' if not a positive integer, cancel
            If timeout < 0 Then e.Cancel = True
        End If

    End Sub

    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        Try
            Dim msg = GetValidationMessage()
            If msg.Length > 0 Then
                MessageHandler.ShowMessage(msg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else

                ' The dialog result is set only after the save succeeds; if the save throws, the
                ' dialog stays open and shows the error.
                SaveCurrentConnectionManager()

                DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not save the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes every setting regardless of the proxy checkbox, so the proxy fields are stored even
    ''' when UseProxy is False. A non-numeric timeout throws here and is caught by OkButton_Click.
    ''' </summary>
    Private Sub SaveCurrentConnectionManager()
        With _connectionManager
            .Properties("Username").SetValue(_connectionManager, UsernameTextbox.Text)
            .Properties("Password").SetValue(_connectionManager, PasswordTextbox.Text)
            .Properties("Timeout").SetValue(_connectionManager, Convert.ToInt32(TimeoutTextbox.Text))
            .Properties("UseProxy").SetValue(_connectionManager, UseProxyCheckbox.Checked)
            .Properties("ProxyHost").SetValue(_connectionManager, ProxyHostTextbox.Text)
            .Properties("ProxyUserName").SetValue(_connectionManager, ProxyUsernameTextbox.Text)
            .Properties("ProxyPassword").SetValue(_connectionManager, ProxyPasswordTextbox.Text)
            .Properties("ProxyDomain").SetValue(_connectionManager, ProxyDomainTextbox.Text)
            .Properties("ProxyAuthorizationScheme").SetValue(_connectionManager, ProxyAuthorizationSchemeLookupEdit.EditValue)
            .Properties("ReuseConnectionAcrossAllTasks").SetValue(_connectionManager, ReuseSameConnectionCheckbox.Checked)

            ' With no list item selected, the stored ServerURL becomes an empty string.
            If Not ServerURLTextbox.SelectedItem Is Nothing Then
                .Properties("ServerURL").SetValue(_connectionManager, ServerURLTextbox.SelectedItem.ToString())
            Else
                .Properties("ServerURL").SetValue(_connectionManager, String.Empty)
            End If

            ' A blank or unparseable port is stored as 0. For example, "8080" is stored as 8080,
            ' while "" and "abc" are both stored as 0.
            If (ProxyPortTextbox.Text.Trim.Length > 0) Then
                Dim proxyPort As Integer
                If Integer.TryParse(ProxyPortTextbox.Text, proxyPort) Then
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
    ''' Returns one line per problem, each ending in a newline; an empty string means the form is
    ''' valid. For example, a blank user name with the proxy checked, host "h" and port "x" gives
    ''' "Enter a user name" and "Invalid proxy port".
    ''' </summary>
    Private Function GetValidationMessage() As String
        Dim msg = String.Empty

        ' validate common elements
        If UsernameTextbox.Text.Trim.Length = 0 Then
            msg += "Enter a user name" & Environment.NewLine
        End If
        If PasswordTextbox.Text.Trim.Length = 0 Then
            msg += "Enter a password" + Environment.NewLine
        End If

        ' if a proxy is being used, validate the proxy host and port
        If UseProxyCheckbox.Checked Then
            If ProxyHostTextbox.Text.Trim.Length = 0 Then
                msg += "Enter the proxy host url" + Environment.NewLine
            End If
            If ProxyPortTextbox.Text.Trim.Length = 0 Then
                msg += "Enter a proxy port" + Environment.NewLine
            Else
                Dim proxyPort As Integer
                If Not Integer.TryParse(ProxyPortTextbox.Text, proxyPort) Then
                    msg += "Invalid proxy port" + Environment.NewLine
                End If
            End If

        End If
        Return msg
    End Function

    ''' <summary>
    ''' Any exception while loading is swallowed, so a failing property read leaves that control and
    ''' all later ones unfilled.
    ''' </summary>
    Private Sub SalesForceConnectionForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LoadAuthSchemesInEdit()
            SetDialogState()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The lookup stores the enum value as EditValue through ValueMember and shows only the Text
    ''' column. Test Login casts that EditValue to the scheme, and the save writes it straight into
    ''' the property.
    ''' </summary>
    Private Sub LoadAuthSchemesInEdit()
        Dim authSchemeList = New List(Of ListItem) From {
            New ListItem("Basic", GarbeNix.Common.Wrappers.AuthorizationScheme.Basic),
            New ListItem("Digest", GarbeNix.Common.Wrappers.AuthorizationScheme.Digest),
            New ListItem("Negotiate", GarbeNix.Common.Wrappers.AuthorizationScheme.Negotiate),
            New ListItem("None", GarbeNix.Common.Wrappers.AuthorizationScheme.None),
            New ListItem("Ntlm", GarbeNix.Common.Wrappers.AuthorizationScheme.Ntlm),
            New ListItem("Proprietary", GarbeNix.Common.Wrappers.AuthorizationScheme.Proprietary)
        }

        ' Column 0 is hidden and column 1 gets the caption, so the order of these two Add calls
        ' matters.
        ProxyAuthorizationSchemeLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
        ProxyAuthorizationSchemeLookupEdit.Properties.Columns(0).Visible = False
        ProxyAuthorizationSchemeLookupEdit.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
        ProxyAuthorizationSchemeLookupEdit.Properties.Columns(1).Caption = "Select Authorization Scheme"
        ProxyAuthorizationSchemeLookupEdit.Properties.DisplayMember = "Text"
        ProxyAuthorizationSchemeLookupEdit.Properties.ValueMember = "Value"
        ProxyAuthorizationSchemeLookupEdit.Properties.DataSource = authSchemeList

    End Sub

    Private Sub SetDialogState()
        With _connectionManager
            ' The two passwords are read through the inner object's GetPassword and
            ' GetProxyPassword, not through Properties like the other fields.
            Dim cm As ISalesForceConnectionManager = CType(_connectionManager.InnerObject, ISalesForceConnectionManager)

            ' Each read calls ToString on the property value, so a Nothing value throws, and the
            ' Load handler swallows the exception.
            UsernameTextbox.Text = .Properties("Username").GetValue(_connectionManager).ToString
            PasswordTextbox.Text = cm.GetPassword()
            TimeoutTextbox.Text = .Properties("Timeout").GetValue(_connectionManager).ToString
            UseProxyCheckbox.Checked = Convert.ToBoolean(.Properties("UseProxy").GetValue(_connectionManager))
            ProxyHostTextbox.Text = .Properties("ProxyHost").GetValue(_connectionManager).ToString
            ProxyPasswordTextbox.Text = cm.GetProxyPassword()
            ProxyUsernameTextbox.Text = .Properties("ProxyUserName").GetValue(_connectionManager).ToString
            ProxyPortTextbox.Text = .Properties("ProxyPort").GetValue(_connectionManager).ToString
            ProxyDomainTextbox.Text = .Properties("ProxyDomain").GetValue(_connectionManager).ToString
            ServerURLTextbox.Text = .Properties("ServerURL").GetValue(_connectionManager).ToString
            ReuseSameConnectionCheckbox.Checked = Convert.ToBoolean(.Properties("ReuseConnectionAcrossAllTasks").GetValue(_connectionManager))
            ' Assigning the enum value makes the lookup select the row whose Value matches it.
            ProxyAuthorizationSchemeLookupEdit.EditValue = CType(.Properties("ProxyAuthorizationScheme").GetValue(_connectionManager), GarbeNix.Common.Wrappers.AuthorizationScheme)
            _connectionName = .Properties("Name").GetValue(_connectionManager).ToString
        End With
    End Sub

    ''' <summary>
    ''' Uses the same rule as the timeout box: an integer of zero or more is required before focus
    ''' can leave.
    ''' </summary>
    Private Sub ProxyPortTextbox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ProxyPortTextbox.Validating
        Dim proxyPort As Integer = 0
        If Not Integer.TryParse(ProxyPortTextbox.Text, proxyPort) Then
            e.Cancel = True
        Else
            ' if not a positive integer, cancel
            If proxyPort < 0 Then e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The proxy controls can be edited only while a proxy is in use; SetDialogState triggers this
    ''' handler when it restores the checkbox.
    ''' </summary>
    Private Sub UseProxyCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles UseProxyCheckbox.CheckedChanged
        ProxyGroupControl.Enabled = UseProxyCheckbox.Checked
    End Sub

End Class
End Namespace
