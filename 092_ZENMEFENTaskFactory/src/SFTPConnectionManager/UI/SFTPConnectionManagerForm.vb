' Lets the user edit an Integration Services connection manager that holds SFTP or FTP connection
' settings. On load, three lookup editors are filled from enums and the connection manager's
' property bag is copied into the controls. The authentication radio items are then added, and the
' connection-type rules for visibility are applied. Save runs ValidateForm, writes every control
' back through the property bag and closes with OK. Test connection builds a separate
' SFTPConnection from the same controls. Initialize must run before the form loads, because
' loading reads mConnectionManager, and mConnectionName carries the stored name from loading to
' saving.
Imports System.Math
Imports System.Management

Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports Microsoft.SqlServer.Dts.Runtime

Imports ZENMEFEN.TaskFactory.SFTP
Imports ZENMEFEN.TaskFactory.Enums

Namespace SFTPConnectionManager.UI
''' <summary>
''' Every lookup editor here uses two columns: a hidden Value column and a visible Text column. Code
''' reads the selection through GetColumnValue(Columns(0)), which returns the enum value of the
''' chosen row, or Nothing when no row is chosen.
''' </summary>
Public Class SFTPConnectionManagerForm
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The connection manager being edited. Its property bag is both the source the controls load
    ''' from and the target they save to.
    ''' </summary>
    Private mConnectionManager As ConnectionManager
    ''' <summary>
    ''' All connection managers in the package. GetConnectionName scans them to avoid a duplicate
    ''' generated name.
    ''' </summary>
    Private mConnections As Connections
    Private mServiceProvider As System.IServiceProvider
    ''' <summary>
    ''' Holds the stored name once LoadPropertiesFromConnectionManager has run. While it is empty,
    ''' GetConnectionName builds a new name from the host.
    ''' </summary>
    Private mConnectionName As String = String.Empty
    ''' <summary>
    ''' Must be called before the form is shown, since the Load handler and every save path
    ''' dereference these fields.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As System.IServiceProvider, ByVal connections As Connections)
        mConnectionManager = connectionManager
        mServiceProvider = serviceProvider
        mConnections = connections
    End Sub

    ''' <summary>
    ''' The DataSource check makes this a one-time setup, so a second call cannot add the two
    ''' columns again.
    ''' </summary>
    Private Sub LoadConnectionTypeComboBox()
        If ConnectionTypeComboBox.Properties.DataSource Is Nothing Then

            'load from enum list
            Dim list As New List(Of ListItem)
            For Each value As Object In [Enum].GetValues(GetType(ConnectionTypeEnum))
                ' "__" is replaced before "_". In the other order a double underscore would become
                ' two spaces. For example, File_System_Over_SSH is shown as "File System Over
                ' SSH", and A__B would be shown as "A - B".
                list.Add(New ListItem() With {.Value = value, .Text = [Enum].GetName(GetType(ConnectionTypeEnum), value).Replace("__", " - ").Replace("_", " ")})
            Next

            'setup the combo box
            ConnectionTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ' Columns(0) stays hidden but is still the column every GetColumnValue call in this
            ' form reads.
            ConnectionTypeComboBox.Properties.Columns(0).Visible = False

            ConnectionTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ConnectionTypeComboBox.Properties.Columns(1).Caption = "Connection Type"

            'Set the grid that will show up when the dropdown is clicked
            ConnectionTypeComboBox.Properties.DisplayMember = "Text"
            ConnectionTypeComboBox.Properties.ValueMember = "Value"
            ' Assigning the DataSource last also marks the editor as loaded for the guard above.
            ConnectionTypeComboBox.Properties.DataSource = list

        End If
    End Sub

    ''' <summary>
    ''' Shared by both SSL editors so that they offer the same values and captions. The DataSource
    ''' check keeps each editor's setup to one time.
    ''' </summary>
    Private Sub LoadSSLVersionLookupEdit(ByVal lookup As LookUpEdit)
        If lookup.Properties.DataSource Is Nothing Then

            'load from enum list
            Dim list As New List(Of ListItem)
            For Each value As Object In [Enum].GetValues(GetType(ZENMEFEN.TaskFactory.Enums.SFTPSSLVersion))
                list.Add(New ListItem() With {.Value = value, .Text = [Enum].GetName(GetType(ZENMEFEN.TaskFactory.Enums.SFTPSSLVersion), value).Replace("__", " - ").Replace("_", " ")})
            Next

            'setup the combo box
            lookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            lookup.Properties.Columns(0).Visible = False

            lookup.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            lookup.Properties.Columns(1).Caption = "SSL Version"

            'Set the grid that will show up when the dropdown is clicked
            lookup.Properties.DisplayMember = "Text"
            lookup.Properties.ValueMember = "Value"
            lookup.Properties.DataSource = list

        End If
    End Sub

    Private Sub LoadProxyTypeComboBox()
        If ProxyTypeComboBox.Properties.DataSource Is Nothing Then

            'load from enum list
            Dim list As New List(Of ListItem)
            For Each value As Object In [Enum].GetValues(GetType(ProxyTypeEnum))
                ' Proxy type names are shown unchanged, with no underscore replacement.
                list.Add(New ListItem() With {.Value = value, .Text = [Enum].GetName(GetType(ProxyTypeEnum), value)})
            Next

            'setup the combo box
            ProxyTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ProxyTypeComboBox.Properties.Columns(0).Visible = False

            ProxyTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ProxyTypeComboBox.Properties.Columns(1).Caption = "Proxy Type"

            'Set the grid that will show up when the dropdown is clicked
            ProxyTypeComboBox.Properties.DisplayMember = "Text"
            ProxyTypeComboBox.Properties.ValueMember = "Value"
            ProxyTypeComboBox.Properties.DataSource = list

        End If
    End Sub

    ''' <summary>
    ''' An existing manager keeps its stored name. Otherwise the name is "SFTPConnection." plus the
    ''' host, with suffixes added until no other manager uses it.
    ''' </summary>
    Private Function GetConnectionName() As String
        If Not (mConnectionName Is Nothing) AndAlso mConnectionName.Length > 0 Then
            Return mConnectionName
        Else
            ' The key is built from the host text at save time, so for a new connection the name
            ' follows whatever host was entered.
            Dim key As String = "SFTPConnection." & HostTextbox.Text

            Dim i As Integer = 0
