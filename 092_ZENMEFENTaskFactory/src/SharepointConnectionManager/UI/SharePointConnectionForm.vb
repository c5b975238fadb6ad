' Dialog for editing the settings of an SSIS connection manager that connects to SharePoint. The
' host must call Initialize before showing the form, because Load reads every field from that
' connection manager's named properties. The two passwords come instead from its inner
' SharepointConnectionManager object. Test Connection tries the entered values on a separate
' SharePointConnection and leaves the connection manager unchanged. OK validates the fields, may
' ask the user to confirm a non-https Online URL, then writes each field back under the same
' property names and closes the dialog with DialogResult.OK.
#Region " Imports "

Imports Microsoft.SqlServer.Dts.Runtime
Imports DevExpress
Imports DevExpress.XtraEditors
Imports System.ComponentModel

#End Region

Namespace SharepointConnectionManager.UI
Public Class SharePointConnectionForm
#Region " Members "

    Private mConnection As New ZENMEFEN.TaskFactory.SharePointConnection
    Private mConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections
    Private mServiceProvider As System.IServiceProvider

    Private mConnectionName As String = String.Empty

#End Region

#Region " Properties "

    Public ReadOnly Property Connection() As ZENMEFEN.TaskFactory.SharePointConnection
        Get
            Return (mConnection)
        End Get
    End Property

#End Region

#Region " Constructor "

    Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Only stores the references; it must run before the form loads, since the Load handler and
    ''' SavePropertiesToConnectionManager dereference mConnectionManager without a null check.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal serviceProvider As System.IServiceProvider, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections)


        mConnectionManager = connectionManager
        mServiceProvider = serviceProvider
        mConnections = connections

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Writes each control back under the property name that LoadPropertiesFromConnectionManager
    ''' reads it from, so a renamed property must change in both places. Convert.ToInt32 on the
    ''' timeout throws on non-numeric text, and OkButton_Click catches and reports that exception.
    ''' </summary>
    Private Sub SavePropertiesToConnectionManager()

        With mConnectionManager
            .Properties("Username").SetValue(mConnectionManager, Me.UserNameTextbox.Text)
            .Properties("Password").SetValue(mConnectionManager, Me.PasswordTextbox.Text)
            .Properties("Timeout").SetValue(mConnectionManager, Convert.ToInt32(Me.TimeoutTextbox.Text))
            .Properties("UseProxy").SetValue(mConnectionManager, Me.UseProxyCheckbox.Checked)
            .Properties("ProxyHost").SetValue(mConnectionManager, Me.ProxyHostTextbox.Text)
            .Properties("ProxyUserName").SetValue(mConnectionManager, Me.ProxyUsernameTextbox.Text)
            .Properties("ProxyPassword").SetValue(mConnectionManager, Me.ProxyPasswordTextbox.Text)
            .Properties("ServerURL").SetValue(mConnectionManager, Me.ServerURLTextbox.Text)
            ' The stored deployment type is the value in the first column of the selected lookup
            ' row, read the same way in TestConnection_Click and OkButton_Click.
            .Properties("DeploymentType").SetValue(mConnectionManager, DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns(0)))

            ' The proxy port is always written. Blank or non-numeric text stores 0: "8080" saves
            ' 8080, while "" or "abc" saves 0.
            If Me.ProxyPortTextbox.Text.Trim.Length > 0 Then
                Dim port As Integer = 0
                If Integer.TryParse(Me.ProxyPortTextbox.Text, port) = True Then
                    .Properties("ProxyPort").SetValue(mConnectionManager, Convert.ToInt32(Me.ProxyPortTextbox.Text))
                Else
                    .Properties("ProxyPort").SetValue(mConnectionManager, 0)
                End If
            Else
                .Properties("ProxyPort").SetValue(mConnectionManager, 0)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Collects one line per problem and returns the lines together, so an empty string means the
    ''' form is valid. The proxy host and port are checked only while UseProxy is ticked, so stale
    ''' proxy values never block saving.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim result As String = String.Empty

        If Me.ServerURLTextbox.Text.Trim.Length = 0 Then
            result = result & "Enter a server url" & Environment.NewLine
        End If

        If Me.UseProxyCheckbox.Checked Then
            If Me.ProxyHostTextbox.Text.Trim.Length = 0 Then
                result = result & "Enter the proxy host url" & Environment.NewLine
            End If

            If Me.ProxyPortTextbox.Text.Trim.Length = 0 Then
                result = result & "Enter a proxy port" & Environment.NewLine
            Else
                Dim port As Integer = 0
                If Integer.TryParse(Me.ProxyPortTextbox.Text, port) = False Then
                    result = result & "Invalid proxy port" & Environment.NewLine
                End If

            End If

        End If

        Return (result)

    End Function

