' Edits the settings of an Integration Services connection manager for an IMAP, POP3 or SMTP mail
' account. Initialize must hand over the connection manager and its sibling connections before the
' form loads. Load fills the two lookups and then copies the manager's stored properties into the
' controls. The change handlers show or hide controls and pick default ports. Test builds a
' throwaway connection from the current control values and calls TestConnect. Save validates,
' writes every control back through the manager's Properties collection and sets DialogResult to
' OK.
Imports ZENMEFEN.TaskFactory.Enums
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.EmailConnectionManager
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins

Namespace EmailConnectionManager.UI
Public Class EmailSourceConnectionManagerForm

    ''' <summary>
    ''' The runtime wrapper being edited: its Properties collection is read on load and written on
    ''' save, and its ID keeps it out of its own name-collision check.
    ''' </summary>
    Private mConnectionManager As ConnectionManager
    ''' <summary>
    ''' Sibling connections searched by GetConnectionName so a generated name does not clash with
    ''' another manager.
    ''' </summary>
    Private mConnections As Connections
    Private mServiceProvider As IServiceProvider
    ''' <summary>
    ''' Holds the existing name captured on load. When it is non-empty, GetConnectionName returns it
    ''' unchanged, so editing the server address does not rename an existing connection.
    ''' </summary>
    Private mConnectionName As String = String.Empty


    ''' <summary>
    ''' Must run before the form is shown, because Load and Save read these fields.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As IServiceProvider, ByVal connections As Connections)
        mConnectionManager = connectionManager
        mServiceProvider = serviceProvider
        mConnections = connections
    End Sub

    Public Sub New()

        ' Skin setup runs before InitializeComponent so the controls are created under the chosen
        ' skin; any exception is swallowed so the form still opens with the default look.
        Try
            UserLookAndFeel.Default.SkinName = "Black"
            SkinManager.EnableFormSkins()
            LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Fills the lookup only once: the DataSource check stops a second call from adding duplicate
    ''' columns.
    ''' </summary>
    Private Sub LoadAccountTypeComboBox()

        If AccountTypeComboBox.Properties.DataSource Is Nothing Then

            Dim list As New List(Of ListItem)

            For Each value As Object In System.Enum.GetValues(GetType(MailAccountTypeEnum))
                ' "__" is replaced before "_", so a name like A__B_C becomes "A - B C"; in the
                ' reverse order the double underscore would turn into two spaces.
                list.Add(New ListItem With {.Value = value, .Text = System.Enum.GetName(GetType(MailAccountTypeEnum), value).Replace("__", " - ").Replace("_", " ")})
            Next

            ' Column 0 holds the raw enum value and is hidden; every other method reads the
            ' selection back through GetColumnValue on Columns(0).
            AccountTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            AccountTypeComboBox.Properties.Columns(0).Visible = False
            AccountTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            AccountTypeComboBox.Properties.Columns(1).Caption = "Connection Type"

            '' set the combo box properties
            AccountTypeComboBox.Properties.DisplayMember = "Text"
            AccountTypeComboBox.Properties.ValueMember = "Value"
            AccountTypeComboBox.Properties.DataSource = list

        End If

    End Sub

    ''' <summary>
    ''' Same pattern as LoadAccountTypeComboBox, but for the encryption enum, with the target lookup
    ''' passed in.
    ''' </summary>
    Private Sub LoadEncryptedConnectionComboBox(ByVal comboBox As DevExpress.XtraEditors.LookUpEdit)

        ' get the enums and show their names in the combo box
        If comboBox.Properties.DataSource Is Nothing Then

            Dim list As New List(Of ListItem)

            For Each value As Object In System.Enum.GetValues(GetType(MailEncryptionTypeEnum))
                list.Add(New ListItem With {.Value = value, .Text = System.Enum.GetName(GetType(MailEncryptionTypeEnum), value).Replace("__", " - ").Replace("_", " ")})
            Next

            comboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            comboBox.Properties.Columns(0).Visible = False
            comboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            comboBox.Properties.Columns(1).Caption = "Connection Type"

            '' set the combo box properties
            comboBox.Properties.DisplayMember = "Text"
            comboBox.Properties.ValueMember = "Value"
            comboBox.Properties.DataSource = list

        End If

    End Sub

    ''' <summary>
    ''' The lookups must have data sources before LoadFormPropertiesFromConnectionManager sets their
    ''' EditValue, so the stored values can resolve to rows.
    ''' </summary>
    Private Sub EmailSourceConnectionManagerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            LoadAccountTypeComboBox()
            LoadEncryptedConnectionComboBox(EncryptedConnectionComboBox)
            LoadFormPropertiesFromConnectionManager()

        Catch ex As Exception

            ' Any load error is shown, and the form stays open with whatever was filled so far.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)

        End Try

    End Sub

    ''' <summary>
    ''' Builds a new connection object from the controls, not from the saved manager, so Test checks
    ''' unsaved edits. If the selected value matches none of the three cases, connection stays
    ''' Nothing and the shared assignments below throw, which the caller's Catch reports.
    ''' </summary>
    Private Function GetConnection() As BaseMailConnection

        Dim connection As BaseMailConnection = Nothing

        ' CInt of an empty selection gives 0, which then falls through the Select Case.
        Dim mailAccountType As MailAccountTypeEnum = CInt(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns(0)))
        Select Case mailAccountType

            Case MailAccountTypeEnum.IMAP

                connection = New EmailConnectionManager.ImapConnectionManager()

                ' DirectCast throws InvalidCastException unless ImapConnectionManager implements
                ' IMapConnection.
                Dim imapConnection As IMapConnection = DirectCast(connection, IMapConnection)
                Dim encryptionType As MailEncryptionTypeEnum = CInt(EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns(0)))
                imapConnection.EncryptionType = encryptionType

                ' Only IMAP carries a root folder; the other types ignore RootFolderTextbox.
                imapConnection.RootFolder = RootFolderTextbox.Text

            Case MailAccountTypeEnum.POP3

                connection = New EmailConnectionManager.Pop3ConnectionManager()

                Dim pop3Connection As IPop3Connection = DirectCast(connection, IPop3Connection)
                ' POP3 takes its SSL setting from the checkbox, while IMAP and SMTP take it from
                ' the encryption lookup.
                pop3Connection.UsesSSLConnection = ConnectionRequiresSSLCheckbox.Checked
                pop3Connection.ConnectionRequiresSPA = ConnectionRequiresSPA.Checked

            Case MailAccountTypeEnum.SMTP

                connection = New EmailConnectionManager.SMTPConnectionManager()

                Dim smtpConnection As IOutgoingMailConnection = DirectCast(connection, IOutgoingMailConnection)
                Dim encryptionType As MailEncryptionTypeEnum = CInt(EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns(0)))
                smtpConnection.EncryptionType = encryptionType

        End Select

        '' common to all
        connection.ServerPort = Convert.ToInt32(ServerPortNumberTextbox.Text)
        connection.ServerTimeout = Convert.ToInt32(TimeoutSecondsTextbox.Text)
        connection.Password = PasswordTextbox.Text
        connection.ServerAddress = ServerAddressTextbox.Text
        connection.UserName = UserNameTextBox.Text

        Return connection

    End Function

    ''' <summary>
    ''' On success, a hint is added when the user name is empty, because the server may have
    ''' accepted an anonymous connection.
    ''' </summary>
    Private Sub TestButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestButton.Click

        Try

            Dim connection As BaseMailConnection = Me.GetConnection()
            Dim mailAccountType As MailAccountTypeEnum = CInt(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns(0)))

            Dim infoMessage As String = String.Empty

            ' Any exception from TestConnect skips the success message and goes to the Catch.
            connection.TestConnect()
            infoMessage = "Test Connection Succeeded!"
            If connection.UserName = String.Empty Then
                infoMessage &= vbCrLf & vbCrLf & _
                               "Please be sure that if your email server requires a username and password " & vbCrLf & _
                               "that you fill in the username and password and test the connection again."
            End If

            MessageHandler.ShowMessage(infoMessage, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Also fires when Load sets EditValue, so this handler configures the controls for a stored
    ''' account type.
    ''' </summary>
    Private Sub AccountTypeComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AccountTypeComboBox.EditValueChanged

        ' Every branch starts from tab page 1 enabled; only an unrecognised type disables it in
        ' the Else branch.
        Dim accountType As Integer = CInt(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns(0)))

        '' default everything to enabled
        XtraTabControl1.TabPages(1).PageEnabled = True

        If accountType = MailAccountTypeEnum.POP3 Then

            ' update labels
            ServerEncryptionLabel.Text = "This server requires an encrypted connection (SSL):"
            ConnectionRequiresSSLCheckbox.Visible = True
            EncryptedConnectionComboBox.Visible = False

            ' set the default port number if the server port is zero
            If ServerPortNumberTextbox.Text.Length = 0 OrElse ServerPortNumberTextbox.Text = "0" Then
                ServerPortNumberTextbox.Text = "110"
            End If

            ConnectionRequiresSPA.Enabled = True

            ' The folders group is visible only for IMAP, matching the only type that uses
            ' RootFolder.
            FoldersGroup.Visible = False

        ElseIf accountType = MailAccountTypeEnum.IMAP Then 'IMAP

            ' set the default port number if the server port is zero
            If ServerPortNumberTextbox.Text.Length = 0 OrElse ServerPortNumberTextbox.Text = "0" Then
                ServerPortNumberTextbox.Text = "143"
            End If

            ' update labels
            ServerEncryptionLabel.Text = "Use the following type of encrypted connection:"
            ConnectionRequiresSSLCheckbox.Visible = False
            EncryptedConnectionComboBox.Visible = True

            ConnectionRequiresSPA.Enabled = False

            FoldersGroup.Visible = True

        ElseIf accountType = MailAccountTypeEnum.SMTP Then

            ' set the default port number if the server port is zero
            If ServerPortNumberTextbox.Text.Length = 0 OrElse ServerPortNumberTextbox.Text = "0" Then
                ServerPortNumberTextbox.Text = "25"
            End If

            ' update labels
            ServerEncryptionLabel.Text = "Use the following type of encrypted connection:"
            ConnectionRequiresSSLCheckbox.Visible = False
            EncryptedConnectionComboBox.Visible = True

            ConnectionRequiresSPA.Enabled = False

            FoldersGroup.Visible = False

        Else
            XtraTabControl1.TabPages(1).PageEnabled = False

        End If

    End Sub

    ''' <summary>
    ''' Overwrites the port on every change, with no empty-or-zero check: checked gives 995 and
    ''' unchecked gives 110. It also fires during load, before the stored port is restored.
    ''' </summary>
    Private Sub ConnectionRequiresSSLCheckbox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConnectionRequiresSSLCheckbox.CheckedChanged

        If ConnectionRequiresSSLCheckbox.Checked Then
            ServerPortNumberTextbox.Text = "995"
        Else
            ServerPortNumberTextbox.Text = "110"
        End If

    End Sub

    Private Sub EncryptedConnectionComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EncryptedConnectionComboBox.EditValueChanged

        Dim encryptionType As Integer = CInt(EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns(0)))

        ' Only IMAP changes the port here: SSL_TLS gives 993 and any other value gives 143. SMTP
        ' encryption changes leave the port alone.
        If CInt(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns(0))) = MailAccountTypeEnum.IMAP Then
            If encryptionType = MailEncryptionTypeEnum.SSL_TLS Then
                ServerPortNumberTextbox.Text = "993"
            Else
                ServerPortNumberTextbox.Text = "143"
            End If
        End If

    End Sub

    Private Sub GetMessagesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetMessagesButton.Click

    End Sub

    ''' <summary>
    ''' A non-empty validation message stops the save. DialogResult is set only after the properties
    ''' are written, so an exception leaves the dialog open.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try

            Dim message As String = ValidateForm()

            If message.Length > 0 Then
                MessageHandler.ShowMessage(message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Return
            End If

            SavePropertiesToConnectionManager()

            '' tell the form all is good, we want to save this information
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not save the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try

    End Sub

#Region " Private Methods "

    ''' <summary>
    ''' Keeps an existing name; otherwise derives one from the server address. On each collision it
    ''' appends "_" and a counter and rescans. Trace: siblings "EmailConnectionManager.mail" and
    ''' "EmailConnectionManager.mail_0" give "…mail_0" and then "…mail_0_1", because suffixes stack
    ''' onto the previous name. The manager being edited is skipped by ID.
    ''' </summary>
    Private Function GetConnectionName() As String

        If Not mConnectionName Is Nothing AndAlso mConnectionName.Length > 0 Then
            Return mConnectionName
        End If

        Dim tempName As String = "EmailConnectionManager." & ServerAddressTextbox.Text

        Dim index As Integer = 0
        While True

            Dim found As Boolean = False
            For Each connMan As ConnectionManager In mConnections
                If mConnectionManager.ID <> connMan.ID Then
                    If connMan.Name = tempName Then
                        tempName = tempName & "_" & CStr(index)
                        index += 1
                        found = True
                        Exit For
                    End If
                End If
            Next

            If Not found Then
                Exit While
            End If

        End While

        Return tempName

    End Function

    ''' <summary>
    ''' Writes by property-name strings that must match the manager's properties. Every control is
    ''' saved whatever the account type, so values in hidden controls are stored too.
    ''' </summary>
    Private Sub SavePropertiesToConnectionManager()

        Dim connectionName As String = GetConnectionName()
        With mConnectionManager
            .Properties("Name").SetValue(mConnectionManager, connectionName)
            .Properties("MailAccountType").SetValue(mConnectionManager, AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns(0)))
            .Properties("ServerAddress").SetValue(mConnectionManager, ServerAddressTextbox.Text)
            .Properties("UserName").SetValue(mConnectionManager, UserNameTextBox.Text)
            .Properties("Password").SetValue(mConnectionManager, PasswordTextbox.Text)
            ' Unguarded conversion; on the Save path ValidateForm has already rejected non-numeric
            ' timeouts.
            .Properties("ServerTimeout").SetValue(mConnectionManager, Convert.ToInt32(TimeoutSecondsTextbox.Text))
            .Properties("RootFolder").SetValue(mConnectionManager, RootFolderTextbox.Text)
            .Properties("RequiresSSLConnection").SetValue(mConnectionManager, ConnectionRequiresSSLCheckbox.Checked)
            .Properties("EncryptedConnectionType").SetValue(mConnectionManager, EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns(0)))

            Dim portCheck As Int32
            ' Unparsable or blank text stores 0 rather than throwing.
            If ServerPortNumberTextbox.Text.Trim.Length > 0 AndAlso Int32.TryParse(ServerPortNumberTextbox.Text, portCheck) Then
                .Properties("ServerPort").SetValue(mConnectionManager, Convert.ToInt32(ServerPortNumberTextbox.Text))
            Else
                .Properties("ServerPort").SetValue(mConnectionManager, 0)
            End If

            .Properties("ConnectionRequiresSPA").SetValue(mConnectionManager, ConnectionRequiresSPA.Checked)

        End With

    End Sub

    ''' <summary>
    ''' Does nothing when no manager was supplied, leaving the controls at their designer values.
    ''' </summary>
    Private Sub LoadFormPropertiesFromConnectionManager()

        If Not mConnectionManager Is Nothing Then

            With mConnectionManager

                ' The password is the only value read through the inner object's GetPassword
                ' instead of Properties. The cast throws if InnerObject is not an
                ' EmailConnectionManager, and the Load handler reports that error.
                Dim emailManager As EmailConnectionManager = DirectCast(mConnectionManager.InnerObject, EmailConnectionManager)
                ' Setting EditValue raises AccountTypeComboBox_EditValueChanged, which sets
                ' visibility and may fill in a default port.
                AccountTypeComboBox.EditValue = CType(CInt(.Properties("MailAccountType").GetValue(mConnectionManager)), MailAccountTypeEnum)
                ServerAddressTextbox.Text = .Properties("ServerAddress").GetValue(mConnectionManager).ToString()
                UserNameTextBox.Text = .Properties("UserName").GetValue(mConnectionManager).ToString()
                PasswordTextbox.Text = emailManager.GetPassword
                TimeoutSecondsTextbox.Text = .Properties("ServerTimeout").GetValue(mConnectionManager).ToString()
                RootFolderTextbox.Text = .Properties("RootFolder").GetValue(mConnectionManager).ToString()
                ' Reads the value as text and parses "True"/"False"; this raises the SSL checkbox
                ' handler, which overwrites the port.
                ConnectionRequiresSSLCheckbox.Checked = Convert.ToBoolean(.Properties("RequiresSSLConnection").GetValue(mConnectionManager).ToString)
                ' Can raise the encryption handler, which sets 993 or 143 for IMAP.
                EncryptedConnectionComboBox.EditValue = CType(CInt(.Properties("EncryptedConnectionType").GetValue(mConnectionManager)), MailEncryptionTypeEnum)
                ' Restored after the SSL checkbox and encryption lookup so the stored port wins
                ' over the ports their handlers just wrote.
                ServerPortNumberTextbox.Text = .Properties("ServerPort").GetValue(mConnectionManager).ToString()
                ConnectionRequiresSPA.Checked = Convert.ToBoolean(.Properties("ConnectionRequiresSPA").GetValue(mConnectionManager))

                ' The name is captured only when a server address is stored, so a new, blank
                ' manager gets a generated name on save.
                If ServerAddressTextbox.Text.Length > 0 Then
                    mConnectionName = .Properties("Name").GetValue(mConnectionManager).ToString
                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Returns all problems found, one per line; an empty string means the form is valid. The port
    ''' and timeout only need to parse as Int32, so negative values pass.
    ''' </summary>
    Private Function ValidateForm() As String

        Dim message As String = String.Empty

        '' must have account type selected
        If AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns(0)) Is Nothing Then
            message &= "Select the account type." & System.Environment.NewLine
        End If

        '' must have server address
        If ServerAddressTextbox.Text.Trim.Length = 0 Then
            message &= "Enter the mail server address." & System.Environment.NewLine
        End If

        '' check port number
        Dim tempValue As Int32
        If Not Int32.TryParse(ServerPortNumberTextbox.Text, tempValue) Then
            message &= "Invalid server port." & System.Environment.NewLine
        End If

        '' check timeout
        If Not Int32.TryParse(TimeoutSecondsTextbox.Text, tempValue) Then
            message &= "Invalid connection timeout value." & System.Environment.NewLine
        End If

        Return message

    End Function
#End Region

End Class
End Namespace