' After each rename the scan restarts from the first connection, because the new key may clash
' with a connection already passed. Each suffix is added to the current key. With host "h" and
' existing names "SFTPConnection.h" and "SFTPConnection.h_0", the key becomes
' "SFTPConnection.h_0", then "SFTPConnection.h_0_1".
Start:      For Each connection As ConnectionManager In mConnections
                ' The manager being edited is skipped, so its own name never counts as a clash.
                If mConnectionManager.ID <> connection.ID Then
                    If connection.Name = key Then
                        key = key & "_" & i
                        i = i + 1
                        GoTo Start
                    End If
                End If
            Next

            Return key
        End If
    End Function

    ''' <summary>
    ''' Only the caller's Try protects this method. A failed conversion or property write stops it
    ''' partway, and the properties already written stay changed.
    ''' </summary>
    Private Sub SavePropertiesToConnectionManager()

        Dim connectionName As String = GetConnectionName()
        Dim timeout As Integer = Convert.ToInt32(TimeoutTextbox.Text)
        ' ValidateForm sets a blank buffer size to "0" beforehand, so a blank box converts without
        ' error. Other non-numeric text still throws.
        Dim transferBufferSize As Integer = Convert.ToInt32(TransferBufferSizeTextbox.Text)

        With mConnectionManager
            .Properties("Name").SetValue(mConnectionManager, connectionName)
            ' Stores the enum value from the hidden column, or Nothing when no type is chosen.
            ' ValidateForm blocks the save in that case.
            .Properties("ConnectionType").SetValue(mConnectionManager, ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0)))
            .Properties("Host").SetValue(mConnectionManager, HostTextbox.Text)
            .Properties("Port").SetValue(mConnectionManager, Convert.ToInt32(PortTextbox.Text))
            .Properties("Username").SetValue(mConnectionManager, UsernameTextbox.Text)
            .Properties("Password").SetValue(mConnectionManager, PasswordTextbox.Text)
            ' Timeout is parsed above, before any property is written, without a prior check in
            ' ValidateForm. A non-numeric value throws FormatException, which SaveButton_Click
            ' catches and reports while the dialog stays open.
            .Properties("Timeout").SetValue(mConnectionManager, timeout)
            .Properties("DefaultRemoteDirectory").SetValue(mConnectionManager, DefaultRemoteDirectoryTextbox.Text)
            .Properties("UseProxy").SetValue(mConnectionManager, UseProxyCheckbox.Checked)
            .Properties("ProxyType").SetValue(mConnectionManager, ProxyTypeComboBox.GetColumnValue(ProxyTypeComboBox.Properties.Columns(0)))
            .Properties("ProxyHost").SetValue(mConnectionManager, ProxyHostTextbox.Text)

            Dim i As Integer
            ' ValidateForm checks the proxy port only while the proxy is enabled. With the proxy
            ' off, blank or non-numeric port text is saved as 0 instead of failing.
            If (ProxyPortTextbox.Text.Trim.Length > 0) AndAlso Int32.TryParse(ProxyPortTextbox.Text, i) Then
                .Properties("ProxyPort").SetValue(mConnectionManager, Convert.ToInt32(ProxyPortTextbox.Text))
            Else
                .Properties("ProxyPort").SetValue(mConnectionManager, 0)
            End If

            .Properties("ProxyUsername").SetValue(mConnectionManager, ProxyUsernameTextbox.Text)
            .Properties("ProxyPassword").SetValue(mConnectionManager, ProxyPasswordTextbox.Text)
            .Properties("TransferBufferSize").SetValue(mConnectionManager, transferBufferSize)
            .Properties("UseBinaryTransfer").SetValue(mConnectionManager, BinaryTransferCheckbox.Checked)
            .Properties("UsePassiveMode").SetValue(mConnectionManager, PassiveModeCheckbox.Checked)
            .Properties("IgnoreServerIP").SetValue(mConnectionManager, IgnoreServerIPCheckbox.Checked)
            .Properties("ReuseConnection").SetValue(mConnectionManager, ReuseConnectionCheckbox.Checked)
            .Properties("SSLVersion").SetValue(mConnectionManager, SSLVersionLookupEdit.GetColumnValue(SSLVersionLookupEdit.Properties.Columns(0)))
            .Properties("MaxSSLVersion").SetValue(mConnectionManager, MaxSSLVersionLookupEdit.GetColumnValue(MaxSSLVersionLookupEdit.Properties.Columns(0)))
            ' The radio's EditValue must already hold an enum value. This relies on the radio
            ' items or the load step having set one.
            .Properties("AuthenticationMode").SetValue(mConnectionManager, CType(AuthenticationModeRadio.EditValue, ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode))
            .Properties("KeyFilePassPhrase").SetValue(mConnectionManager, PassphraseTextbox.Text)
            .Properties("KeyFile").SetValue(mConnectionManager, PrivateKeyTextbox.Text)
        End With

    End Sub

    ''' <summary>
    ''' Mirrors SavePropertiesToConnectionManager. Each control is filled from the property of the
    ''' same name, except the three secrets.
    ''' </summary>
    Private Sub LoadPropertiesFromConnectionManager()

        With mConnectionManager

            ' The password, proxy password and passphrase are read through methods on the inner
            ' SFTPConnectionManager object, not through the property bag.
            Dim connectionManager As SFTPConnectionManager = CType(mConnectionManager.InnerObject, SFTPConnectionManager)

            ' This assignment can raise ConnectionTypeComboBox_EditValueChanged before the radio
            ' items exist. That handler's empty Catch absorbs the resulting index error, and the
            ' Load handler applies the handler again afterwards.
            ConnectionTypeComboBox.EditValue = CType(.Properties("ConnectionType").GetValue(mConnectionManager), ConnectionTypeEnum)

            HostTextbox.Text = .Properties("Host").GetValue(mConnectionManager).ToString
            PortTextbox.Text = .Properties("Port").GetValue(mConnectionManager).ToString
            UsernameTextbox.Text = .Properties("Username").GetValue(mConnectionManager).ToString
            PasswordTextbox.Text = connectionManager.GetPassword
            TimeoutTextbox.Text = .Properties("Timeout").GetValue(mConnectionManager).ToString
            DefaultRemoteDirectoryTextbox.Text = .Properties("DefaultRemoteDirectory").GetValue(mConnectionManager).ToString

            ' The value is turned into text and then parsed, so it must format as "True" or
            ' "False".
            UseProxyCheckbox.Checked = Convert.ToBoolean(.Properties("UseProxy").GetValue(mConnectionManager).ToString)

            ProxyTypeComboBox.EditValue = CType(.Properties("ProxyType").GetValue(mConnectionManager), ProxyTypeEnum)
            ProxyHostTextbox.Text = .Properties("ProxyHost").GetValue(mConnectionManager).ToString
            ProxyPortTextbox.Text = .Properties("ProxyPort").GetValue(mConnectionManager).ToString
            ProxyUsernameTextbox.Text = .Properties("ProxyUsername").GetValue(mConnectionManager).ToString
            ProxyPasswordTextbox.Text = connectionManager.GetProxyPassword

            TransferBufferSizeTextbox.Text = .Properties("TransferBufferSize").GetValue(mConnectionManager).ToString
            BinaryTransferCheckbox.Checked = Convert.ToBoolean(.Properties("UseBinaryTransfer").GetValue(mConnectionManager))
            PassiveModeCheckbox.Checked = Convert.ToBoolean(.Properties("UsePassiveMode").GetValue(mConnectionManager))
            IgnoreServerIPCheckbox.Checked = Convert.ToBoolean(.Properties("IgnoreServerIP").GetValue(mConnectionManager))
            ReuseConnectionCheckbox.Checked = Convert.ToBoolean(.Properties("ReuseConnection").GetValue(mConnectionManager))
            SSLVersionLookupEdit.EditValue = CType(.Properties("SSLVersion").GetValue(mConnectionManager), ZENMEFEN.TaskFactory.Enums.SFTPSSLVersion)
            MaxSSLVersionLookupEdit.EditValue = CType(.Properties("MaxSSLVersion").GetValue(mConnectionManager), ZENMEFEN.TaskFactory.Enums.SFTPSSLVersion)
            AuthenticationModeRadio.EditValue = CType(.Properties("AuthenticationMode").GetValue(mConnectionManager), ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode)
            PassphraseTextbox.Text = connectionManager.GetKeyFilePassPhrase

            PrivateKeyTextbox.Text = .Properties("KeyFile").GetValue(mConnectionManager).ToString()

            ' The Load handler later recomputes this Enabled state through
            ' ConnectionTypeComboBox_EditValueChanged.
            SSLVersionLookupEdit.Enabled = CType(.Properties("ConnectionType").GetValue(mConnectionManager), ConnectionTypeEnum) <> 1

            MaxSSLVersionLookupEdit.Enabled = CType(.Properties("ConnectionType").GetValue(mConnectionManager), ConnectionTypeEnum) <> 1

            ' Read last, after all controls are filled. A non-empty name here makes
            ' GetConnectionName keep it on save.
            mConnectionName = .Properties("Name").GetValue(mConnectionManager).ToString

        End With

    End Sub

    ''' <summary>
    ''' The order matters. The lookups need data sources before the stored values are assigned to
    ''' them. The radio items must exist before the connection-type handler uses Items(1). Any
    ''' failure is shown as a message and the form stays open with whatever was filled so far.
    ''' </summary>
    Private Sub SFTPConnectionManagerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadConnectionTypeComboBox()
            LoadProxyTypeComboBox()

            LoadSSLVersionLookupEdit(SSLVersionLookupEdit)
            LoadSSLVersionLookupEdit(MaxSSLVersionLookupEdit)

            ' The AuthenticationModeRadio value is assigned here, before its items are added
            ' below.
            LoadPropertiesFromConnectionManager()

            AddAuthenticationModes()
            ' Called directly so the type-dependent visibility and the SSL enablement match the
            ' loaded type even if no change event reached this point.
            ConnectionTypeComboBox_EditValueChanged(ConnectionTypeComboBox, EventArgs.Empty)
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Item order is significant. ByPassword is index 0 and ByKeyFile is index 1, and both
    ''' AuthenticationModeRadio_SelectedIndexChanged and the Items(1) lookup in the connection-type
    ''' handler depend on that order.
    ''' </summary>
    Private Sub AddAuthenticationModes()
        AuthenticationModeRadio.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByPassword, "By Password"))
        AuthenticationModeRadio.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByKeyFile, "By Key File"))
    End Sub

    ''' <summary>
    ''' All proxy inputs sit in ProxyGroupControl, so they switch on and off together with the
    ''' checkbox.
    ''' </summary>
    Private Sub UseProxyCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UseProxyCheckbox.CheckedChanged
        ProxyGroupControl.Enabled = UseProxyCheckbox.Checked
    End Sub

    ''' <summary>
    ''' Validation problems are shown as one combined message and nothing is written. Only a full
    ''' write sets DialogResult to OK, which closes the dialog.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try

            Dim errorMessage As String = ValidateForm() 'use a separate function to validate -> better encapsulation, easier maintenance

            If (errorMessage.Length > 0) Then
                ZENMEFEN.TaskFactory.MessageHandler.ShowMessage(errorMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                SavePropertiesToConnectionManager()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowErrorMessage("Could not save the connection manager: " + ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Collects every problem rather than stopping at the first, one line each, and returns an
    ''' empty string when the form is complete. It also sets a blank buffer size to "0" so the later
    ''' conversion succeeds.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim errorMessage As String = String.Empty

        ' Nothing here means no row is chosen in the connection type lookup.
        If (ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0)) Is Nothing) Then
            errorMessage = errorMessage & "Select the connection type." & Environment.NewLine
        End If

        If (HostTextbox.Text.Trim.Length = 0) Then
            errorMessage = errorMessage & "Enter a host" & Environment.NewLine
        End If

        If (PortTextbox.Text.Trim.Length = 0) Then
            errorMessage = errorMessage & "Enter a port" & Environment.NewLine
        Else
            Dim port As Integer
            If (Not Int32.TryParse(PortTextbox.Text, port)) Then
                errorMessage = errorMessage & "Invalid port" & Environment.NewLine
            End If
        End If

        ' The buffer size is normalised here, not reported, so a blank box never blocks a save or
        ' a test.
        If TransferBufferSizeTextbox.Text.Trim.Length = 0 Then
            TransferBufferSizeTextbox.Text = "0"
        End If


        ' Proxy fields are checked only when the proxy is enabled. This matches
        ' SaveFormSettingsToSFTPObject, which reads them only in that case.
        If (UseProxyCheckbox.Checked) Then
            If (ProxyTypeComboBox.GetColumnValue(ProxyTypeComboBox.Properties.Columns(0)) Is Nothing) Then
                errorMessage = errorMessage & "Select the proxy type" & Environment.NewLine
            End If
            If (ProxyHostTextbox.Text.Trim.Length = 0) Then
                errorMessage = errorMessage & "Enter the proxy host" & Environment.NewLine
            End If
            If (ProxyPortTextbox.Text.Trim.Length = 0) Then
                errorMessage = errorMessage & "Enter a proxy port" & Environment.NewLine
            Else
                Dim port As Integer
                If (Not Int32.TryParse(ProxyPortTextbox.Text, port)) Then
                    errorMessage = errorMessage & "Invalid proxy port" & Environment.NewLine
                End If
            End If
        End If

        ' A private key path is required only for key-file authentication.
        If (CType(AuthenticationModeRadio.EditValue, ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode) = ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByKeyFile AndAlso String.IsNullOrEmpty(PrivateKeyTextbox.Text.Trim())) Then
            errorMessage = errorMessage + "Enter the location of the private key" & Environment.NewLine
        End If

        Return errorMessage
    End Function

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Validates first and stops with a message on any problem. The test itself uses a throwaway
    ''' SFTPConnection, so the connection manager's properties are not changed.
    ''' </summary>
    Private Sub TestConnectionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestConnectionButton.Click

        Dim errorMessage As String = ValidateForm()

        If (Not errorMessage.Length = 0) Then
            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage(errorMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
        End If

        Try
            Dim connection As SFTPConnection = SaveFormSettingsToSFTPObject()

            connection.Connect()
            ' If Connect throws, Disconnect is skipped and the exception is reported below as a
            ' failed test.
            connection.Disconnect()

            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("Connected successfully!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage(ex.Message, "Error testing connection...", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Builds an SFTPConnection directly from the controls and does not use the connection manager,
    ''' so it reflects unsaved edits. Integer fields are converted without a check, and unparsable
    ''' text throws to the caller.
    ''' </summary>
    Private Function SaveFormSettingsToSFTPObject() As SFTPConnection
        Dim connectionType As ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum = ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0))

        Dim connection As New SFTPConnection(connectionType)
        With connection
            .Host = HostTextbox.Text
            .Password = PasswordTextbox.Text
            .Port = Convert.ToInt32(PortTextbox.Text)
            .UseProxy = UseProxyCheckbox.Checked

            ' Proxy settings are copied only when the proxy is enabled, because only then has
            ' ValidateForm confirmed that the proxy port parses.
            If UseProxyCheckbox.Checked Then
                .ProxyHost = ProxyHostTextbox.Text
                .ProxyPassword = ProxyPasswordTextbox.Text
                .ProxyPort = Convert.ToInt32(ProxyPortTextbox.Text)
                .ProxyUsername = ProxyUsernameTextbox.Text
                .ProxyType = ProxyTypeComboBox.GetColumnValue(ProxyTypeComboBox.Properties.Columns(0))
            End If

            ' The radio holds ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode values, but this
            ' converts to the type in ZENMEFEN.TaskFactory.SFTP. The conversion goes by the
            ' underlying number, so the two enums must keep the same numbering.
            .AuthenticationMode = CType(AuthenticationModeRadio.EditValue, ZENMEFEN.TaskFactory.SFTP.SFTPAuthenticationMode)
            .KeyFile = PrivateKeyTextbox.Text
            .KeyFilePassPhrase = PassphraseTextbox.Text

            .Timeout = Convert.ToInt32(TimeoutTextbox.Text)
            .UseProxy = UseProxyCheckbox.Checked
            .Username = UsernameTextbox.Text
            .IgnoreServerIP = IgnoreServerIPCheckbox.Checked
            .UseBinaryTransfer = BinaryTransferCheckbox.Checked
            .TransferBufferSize = Convert.ToInt32(TransferBufferSizeTextbox.Text)
            .UsePassiveMode = PassiveModeCheckbox.Checked
            .SSLVersion = SSLVersionLookupEdit.GetColumnValue(SSLVersionLookupEdit.Properties.Columns(0))
            .MaxSSLVersion = MaxSSLVersionLookupEdit.GetColumnValue(MaxSSLVersionLookupEdit.Properties.Columns(0))
        End With
        Return connection
    End Function

    ''' <summary>
    ''' Connects with the current form settings and moves to the default remote directory when one
    ''' is entered. It then uploads "test.txt" and reports either success or the exception message.
    ''' </summary>
    Private Sub SimpleButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim connection As SFTPConnection = SaveFormSettingsToSFTPObject()

            connection.Connect()

            If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
                connection.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
            End If

            ' The file names are relative, so the local one is resolved against the process's
            ' current directory.
            connection.UploadFile("test.txt", "test.txt", True)

            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("File uploaded", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as SimpleButton1_Click, but with a download of fixed file names.
    ''' </summary>
    Private Sub SimpleButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim connection As SFTPConnection = SaveFormSettingsToSFTPObject()

            connection.Connect()

            If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
                connection.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
            End If

            connection.DownloadFile("test1.txt", "test.txt", True)

            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("File download", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

        End Try
    End Sub

    ''' <summary>
    ''' Connects, moves to the default remote directory if one is entered, and creates
    ''' "testdirectory". This handler and the two below have no Try, so any exception goes to the
    ''' caller.
    ''' </summary>
    Private Sub CreateDirectoryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim connection As SFTPConnection = SaveFormSettingsToSFTPObject()

        connection.Connect()

        If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
            connection.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
        End If

        connection.CreateRemoteDirectory("testdirectory")

        ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("directory created", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

    End Sub

    ''' <summary>
    ''' Connects, moves to the default remote directory if one is entered, and removes
    ''' "testdirectory".
    ''' </summary>
    Private Sub RemoteDirectoryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim connection As SFTPConnection = SaveFormSettingsToSFTPObject()

        connection.Connect()

        If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
            connection.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
        End If

        connection.DeleteRemoteDirectory("testdirectory")

        ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("directory deleted", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Sub

    ''' <summary>
    ''' Connects, moves to the default remote directory if one is entered, and deletes the remote
    ''' "test.txt".
    ''' </summary>
    Private Sub RemoveFileButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim connection As SFTPConnection = SaveFormSettingsToSFTPObject()

        connection.Connect()

        If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
            connection.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
        End If

        connection.DeleteRemoteFile("test.txt")

        ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("remote file deleted", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)

    End Sub

    ''' <summary>
    ''' The skin is applied before InitializeComponent so the controls are created with it. Any skin
    ''' error is ignored so the form is still built.
    ''' </summary>
    Public Sub New()
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The key-file option is offered only for the two types in the first Case. For every other
    ''' type it is disabled and the mode is forced back to password. The SSL editors are disabled
    ''' only for the SSH type. The empty Catch covers runs that happen before the radio items exist.
    ''' </summary>
    Private Sub ConnectionTypeComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionTypeComboBox.EditValueChanged
        Try
            Dim connectionType As ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum = ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0))
            Select Case (connectionType)
                Case ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.File_System_Over_SSH, ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.File_System_Over_FTP_SSL_Implicit
                    PassiveModeCheckbox.Visible = False
                    IgnoreServerIPCheckbox.Visible = False
                    ' Items(1) is the ByKeyFile item added second by AddAuthenticationModes.
                    AuthenticationModeRadio.Properties.Items(1).Enabled = True
                Case Else
                    PassiveModeCheckbox.Visible = True
                    IgnoreServerIPCheckbox.Visible = True
                    AuthenticationModeRadio.Properties.Items(1).Enabled = False
                    ' Forcing the value raises AuthenticationModeRadio_EditValueChanged, which
                    ' switches the fields back to the password layout.
                    AuthenticationModeRadio.EditValue = ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByPassword
            End Select

            ' When no type is selected, the cast yields the enum's zero value, and the SSL editors
            ' follow whichever type that value is.
            SSLVersionLookupEdit.Enabled = Not (connectionType = ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.File_System_Over_SSH)

            MaxSSLVersionLookupEdit.Enabled = Not (connectionType = ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.File_System_Over_SSH)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same layout switch as AuthenticationModeRadio_EditValueChanged, but driven by the item
    ''' position instead of the value.
    ''' </summary>
    Private Sub AuthenticationModeRadio_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AuthenticationModeRadio.SelectedIndexChanged

        ' Comparing a position with an enum value works only while the ByPassword item's index
        ' equals its numeric value. It is the first item added by AddAuthenticationModes.
        If (AuthenticationModeRadio.SelectedIndex = CInt(ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByPassword)) Then
            PasswordLabel.Text = "Password:"
            PasswordTextbox.Visible = True
            PrivateKeyTextbox.Visible = False
            PassphraseTextbox.Visible = False
            PassphraseLabel.Visible = False
        Else
            PasswordLabel.Text = "Key File:"
            PrivateKeyTextbox.Visible = True
            PassphraseLabel.Visible = True
            PassphraseTextbox.Visible = True
            PasswordTextbox.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reuses the password label and position for the key file path. In key-file mode the password
    ''' box is hidden and the key path and passphrase inputs are shown.
    ''' </summary>
    Private Sub AuthenticationModeRadio_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AuthenticationModeRadio.EditValueChanged

        If (CType(AuthenticationModeRadio.EditValue, ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode) = ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByPassword) Then
            PasswordLabel.Text = "Password:"
            PasswordTextbox.Visible = True
            PrivateKeyTextbox.Visible = False
            PassphraseTextbox.Visible = False
            PassphraseLabel.Visible = False
        Else
            PasswordLabel.Text = "Key File:"
            PrivateKeyTextbox.Visible = True
            PassphraseLabel.Visible = True
            PassphraseTextbox.Visible = True
            PasswordTextbox.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Only a file picked with OK replaces the current path. A cancelled dialog leaves the text
    ''' unchanged.
    ''' </summary>
    Private Sub PrivateKeyTextbox_ButtonPressed(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PrivateKeyTextbox.ButtonPressed
        Try
            Dim openDlg As New OpenFileDialog()
            openDlg.DefaultExt = ""
            openDlg.Filter = "Private Key Files (*.*)|*.*"
            openDlg.Multiselect = False

            If openDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                PrivateKeyTextbox.Text = openDlg.FileName
            End If

        Catch ex As Exception
            ZENMEFEN.TaskFactory.MessageHandler.ShowMessage("Could not select file. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
End Class
End Namespace
