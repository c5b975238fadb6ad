' Provides the editing dialog for an SSIS connection manager that stores SFTP and related
' FTP-style connection settings. The caller must pass in the connection manager and the package's
' connection collection through Initialize before the form is shown, because the Load handler
' reads the stored properties straight from that connection manager. Load fills the lookup editors
' and the authentication radio group, then copies each saved property into its control, and the
' change handlers show, hide or enable controls to suit the chosen connection type and
' authentication mode. Save validates the controls and writes them back by property name. Test
' Connection instead builds a standalone SFTPConnection from the same controls without saving
' anything.
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.SFTP

Namespace SFTPConnectionManager.UI
Partial Public Class SFTPConnectionManagerForm

    ''' <summary>
    ''' The SSIS connection manager being edited: read by LoadSavedDataIntoForm and written by
    ''' SaveToConnectionManager, through its Properties collection and its InnerObject.
    ''' </summary>
    Private currentConnectionManager As ConnectionManager
    ''' <summary>
    ''' All connection managers in the package, searched by GetConnectionManagerName so that a
    ''' generated name does not clash with another connection manager's name.
    ''' </summary>
    Private packageConnections As Connections
    Private serviceProvider As IServiceProvider
    ''' <summary>
    ''' Name the connection manager had when the form loaded. While it is non-empty, saving keeps
    ''' that name instead of generating one from the host.
    ''' </summary>
    Private OldConnectionName As String = String.Empty


    ''' <summary>
    ''' The global DevExpress skin is set before InitializeComponent, so the look-and-feel is
    ''' already in place when the designer's controls are created. Any failure while applying the
    ''' skin is ignored and the form still builds.
    ''' </summary>
    Public Sub New()

        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            'eat it
        End Try

        'This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Stores the context the rest of the form depends on. It has to run before the form loads,
    ''' because the Load handler and the save path read currentConnectionManager and
    ''' packageConnections without checking for Nothing.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As IServiceProvider, ByVal connections As Connections)
        Me.currentConnectionManager = connectionManager
        Me.serviceProvider = serviceProvider
        Me.packageConnections = connections
    End Sub


    ''' <summary>
    ''' Builds the connection type list from the enum values, with a hidden Value column holding the
    ''' enum value and a visible Text column for display. The DataSource guard means a second call
    ''' does not add duplicate columns.
    ''' </summary>
    Private Sub LoadConnectionTypeComboBox()

        If ConnectionTypeComboBox.Properties.DataSource Is Nothing Then

            Dim connectionTypes As New Generic.List(Of ListItem)
            For Each connType In System.Enum.GetValues(GetType(Enums.ConnectionTypeEnum))
                ' Replacing the double underscore before the single one turns SFTP__SSH_FTP_LEGACY
                ' into "SFTP - SSH FTP LEGACY". If the order were reversed, the double underscore
                ' would become two spaces and the dash would never appear.
                connectionTypes.Add(New ListItem With {.Value = connType, .Text = System.Enum.GetName(GetType(Enums.ConnectionTypeEnum), connType).Replace("__", " - ").Replace("_", " ")})
            Next
            ConnectionTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ConnectionTypeComboBox.Properties.Columns(0).Visible = False
            ConnectionTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ConnectionTypeComboBox.Properties.Columns(1).Caption = "Connection Type"
            ConnectionTypeComboBox.Properties.DisplayMember = "Text"
            ConnectionTypeComboBox.Properties.ValueMember = "Value"
            ConnectionTypeComboBox.Properties.DataSource = connectionTypes

        End If

    End Sub

    ''' <summary>
    ''' Takes the editor as a parameter so that one enum list fills both the minimum and the maximum
    ''' SSL version editors. The DataSource guard makes a repeated call on the same editor harmless.
    ''' </summary>
    Private Sub LoadSSLVersionsComboBox(cbo As DevExpress.XtraEditors.LookUpEdit)

        If cbo.Properties.DataSource Is Nothing Then
            Dim proxyTypes As New Generic.List(Of ListItem)
            For Each vType In System.Enum.GetValues(GetType(Enums.SFTPSSLVersion))
                proxyTypes.Add(New ListItem With {.Value = vType, .Text = System.Enum.GetName(GetType(Enums.SFTPSSLVersion), vType).Replace("__", " - ").Replace("_", " ")})
            Next

            cbo.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            cbo.Properties.Columns(0).Visible = False
            cbo.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            cbo.Properties.Columns(1).Caption = "SSL Version"
            cbo.Properties.DisplayMember = "Text"
            cbo.Properties.ValueMember = "Value"
            cbo.Properties.DataSource = proxyTypes
        End If

    End Sub

    ''' <summary>
    ''' Same hidden-Value and visible-Text layout as the other lookups, except that proxy type enum
    ''' names are shown as they are, with no underscore replacement.
    ''' </summary>
    Private Sub LoadProxyTypeComboBox()

        If ProxyTypeComboBox.Properties.DataSource Is Nothing Then
            Dim proxyTypes As New Generic.List(Of ListItem)
            For Each pType In System.Enum.GetValues(GetType(Enums.ProxyTypeEnum))
                proxyTypes.Add(New ListItem With {.Value = pType, .Text = System.Enum.GetName(GetType(Enums.ProxyTypeEnum), pType)})
            Next

            ProxyTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ProxyTypeComboBox.Properties.Columns(0).Visible = False
            ProxyTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            ProxyTypeComboBox.Properties.Columns(1).Caption = "Proxy Type"
            ProxyTypeComboBox.Properties.DisplayMember = "Text"
            ProxyTypeComboBox.Properties.ValueMember = "Value"
            ProxyTypeComboBox.Properties.DataSource = proxyTypes
        End If

    End Sub

    ''' <summary>
    ''' Returns the name loaded from the connection manager when there is one. Otherwise it derives
    ''' a name from the host and retries until no other connection manager in the package uses it.
    ''' </summary>
    Private Function GetConnectionManagerName() As String

        If OldConnectionName IsNot Nothing Then
            If OldConnectionName.Length > 0 Then
                Return OldConnectionName
            End If
        End If

        ' The name is built from the host text as typed. A host of "example" gives
        ' "SFTPConnection.example".
        Dim cName As String = "SFTPConnection." + HostTextbox.Text

        Dim testNumber As Integer = 0