#End Region

#Region " Form Events "

    ''' <summary>
    ''' The deployment combo must be filled before LoadPropertiesFromConnectionManager sets its
    ''' EditValue. Any exception here is reported and saving is turned off, so fields left blank by
    ''' the failed load cannot overwrite the stored settings.
    ''' </summary>
    Private Sub SalesForceConnectionForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            CommonMethods.LoadComboBoxWithEnum(Me.DeploymentTypeLookupEdit, GetType(Enums.SharepointDeploymentType), "Choose Deployment")
            LoadPropertiesFromConnectionManager()

        Catch ex As Exception
            Me.OkButton.Enabled = False
            MessageHandler.ShowErrorMessage("Could not load the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Reads the passwords through GetPassword and GetProxyPassword on the inner object rather than
    ''' through Properties. Any missing property or null value throws here and is handled by the
    ''' Load handler.
    ''' </summary>
    Private Sub LoadPropertiesFromConnectionManager()

        With mConnectionManager
            ' InnerObject must be a SharepointConnectionManager; any other type makes CType throw,
            ' and the Load handler reports the error.
            Dim connManager As SharepointConnectionManager = CType(mConnectionManager.InnerObject, SharepointConnectionManager)
            Me.UserNameTextbox.Text = .Properties("Username").GetValue(mConnectionManager).ToString
            Me.PasswordTextbox.Text = connManager.GetPassword()
            Me.TimeoutTextbox.Text = .Properties("Timeout").GetValue(mConnectionManager).ToString
            Me.UseProxyCheckbox.Checked = Convert.ToBoolean(.Properties("UseProxy").GetValue(mConnectionManager))
            Me.ProxyHostTextbox.Text = .Properties("ProxyHost").GetValue(mConnectionManager).ToString
            Me.ProxyPasswordTextbox.Text = connManager.GetProxyPassword
            Me.ProxyUsernameTextbox.Text = .Properties("ProxyUserName").GetValue(mConnectionManager).ToString
            Me.ProxyPortTextbox.Text = .Properties("ProxyPort").GetValue(mConnectionManager).ToString
            Me.ServerURLTextbox.Text = .Properties("ServerURL").GetValue(mConnectionManager).ToString
            ' The combo must already hold the enum items for this value to select a row, which is
            ' why the Load handler fills it first.
            Me.DeploymentTypeLookupEdit.EditValue = CType(.Properties("DeploymentType").GetValue(mConnectionManager), Enums.SharepointDeploymentType)
            mConnectionName = .Properties("Name").GetValue(mConnectionManager).ToString
        End With

    End Sub
    ''' <summary>
    ''' Cancelling keeps focus in the box until it holds a non-negative integer: "-1" and "80a" are
    ''' rejected, "0" is accepted.
    ''' </summary>
    Private Sub ProxyPortTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ProxyPortTextbox.Validating
        Dim port As Integer = 0

        Dim result As Boolean = Integer.TryParse(Me.ProxyPortTextbox.Text, port)

        If result = False Then
            e.Cancel = True
        Else
            If port < 0 Then
                e.Cancel = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Leaves the proxy fields disabled while no proxy is used. Their values still stay in the
    ''' controls and are still saved.
    ''' </summary>
    Private Sub UseProxyCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseProxyCheckbox.CheckedChanged

        Me.ProxyGroupControl.Enabled = Me.UseProxyCheckbox.Checked

    End Sub

    ''' <summary>
    ''' Runs a one-off connect with the current control values, so the user can check settings
    ''' before pressing OK.
    ''' </summary>
    Private Sub TestConnection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestConnection.Click

        Try

            ' A fresh object for each click, so one test leaves nothing behind for the next.
            Dim connection As New ZENMEFEN.TaskFactory.SharePointConnection
            connection.ServerURL = Me.ServerURLTextbox.Text
            connection.ServerPassword = PasswordTextbox.Text
            connection.ServerTimeout = Convert.ToInt32(TimeoutTextbox.Text)
            connection.ServerUserName = UserNameTextbox.Text
            connection.DeploymentType = Me.DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns(0))
            If connection.DeploymentType = Enums.SharepointDeploymentType.Online AndAlso connection.ServerURL.StartsWith("https") = False Then
                Dim ans As DialogResult = MessageHandler.ShowMessage("You have selected 'Online' deployment and have not specified a secure server address (i.e. https://). Are you sure your online server doesn't use https? Click 'No' to cancel and add https to your Server URL.", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing)
                If ans = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' Proxy fields are copied only when the box is ticked. Convert.ToInt32 throws on a
            ' blank or non-numeric port, and the Catch below shows that as an error.
            If UseProxyCheckbox.Checked Then

                connection.UseProxy = True
                connection.ProxyUserName = ProxyUsernameTextbox.Text
                connection.ProxyPassword = ProxyPasswordTextbox.Text
                connection.ProxyPort = Convert.ToInt32(ProxyPortTextbox.Text)
                connection.ProxyServer = ProxyHostTextbox.Text

            End If


            ' A False result is not an exception; the reason comes from ConnectionError and is
            ' shown as information.
            If connection.Connect() = False Then

                MessageHandler.ShowMessage(connection.ConnectionError, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                MessageHandler.ShowMessage("Connection succeeded", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessageSimple(ex.Message, False, "Error", Nothing)
        End Try

    End Sub


    Private Sub TimeoutTextbox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TimeoutTextbox.Validating
        Dim timeout As Integer = 0

        Dim result As Boolean = Integer.TryParse(Me.TimeoutTextbox.Text, timeout)

        If result = False Then
            e.Cancel = True
        Else
            If timeout < 0 Then
                e.Cancel = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: validate, confirm the https warning, save, then set
    ''' DialogResult. Returning before the last step keeps the dialog open with the user's edits
    ''' intact.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Try

            Dim message As String = ValidateForm()

            If message.Length > 0 Then
                MessageHandler.ShowMessage(message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' The same https check as in TestConnection_Click, but answering Yes here proceeds to
            ' save.
            If CType(Me.DeploymentTypeLookupEdit.GetColumnValue(DeploymentTypeLookupEdit.Properties.Columns(0)), Enums.SharepointDeploymentType) = Enums.SharepointDeploymentType.Online AndAlso ServerURLTextbox.Text.StartsWith("https") = False Then
                Dim ans As DialogResult = MessageHandler.ShowMessage("You have selected 'Online' deployment and have not specified a secure server address (i.e. https://). Are you sure your online server doesn't use https? Click 'No' to cancel and add https to your Server URL. Click 'Yes' to ignore and save.", "Are you sure?", MessageBoxButtons.YesNo, MessageBoxIcon.Information, Nothing)
                If ans = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' Setting DialogResult after the save means a save that throws leaves the dialog open
            ' and reports the error instead of closing with OK.
            SavePropertiesToConnectionManager()
            Me.DialogResult = DialogResult.OK


        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not save the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub


End Class
End Namespace