' Each clash appends another suffix to the name that already has one, and the scan restarts from
' the first connection manager. If "SFTPConnection.example" and "SFTPConnection.example_0" both
' exist, the result is "SFTPConnection.example_0_1".
TryAgain:
        For Each SSISConnectionManager As ConnectionManager In packageConnections
            'Lets ignore our connection
            If currentConnectionManager.ID = SSISConnectionManager.ID Then Continue For

            If SSISConnectionManager.Name = cName Then
                'Name clash so lets try again
                cName += "_" & testNumber
                testNumber += 1
                GoTo TryAgain
            End If
        Next

        Return cName


    End Function

    ''' <summary>
    ''' Writes every control back to the connection manager by property name. It runs only after
    ''' ValidateForm has passed in SaveButton_Click, so the port and the proxy fields have already
    ''' been checked.
    ''' </summary>
    Private Sub SaveToConnectionManager()

        ' Called before anything is written, so the name check compares against the other
        ' connection managers' current names.
        Dim newName As String = GetConnectionManagerName()
        ' Parsed before any property is written, so a non-numeric value leaves the connection
        ' manager unchanged.
        Dim timeout As Integer = Convert.ToInt32(TimeoutTextbox.Text)
        Dim transferBufferSize As Integer = Convert.ToInt32(TransferBufferSizeTextbox.Text)

        With currentConnectionManager
            .Properties("Name").SetValue(currentConnectionManager, newName)
            ' GetColumnValue on the hidden first column returns the enum value of the selected
            ' row, not its display text.
            .Properties("ConnectionType").SetValue(currentConnectionManager, Me.ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0)))
            .Properties("Host").SetValue(currentConnectionManager, HostTextbox.Text)
            ' The port is converted here, inside the block, after Name and ConnectionType have
            ' been written. ValidateForm has already confirmed that it parses as an Integer.
            .Properties("Port").SetValue(currentConnectionManager, Convert.ToInt32(PortTextbox.Text))
            .Properties("Username").SetValue(currentConnectionManager, UsernameTextbox.Text)
            .Properties("Password").SetValue(currentConnectionManager, PasswordTextbox.Text)
            .Properties("Timeout").SetValue(currentConnectionManager, timeout)
            .Properties("DefaultRemoteDirectory").SetValue(currentConnectionManager, DefaultRemoteDirectoryTextbox.Text)
            .Properties("UseProxy").SetValue(currentConnectionManager, UseProxyCheckbox.Checked)
            .Properties("ProxyType").SetValue(currentConnectionManager, Me.ProxyTypeComboBox.GetColumnValue(ProxyTypeComboBox.Properties.Columns(0)))
            .Properties("ProxyHost").SetValue(currentConnectionManager, ProxyHostTextbox.Text)
            ' The proxy port is stored even when the proxy is turned off. Blank or non-numeric
            ' text is stored as 0 rather than raising an error, because validation of the proxy
            ' fields runs only when the proxy checkbox is checked.
            If ProxyPortTextbox.Text.Trim.Length > 0 Then
                Dim ProxyPortTESTINT As Integer
                If Integer.TryParse(ProxyPortTextbox.Text, ProxyPortTESTINT) Then
                    .Properties("ProxyPort").SetValue(currentConnectionManager, Convert.ToInt32(ProxyPortTextbox.Text))
                Else
                    .Properties("ProxyPort").SetValue(currentConnectionManager, 0)
                End If
            Else
                .Properties("ProxyPort").SetValue(currentConnectionManager, 0)
            End If

            .Properties("ProxyUsername").SetValue(currentConnectionManager, ProxyUsernameTextbox.Text)
            .Properties("ProxyPassword").SetValue(currentConnectionManager, ProxyPasswordTextbox.Text)
            ' This conversion relies on ValidateForm having replaced a blank buffer size with "0".
            .Properties("TransferBufferSize").SetValue(currentConnectionManager, transferBufferSize)
            .Properties("UseBinaryTransfer").SetValue(currentConnectionManager, BinaryTransferCheckbox.Checked)
            .Properties("UsePassiveMode").SetValue(currentConnectionManager, PassiveModeCheckbox.Checked)
            .Properties("IgnoreServerIP").SetValue(currentConnectionManager, IgnoreServerIPCheckbox.Checked)
            .Properties("ReuseConnection").SetValue(currentConnectionManager, ReuseConnectionCheckbox.Checked)
            .Properties("SSLVersion").SetValue(currentConnectionManager, SSLVersionLookupEdit.GetColumnValue(SSLVersionLookupEdit.Properties.Columns(0)))
            .Properties("MaxSSLVersion").SetValue(currentConnectionManager, MaxSSLVersionLookupEdit.GetColumnValue(MaxSSLVersionLookupEdit.Properties.Columns(0)))
            ' The radio group's EditValue holds the SFTPAuthenticationMode value of the selected
            ' item, as added by PopulateAuthenticationModeRadio.
            .Properties("AuthenticationMode").SetValue(currentConnectionManager, CType(AuthenticationModeRadio.EditValue, Enums.SFTPAuthenticationMode))
            .Properties("KeyFilePassPhrase").SetValue(currentConnectionManager, PassphraseTextbox.Text)
            .Properties("KeyFile").SetValue(currentConnectionManager, PrivateKeyTextbox.Text)

        End With
    End Sub

    ''' <summary>
    ''' The lookups and the radio items must exist before LoadSavedDataIntoForm assigns their
    ''' EditValue properties, which is why those calls come first. Any exception is shown as an
    ''' error message and leaves the form open with whatever had been filled in so far.
    ''' </summary>
    Private Sub SFTPConnectionManagerForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            LoadConnectionTypeComboBox()
            LoadProxyTypeComboBox()
            LoadSSLVersionsComboBox(SSLVersionLookupEdit)
            LoadSSLVersionsComboBox(MaxSSLVersionLookupEdit)

            PopulateAuthenticationModeRadio()
            LoadSavedDataIntoForm()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Item 0 is ByPassword and item 1 is ByKeyFile. The index handlers and
    ''' ConnectionTypeComboBox_EditValueChanged rely on that order, because they address items by
    ''' position.
    ''' </summary>
    Private Sub PopulateAuthenticationModeRadio()

        AuthenticationModeRadio.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Enums.SFTPAuthenticationMode.ByPassword, "By Password"))
        AuthenticationModeRadio.Properties.Items.Add(New DevExpress.XtraEditors.Controls.RadioGroupItem(Enums.SFTPAuthenticationMode.ByKeyFile, "By Key File"))


    End Sub

    ''' <summary>
    ''' The proxy fields are only editable while the proxy is turned on, and LoadSavedDataIntoForm
    ''' triggers this when it restores the checkbox.
    ''' </summary>
    Private Sub UseProxyCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles UseProxyCheckbox.CheckedChanged
        ProxyGroupControl.Enabled = UseProxyCheckbox.Checked
    End Sub

    ''' <summary>
    ''' A validation failure shows all collected messages at once and leaves the dialog open. On
    ''' success, setting DialogResult to OK closes a modally shown form. Exceptions thrown while
    ''' saving, such as a non-numeric timeout, are reported and the dialog stays open.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try
            Dim errstr As String = ValidateForm()
            If errstr.Length > 0 Then
                MessageHandler.ShowMessage(errstr, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Return
            End If

            SaveToConnectionManager()
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not save the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Collects one message per problem, each on its own line, and returns an empty string when
    ''' nothing is wrong. Callers test only the length of the result.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim ret As String = String.Empty

        ' A Nothing value from the hidden Value column is treated as no selection.
        If ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0)) Is Nothing Then
            ret &= "Select the connection type." & Environment.NewLine
        End If

        If HostTextbox.Text.Trim.Length = 0 Then
            ret &= "Enter a host" & Environment.NewLine
        End If

        If PortTextbox.Text.Trim.Length = 0 Then
            ret &= "Enter a port" & Environment.NewLine
        Else
            Dim testint As Integer
            ' Only checks that the port parses as an Integer, so values such as -1 or 70000 pass.
            If Not Integer.TryParse(PortTextbox.Text, testint) Then
                ret &= "Invalid port" & Environment.NewLine
            End If
        End If

        ' This check has a side effect on the form: a blank buffer size is rewritten as "0" so
        ' that the later Convert.ToInt32 calls succeed. It is not reported as an error.
        If TransferBufferSizeTextbox.Text.Trim.Length = 0 Then
            TransferBufferSizeTextbox.Text = "0"
        End If

        'proxy validation
        If UseProxyCheckbox.Checked Then

            ' The proxy checks run only while the proxy is enabled. When it is disabled, blank
            ' proxy fields are accepted and saved.
            If ProxyTypeComboBox.GetColumnValue(ProxyTypeComboBox.Properties.Columns(0)) Is Nothing Then
                ret &= "Select the proxy type" & Environment.NewLine
            End If

            If ProxyHostTextbox.Text.Trim.Length = 0 Then
                ret &= "Enter the proxy host" & Environment.NewLine
            End If

            If ProxyPortTextbox.Text.Trim.Length = 0 Then
                ret &= "Enter a proxy port" & Environment.NewLine
            Else
                Dim testint As Integer
                If Not Integer.TryParse(ProxyPortTextbox.Text, testint) Then
                    ret &= "Invalid proxy port" & Environment.NewLine
                End If
            End If

        End If


        ' A key file path is required only for key-file authentication. The path is not checked
        ' for existence, and the passphrase may be empty.
        If CType(AuthenticationModeRadio.EditValue, Enums.SFTPAuthenticationMode) = Enums.SFTPAuthenticationMode.ByKeyFile Then
            If String.IsNullOrEmpty(PrivateKeyTextbox.Text.Trim) Then
                ret &= "Enter the location of the private key" & Environment.NewLine
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Closes the dialog without writing anything to the connection manager.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles btnCancelButton.Click
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Uses the same validation as Save, then connects and disconnects with an SFTPConnection built
    ''' from the current control values. The saved connection manager is not involved.
    ''' </summary>
    Private Sub TestConnectionButton_Click(sender As Object, e As EventArgs) Handles TestConnectionButton.Click

        Dim errstr As String = ValidateForm()
        If errstr.Length > 0 Then
            Dim dlgResult As DialogResult = MessageHandler.ShowMessage(errstr, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
            Return
        End If

        Try

            Dim sftpC As SFTPConnection = GetSFTPConnection()
            ' If Connect throws, Disconnect is skipped and the exception text is shown under the
            ' error caption.
            sftpC.Connect()
            sftpC.Disconnect()
            Dim dlgResult As DialogResult = MessageHandler.ShowMessage("Connected successfully!", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error testing connection...", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an SFTPConnection from the controls, mirroring what SaveToConnectionManager stores.
    ''' The default remote directory and connection reuse are not applied here.
    ''' </summary>
    Private Function GetSFTPConnection() As SFTPConnection


        ' The Object returned from the hidden column is implicitly converted to the enum, and the
        ' connection type is fixed in the constructor.
        Dim connectiontype As Enums.ConnectionTypeEnum = Me.ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0))

        Dim sftpC As New SFTPConnection(connectiontype)
        With sftpC

            .Host = HostTextbox.Text
            .Password = PasswordTextbox.Text
            .Port = Convert.ToInt32(PortTextbox.Text)
            .UseProxy = UseProxyCheckbox.Checked

            ' Proxy details are copied only when the proxy is enabled, which matches the condition
            ' under which ValidateForm checks them.
            If UseProxyCheckbox.Checked Then
                .ProxyHost = ProxyHostTextbox.Text
                .ProxyPassword = ProxyPasswordTextbox.Text
                .ProxyPort = Convert.ToInt32(ProxyPortTextbox.Text)
                .ProxyUsername = ProxyUsernameTextbox.Text
                .ProxyType = Me.ProxyTypeComboBox.GetColumnValue(ProxyTypeComboBox.Properties.Columns(0))
            End If


            .AuthenticationMode = CType(AuthenticationModeRadio.EditValue, Enums.SFTPAuthenticationMode)
            .KeyFile = PrivateKeyTextbox.Text
            .KeyFilePassPhrase = PassphraseTextbox.Text

            ' The timeout is not covered by validation, so non-numeric or empty text throws here
            ' and is reported by the caller's catch block.
            .Timeout = Convert.ToInt32(TimeoutTextbox.Text)
            .UseProxy = UseProxyCheckbox.Checked
            .Username = UsernameTextbox.Text
            .IgnoreServerIP = IgnoreServerIPCheckbox.Checked

            .UseBinaryTransfer = BinaryTransferCheckbox.Checked
            ' This relies on ValidateForm having already turned a blank buffer size into "0".
            .TransferBufferSize = Convert.ToInt32(TransferBufferSizeTextbox.Text)
            .UsePassiveMode = PassiveModeCheckbox.Checked
            .SSLVersion = SSLVersionLookupEdit.GetColumnValue(SSLVersionLookupEdit.Properties.Columns(0))
            .MaxSSLVersion = MaxSSLVersionLookupEdit.GetColumnValue(MaxSSLVersionLookupEdit.Properties.Columns(0))

        End With

        Return sftpC
    End Function

    ''' <summary>
    ''' Connects, changes to the default remote directory when one is entered, then uploads
    ''' "test.txt" under the same remote name. Any error is shown under an Information caption.
    ''' </summary>
    Private Sub UploadTestButton_Click(sender As Object, e As EventArgs)
        Try
            Dim sftpC As SFTPConnection = GetSFTPConnection()
            sftpC.Connect()
            If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
                sftpC.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
            End If
            sftpC.UploadFile("test.txt", "test.txt", True)
            Dim dlgResult As DialogResult = MessageHandler.ShowMessage("File uploaded", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same connection and directory steps as the upload test, then downloads a file, reporting
    ''' success or the exception message.
    ''' </summary>
    Private Sub DownloadTestButton_Click(sender As Object, e As EventArgs)
        Try
            Dim sftpC As SFTPConnection = GetSFTPConnection()
            sftpC.Connect()
            If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
                sftpC.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
            End If
            sftpC.DownloadFile("test1.txt", "test.txt", True)
            Dim dlgResult As DialogResult = MessageHandler.ShowMessage("File download", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the upload and download tests, this has no exception handling, so a failed connect or
    ''' create propagates out of the handler.
    ''' </summary>
    Private Sub CreateDirectoryTestButton_Click(sender As Object, e As EventArgs)
        Dim sftpC As SFTPConnection = GetSFTPConnection()
        sftpC.Connect()
        If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
            sftpC.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
        End If
        sftpC.CreateRemoteDirectory("testdirectory")
        MessageHandler.ShowMessage("directory created", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
    End Sub

    ''' <summary>
    ''' Removes the directory that the create test makes, working from the default remote directory
    ''' if one is entered. There is no exception handling here either.
    ''' </summary>
    Private Sub DeleteDirectoryTestButton_Click(sender As Object, e As EventArgs)
        Dim sftpC As SFTPConnection = GetSFTPConnection()
        sftpC.Connect()
        If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
            sftpC.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
        End If
        sftpC.DeleteRemoteDirectory("testdirectory")
        MessageHandler.ShowMessage("directory deleted", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes "test.txt" from the current or default remote directory, without exception handling.
    ''' </summary>
    Private Sub DeleteFileTestButton_Click(sender As Object, e As EventArgs)
        Dim sftpC As SFTPConnection = GetSFTPConnection()
        sftpC.Connect()
        If DefaultRemoteDirectoryTextbox.Text.Trim.Length > 0 Then
            sftpC.ChangeRemoteDirectory(DefaultRemoteDirectoryTextbox.Text)
        End If
        sftpC.DeleteRemoteFile("test.txt")
        MessageHandler.ShowMessage("remote file deleted", "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
    End Sub


    ''' <summary>
    ''' Copies the stored properties into the controls. Plain settings are read through the
    ''' Properties collection. The password, the proxy password and the key passphrase come from the
    ''' inner SFTPConnectionManager object's getter methods instead.
    ''' </summary>
    Private Sub LoadSavedDataIntoForm()

        With Me.currentConnectionManager
            ' DirectCast throws an InvalidCastException if InnerObject is not this connection
            ' manager type. The Load handler then reports that error.
            Dim sftpC As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager = DirectCast(currentConnectionManager.InnerObject, ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager)
            ' Setting the type can raise ConnectionTypeComboBox_EditValueChanged, which may force
            ' the authentication mode to ByPassword. The saved mode is assigned further down, so
            ' the stored value is what remains selected.
            ConnectionTypeComboBox.EditValue = CType(.Properties("ConnectionType").GetValue(currentConnectionManager), Enums.ConnectionTypeEnum)
            HostTextbox.Text = .Properties("Host").GetValue(currentConnectionManager).ToString
            PortTextbox.Text = .Properties("Port").GetValue(currentConnectionManager).ToString
            UsernameTextbox.Text = .Properties("Username").GetValue(currentConnectionManager).ToString
            PasswordTextbox.Text = sftpC.GetPassword
            TimeoutTextbox.Text = .Properties("Timeout").GetValue(currentConnectionManager).ToString
            DefaultRemoteDirectoryTextbox.Text = .Properties("DefaultRemoteDirectory").GetValue(currentConnectionManager).ToString
            ' The stored value is turned into text and parsed, so "True" and "False" map directly
            ' to the checkbox state.
            UseProxyCheckbox.Checked = Convert.ToBoolean(.Properties("UseProxy").GetValue(currentConnectionManager).ToString)
            ProxyTypeComboBox.EditValue = CType(.Properties("ProxyType").GetValue(currentConnectionManager), Enums.ProxyTypeEnum)
            ProxyHostTextbox.Text = .Properties("ProxyHost").GetValue(currentConnectionManager).ToString
            ProxyPortTextbox.Text = .Properties("ProxyPort").GetValue(currentConnectionManager).ToString
            ProxyUsernameTextbox.Text = .Properties("ProxyUsername").GetValue(currentConnectionManager).ToString
            ProxyPasswordTextbox.Text = sftpC.GetProxyPassword
            TransferBufferSizeTextbox.Text = .Properties("TransferBufferSize").GetValue(currentConnectionManager).ToString
            BinaryTransferCheckbox.Checked = Convert.ToBoolean(.Properties("UseBinaryTransfer").GetValue(currentConnectionManager))
            PassiveModeCheckbox.Checked = Convert.ToBoolean(.Properties("UsePassiveMode").GetValue(currentConnectionManager))
            IgnoreServerIPCheckbox.Checked = Convert.ToBoolean(.Properties("IgnoreServerIP").GetValue(currentConnectionManager))
            ReuseConnectionCheckbox.Checked = Convert.ToBoolean(.Properties("ReuseConnection").GetValue(currentConnectionManager))
            SSLVersionLookupEdit.EditValue = CType(.Properties("SSLVersion").GetValue(currentConnectionManager), Enums.SFTPSSLVersion)
            MaxSSLVersionLookupEdit.EditValue = CType(.Properties("MaxSSLVersion").GetValue(currentConnectionManager), Enums.SFTPSSLVersion)
            ' Assigning EditValue runs AuthenticationModeRadio_EditValueChanged, which shows
            ' either the password field or the key file fields.
            AuthenticationModeRadio.EditValue = CType(.Properties("AuthenticationMode").GetValue(currentConnectionManager), Enums.SFTPAuthenticationMode)
            PassphraseTextbox.Text = sftpC.GetKeyFilePassPhrase
            PrivateKeyTextbox.Text = .Properties("KeyFile").GetValue(currentConnectionManager).ToString

            'disable min and max dropdowns when sftpprovider
            SSLVersionLookupEdit.Enabled = CInt(.Properties("ConnectionType").GetValue(currentConnectionManager)) <> Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY
            MaxSSLVersionLookupEdit.Enabled = CInt(.Properties("ConnectionType").GetValue(currentConnectionManager)) <> Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY
            ' Captured last, so any later save keeps this name instead of generating a new one.
            OldConnectionName = .Properties("Name").GetValue(currentConnectionManager).ToString

        End With


    End Sub

    ''' <summary>
    ''' Passive mode and server-IP options are hidden for the legacy SFTP and FTPES types. Key-file
    ''' authentication (item 1) is allowed only for those two types, and any other type forces
    ''' ByPassword. Any exception raised here is swallowed without a message.
    ''' </summary>
    Private Sub ConnectionTypeComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles ConnectionTypeComboBox.EditValueChanged

        Try
            Dim connectiontype As Enums.ConnectionTypeEnum = Me.ConnectionTypeComboBox.GetColumnValue(ConnectionTypeComboBox.Properties.Columns(0))
            If connectiontype = Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY OrElse connectiontype = Enums.ConnectionTypeEnum.FTPES__FTP_over_explicit_TLS_or_SSL Then
                PassiveModeCheckbox.Visible = False
                IgnoreServerIPCheckbox.Visible = False
                AuthenticationModeRadio.Properties.Items(1).Enabled = True
            Else
                PassiveModeCheckbox.Visible = True
                IgnoreServerIPCheckbox.Visible = True
                AuthenticationModeRadio.Properties.Items(1).Enabled = False
                AuthenticationModeRadio.EditValue = Enums.SFTPAuthenticationMode.ByPassword
            End If

            ' SSL version selection is disabled only for the legacy SFTP type, so it remains
            ' available for FTPES even though that type hides the passive and server-IP options.
            SSLVersionLookupEdit.Enabled = connectiontype <> Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY
            MaxSSLVersionLookupEdit.Enabled = connectiontype <> Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Index 0 is ByPassword. Every other index switches to the key file layout, where
    ''' PasswordLabel is reused to caption the key file field.
    ''' </summary>
    Private Sub AuthenticationModeRadio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles AuthenticationModeRadio.SelectedIndexChanged

        If AuthenticationModeRadio.SelectedIndex = 0 Then
            PasswordLabel.Text = "Password:"
            PasswordTextbox.Visible = True
            PrivateKeyTextbox.Visible = False
            PassphraseTextbox.Visible = False
            PassphraseLabel.Visible = False
            Return
        End If

        PasswordLabel.Text = "Key File:"
        PrivateKeyTextbox.Visible = True
        PassphraseLabel.Visible = True
        PassphraseTextbox.Visible = True
        PasswordTextbox.Visible = False

    End Sub

    ''' <summary>
    ''' Applies the same layout as the index handler, but based on the enum value, so the layout
    ''' also follows EditValue when it is set from code in LoadSavedDataIntoForm or
    ''' ConnectionTypeComboBox_EditValueChanged.
    ''' </summary>
    Private Sub AuthenticationModeRadio_EditValueChanged(sender As Object, e As EventArgs) Handles AuthenticationModeRadio.EditValueChanged

        If CInt(AuthenticationModeRadio.EditValue) = Enums.SFTPAuthenticationMode.ByPassword Then
            PasswordLabel.Text = "Password:"
            PasswordTextbox.Visible = True
            PrivateKeyTextbox.Visible = False
            PassphraseTextbox.Visible = False
            PassphraseLabel.Visible = False
            Return
        End If

        PasswordLabel.Text = "Key File:"
        PrivateKeyTextbox.Visible = True
        PassphraseLabel.Visible = True
        PassphraseTextbox.Visible = True
        PasswordTextbox.Visible = False


    End Sub

    ''' <summary>
    ''' Any button on the key file editor opens a single-file picker that accepts any extension.
    ''' Cancelling the dialog keeps the existing path, and the chosen path is stored as plain text.
    ''' </summary>
    Private Sub PrivateKeyTextbox_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PrivateKeyTextbox.ButtonPressed
        Try
            Dim dlg As New OpenFileDialog
            dlg.DefaultExt = ""
            dlg.Filter = "Private Key Files (*.*)|*.*"
            dlg.Multiselect = False
            If dlg.ShowDialog = DialogResult.OK Then
                PrivateKeyTextbox.Text = dlg.FileName
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage("Could not select file. Error was " & ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
        End Try
    End Sub

End Class
End Namespace
