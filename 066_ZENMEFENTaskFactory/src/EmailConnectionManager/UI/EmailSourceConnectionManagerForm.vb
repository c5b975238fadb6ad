' Edits the mail connection stored in an SSIS connection manager through a skinned dialog.
' Initialize supplies the manager and the package's connection collection. On load, the two lookup
' combos are filled from enums and the manager's stored properties are copied into the controls.
' Changing the account type switches which encryption control is shown and may set a default port,
' and Test builds a throwaway connection object from the controls and calls TestConnect. Save
' validates the input, picks a unique name, writes every control back to the manager's properties
' and closes with OK.
Imports ZENMEFEN.TaskFactory.Enums
Imports Microsoft.SqlServer.Dts.Runtime

Namespace EmailConnectionManager.UI

Public Class EmailSourceConnectionManagerForm

    ''' <summary>
    ''' The manager being edited. It is read when the form loads and written on save, and its ID
    ''' keeps it from clashing with its own name during the uniqueness check.
    ''' </summary>
    Private _connectionManager As ConnectionManager
    ''' <summary>
    ''' The package's connections, scanned by SelectConnectionName for names that are already taken.
    ''' </summary>
    Private _connections As Connections

    Private _serviceProvider As IServiceProvider

    ''' <summary>
    ''' Stays empty for a new connection. It is set on load only when a server address was stored,
    ''' and when it is non-empty SelectConnectionName returns it unchanged.
    ''' </summary>
    Private _startingConnectionName As String = String.Empty

    Public Sub New()
        ' Any skin setup failure is swallowed, so the form still initializes with the default
        ' look.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must run before the form loads, because the Load handler copies values from
    ''' _connectionManager. With Nothing, the controls keep their designer defaults.
    ''' </summary>
    Public Sub Initialize(ByVal connectionManager As ConnectionManager, ByVal serviceProvider As IServiceProvider, ByVal connections As Connections)
        _connectionManager = connectionManager
        _serviceProvider = serviceProvider
        _connections = connections
    End Sub

    Private Sub LoadAllAccountTypesIntoCombo()
        ' The DataSource check makes a second call a no-op, so the columns are not added twice.
        If AccountTypeComboBox.Properties.DataSource Is Nothing Then
            'create a list of all the types of account providers
            Dim ourList As List(Of ListItem) = New List(Of ListItem)()

            For Each accountType In System.Enum.GetValues(GetType(ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum))
                ' Replacing "__" before "_" turns Pop3__For_Reading_Emails into "Pop3 - For
                ' Reading Emails". In the other order, the double underscore would become two
                ' spaces.
                ourList.Add(New ListItem() With {.Value = accountType, .Text = System.Enum.GetName(GetType(ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum), accountType).Replace("__", " - ").Replace("_", " ")})
            Next

            'Set up columns and display values
            AccountTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            ' Column 0 holds the raw enum value and is hidden. Every
            ' GetColumnValue(Columns.Item(0)) call in this form reads the selected enum through
            ' it, so the column order must stay Value then Text.
            AccountTypeComboBox.Properties.Columns.Item(0).Visible = False

            AccountTypeComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            AccountTypeComboBox.Properties.Columns.Item(1).Caption = "Connection Type"
            AccountTypeComboBox.Properties.DisplayMember = "Text"
            AccountTypeComboBox.Properties.ValueMember = "Value"

            AccountTypeComboBox.Properties.DataSource = ourList
        End If
    End Sub

    ''' <summary>
    ''' Applies the same hidden-value and visible-text layout as the account combo to any lookup
    ''' passed in, guarded the same way against repeat calls.
    ''' </summary>
    Private Sub LoadAllEncryptionTypesIntoCombo(ByVal combo As DevExpress.XtraEditors.LookUpEdit)
        If combo.Properties.DataSource Is Nothing Then
            'create a list of all the types of encryption
            Dim ourList As List(Of ListItem) = New List(Of ListItem)()

            For Each enumType In System.Enum.GetValues(GetType(ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum))
                ourList.Add(New ListItem() With {.Value = enumType, .Text = System.Enum.GetName(GetType(ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum), enumType).Replace("__", " - ").Replace("_", " ")})
            Next

            'Set up columns and display values
            combo.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            combo.Properties.Columns.Item(0).Visible = False

            combo.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            combo.Properties.Columns.Item(1).Caption = "Connection Type"
            combo.Properties.DisplayMember = "Text"
            combo.Properties.ValueMember = "Value"

            combo.Properties.DataSource = ourList
        End If
    End Sub

    Private Sub SendForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            LoadAllAccountTypesIntoCombo()
            LoadAllEncryptionTypesIntoCombo(EncryptedConnectionComboBox)
            ' Runs after both combos are bound, so the EditValues loaded from the manager have
            ' items to match.
            SetControlValuesFromConnectionManager()
        Catch ex As Exception
            ' Any load failure is only reported, and the form still opens with whatever values
            ' were set before the exception.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Function GenerateConnection() As BaseMailConnection
        ' The selected type is read from the hidden value column. If it matches none of the three
        ' cases, theConnection stays Nothing and the assignments below raise, which
        ' TestButton_Click reports as an error.
        Dim accountType As ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum = CType(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum)
        Dim theConnection As BaseMailConnection = Nothing
        Select Case accountType
            Case ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.Pop3__For_Reading_Emails
                theConnection = New Pop3ConnectionManager()
                ' Only POP3 uses the SSL and SPA checkboxes. IMAP and SMTP take their encryption
                ' from the combo instead.
                CType(theConnection, IPop3Connection).UsesSSLConnection = ConnectionRequiresSSLCheckbox.Checked
                CType(theConnection, IPop3Connection).ConnectionRequiresSPA = ConnectionRequiresSPA.Checked
            Case ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.IMAP__For_Reading_Emails
                theConnection = New IMapConnectionManager()
                Dim encryptedConnection As ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum = CType(EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum)
                CType(theConnection, IMapConnection).EncryptionType = encryptedConnection
                CType(theConnection, IMapConnection).RootFolder = RootFolderTextbox.Text
            Case ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.SMTP__For_Sending_Emails
                theConnection = New SMTPConnectionManager()
                Dim encryptedConnection As ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum = CType(EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum)
                CType(theConnection, IOutgoingMailConnection).EncryptionType = encryptedConnection
        End Select

        'set up the rest for them
        theConnection.ServerPort = Convert.ToInt32(ServerPortNumberTextbox.Text)
        ' Convert.ToInt32 throws on blank or non-numeric port or timeout text. Test does not call
        ' ValidateInput first, so such input reaches the caller's Catch and is shown as an error.
        theConnection.ServerTimeout = Convert.ToInt32(TimeoutSecondsTextbox.Text)
        theConnection.Password = PasswordTextbox.Text
        theConnection.ServerAddress = ServerAddressTextbox.Text
        theConnection.UserName = UserNameTextBox.Text
        Return theConnection
    End Function

    Private Sub TestButton_Click(sender As Object, e As EventArgs) Handles TestButton.Click
        Dim accountType As ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum = CType(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum)

        Try
            ' The connection is built only for this test and then discarded. The manager's
            ' properties change only through SaveButton_Click.
            Dim theConnection As BaseMailConnection = GenerateConnection()

            Dim resultString As String = String.Empty

            theConnection.TestConnect()

            resultString = "Test Connection Succeeded!"

            ' A blank user name still counts as success, but the message warns that an anonymous
            ' connect may not prove the credentials.
            If theConnection.UserName = String.Empty Then
                resultString += vbCrLf + vbCrLf + "Please be sure that if your email server requires a username and password " + vbCrLf + "that you fill in the username and password and test the connection again."
            End If

            MessageHandler.ShowMessage(resultString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Sub AccountTypeComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles AccountTypeComboBox.EditValueChanged
        Dim accountType As ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum = CType(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum)

        ' The second tab is enabled for each of the three known types and disabled in the Else
        ' branch for anything else.
        XtraTabControl1.TabPages(1).PageEnabled = True

        If accountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.Pop3__For_Reading_Emails Then
            ServerEncryptionLabel.Text = "This server requires an encrypted connection (SSL):"
            ConnectionRequiresSSLCheckbox.Visible = True
            EncryptedConnectionComboBox.Visible = False

            ' A default port is filled in only when the box is blank or "0", so a port already
            ' entered survives a type switch. For example, switching from POP3 with 110 to IMAP
            ' keeps 110.
            If ServerPortNumberTextbox.Text.Length = 0 OrElse ServerPortNumberTextbox.Text = "0" Then
                ServerPortNumberTextbox.Text = "110"
            End If

            ConnectionRequiresSPA.Enabled = True
            FoldersGroup.Visible = False
        ElseIf accountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.IMAP__For_Reading_Emails Then

            If ServerPortNumberTextbox.Text.Length = 0 OrElse ServerPortNumberTextbox.Text = "0" Then
                ServerPortNumberTextbox.Text = "143"
            End If

            ServerEncryptionLabel.Text = "Use the following type of encrypted connection:"
            ConnectionRequiresSSLCheckbox.Visible = False
            EncryptedConnectionComboBox.Visible = True
            ConnectionRequiresSPA.Enabled = False

            FoldersGroup.Visible = True
        ElseIf accountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.SMTP__For_Sending_Emails Then
            If ServerPortNumberTextbox.Text.Length = 0 OrElse ServerPortNumberTextbox.Text = "0" Then
                ServerPortNumberTextbox.Text = "25"
            End If

            ServerEncryptionLabel.Text = "Use the following type of encrypted connection:"
            ConnectionRequiresSSLCheckbox.Visible = False
            EncryptedConnectionComboBox.Visible = True
            ConnectionRequiresSPA.Enabled = False

            FoldersGroup.Visible = False
        Else
            XtraTabControl1.TabPages(1).PageEnabled = False
        End If
    End Sub

    Private Sub ConnectionRequiresSSLCheckbox_CheckedChanged(sender As Object, e As EventArgs) Handles ConnectionRequiresSSLCheckbox.CheckedChanged
        ' Toggling SSL overwrites the port with 995 or 110, even if the user had entered a custom
        ' port.
        If ConnectionRequiresSSLCheckbox.Checked Then
            ServerPortNumberTextbox.Text = "995"
        Else
            ServerPortNumberTextbox.Text = "110"
        End If
    End Sub

    Private Sub EncryptedConnectionComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles EncryptedConnectionComboBox.EditValueChanged
        Dim encryptedConnection As ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum = CType(EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum)

        Dim accountType As ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum = CType(AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns.Item(0)), ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum)

        ' Only IMAP gets an automatic port from the encryption choice. For SMTP, changing
        ' encryption leaves the port alone.
        If (accountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.IMAP__For_Reading_Emails) Then
            If (encryptedConnection = ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum.SSL) Then
                ServerPortNumberTextbox.Text = "993"
            Else
                ServerPortNumberTextbox.Text = "143"
            End If
        End If
    End Sub

    Private Sub GetMessagesButton_Click(sender As Object, e As EventArgs) Handles GetMessagesButton.Click
    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        Try
            Dim errorString As String = ValidateInput()
            ' Validation messages are shown as information. The form stays open because
            ' DialogResult is not set.
            If errorString.Length > 0 Then
                MessageHandler.ShowMessage(errorString, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            SetConnectionInfoOnManager()

            ' Setting DialogResult on a modal dialog closes it with OK for the caller.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowErrorMessage("Could not save the connection manager: " & ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    Private Function SelectConnectionName() As String
        ' An existing connection keeps the name it was loaded with. Only new connections get a
        ' name derived from the server address.
        If _startingConnectionName IsNot Nothing AndAlso _startingConnectionName.Length > 0 Then
            Return _startingConnectionName
        End If

        'Defines the SSIS connectionManager's name and lets the user know if it changes
        Dim newConnectionName As String = "EmailConnectionManager." & ServerAddressTextbox.Text

        Dim i As Integer = 0

        'If a Connection with this name already exists add an integer to the end of the name so that the name is unique
RestartSearch:
        ' After each rename the enumeration restarts from the beginning, and the suffix is
        ' appended to the already renamed value. With "X" and "X_0" both taken, "X" becomes "X_0"
        ' (i=1), clashes again, and ends as "X_0_1".
        Dim connIter As ConnectionEnumerator = _connections.GetEnumerator()
        While connIter.MoveNext()
            Dim c As ConnectionManager = connIter.Current

            ' The manager being edited is skipped by ID, so its own current name never counts as a
            ' clash.
            If Not (_connectionManager.ID = c.ID) Then
                If c.Name = newConnectionName Then
                    newConnectionName = newConnectionName & "_" & i
                    i = i + 1
                    'restart the loop to ensure we didnt rename it to a name already used
                    GoTo RestartSearch
                End If
            End If
        End While

        Return newConnectionName

    End Function

    ''' <summary>
    ''' Each control is written through the manager's property bag by string name. These names must
    ''' match those read back in SetControlValuesFromConnectionManager, or load and save drift
    ''' apart.
    ''' </summary>
    Private Sub SetConnectionInfoOnManager()
        'Put the connection name into the connection manager
        Dim newConnectionName As String = SelectConnectionName()

        Dim connMgr As ConnectionManager = _connectionManager
        'Set the email connection properties

        'set core name stuff
        connMgr.Properties("Name").SetValue(_connectionManager, newConnectionName)

        'set specific Email connection properties
        connMgr.Properties("MailAccountType").SetValue(_connectionManager, AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns.Item(0)))
        connMgr.Properties("ServerAddress").SetValue(_connectionManager, ServerAddressTextbox.Text)
        connMgr.Properties("UserName").SetValue(_connectionManager, UserNameTextBox.Text)
        connMgr.Properties("Password").SetValue(_connectionManager, PasswordTextbox.Text)
        connMgr.Properties("ServerTimeout").SetValue(_connectionManager, Convert.ToInt32(TimeoutSecondsTextbox.Text))
        ' Root folder, SSL flag and encryption type are stored whatever the account type, so
        ' switching type later restores every field.
        connMgr.Properties("RootFolder").SetValue(_connectionManager, RootFolderTextbox.Text)
        connMgr.Properties("RequiresSSLConnection").SetValue(_connectionManager, ConnectionRequiresSSLCheckbox.Checked)
        connMgr.Properties("EncryptedConnectionType").SetValue(_connectionManager, EncryptedConnectionComboBox.GetColumnValue(EncryptedConnectionComboBox.Properties.Columns.Item(0)))

        ' A blank or non-numeric port is stored as 0. When called from Save, ValidateInput has
        ' already rejected text that TryParse refuses, so this path normally takes the parsed
        ' value.
        If ServerPortNumberTextbox.Text.Trim().Length > 0 Then
            Dim portValue As Int32
            If Int32.TryParse(ServerPortNumberTextbox.Text, portValue) Then
                connMgr.Properties("ServerPort").SetValue(_connectionManager, Convert.ToInt32(ServerPortNumberTextbox.Text))
            Else
                connMgr.Properties("ServerPort").SetValue(_connectionManager, 0)
            End If
        Else
            connMgr.Properties("ServerPort").SetValue(_connectionManager, 0)
        End If

        connMgr.Properties("ConnectionRequiresSPA").SetValue(_connectionManager, ConnectionRequiresSPA.Checked)
        connMgr.Properties("ReuseConnection").SetValue(_connectionManager, ReuseConnectionCheckbox.Checked)

    End Sub

    Private Sub SetControlValuesFromConnectionManager()
        If _connectionManager Is Nothing Then
            Exit Sub
        End If
        Dim connMgr As ConnectionManager = _connectionManager

        ' The password comes from the inner EmailConnectionManager's GetPassword, not from the
        ' Password property used on save.
        Dim connection As EmailConnectionManager = _connectionManager.InnerObject

        ' Setting EditValue raises AccountTypeComboBox_EditValueChanged, which rearranges the
        ' controls and may put a default port in an empty box.
        AccountTypeComboBox.EditValue = CType(connMgr.Properties("MailAccountType").GetValue(_connectionManager), ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum)
        ServerAddressTextbox.Text = connMgr.Properties("ServerAddress").GetValue(_connectionManager).ToString()
        UserNameTextBox.Text = connMgr.Properties("UserName").GetValue(_connectionManager).ToString()
        PasswordTextbox.Text = connection.GetPassword()

        TimeoutSecondsTextbox.Text = connMgr.Properties("ServerTimeout").GetValue(_connectionManager).ToString()

        RootFolderTextbox.Text = connMgr.Properties("RootFolder").GetValue(_connectionManager).ToString()
        ' The stored value goes through ToString and Convert.ToBoolean, so it must read as "True"
        ' or "False". A change here raises the SSL handler, which resets the port to 995 or 110.
        ConnectionRequiresSSLCheckbox.Checked = Convert.ToBoolean(connMgr.Properties("RequiresSSLConnection").GetValue(_connectionManager).ToString())
        EncryptedConnectionComboBox.EditValue = CType(connMgr.Properties("EncryptedConnectionType").GetValue(_connectionManager), ZENMEFEN.TaskFactory.Enums.MailEncryptionTypeEnum)
        ' The port is loaded after the account, SSL and encryption values on purpose. Their change
        ' handlers can overwrite the port, and this line restores the saved number last.
        ServerPortNumberTextbox.Text = connMgr.Properties("ServerPort").GetValue(_connectionManager).ToString()
        ConnectionRequiresSPA.Checked = Convert.ToBoolean(connMgr.Properties("ConnectionRequiresSPA").GetValue(_connectionManager))
        ReuseConnectionCheckbox.Checked = Convert.ToBoolean(connMgr.Properties("ReuseConnection").GetValue(_connectionManager))

        ' The name is remembered only when a server address was loaded. A manager with no stored
        ' address gets a generated name on save.
        If ServerAddressTextbox.Text.Length > 0 Then
            'Store the original name so when the server is compared we dont get false outcomes
            _startingConnectionName = connMgr.Properties("Name").GetValue(_connectionManager).ToString()
        End If
    End Sub

    ''' <summary>
    ''' Validates the input -- displaying a string with the errors if there are any
    ''' </summary>
    ''' <returns>A string that is empty if there are no errors, and has a list of the errors otherwise</returns>
    Private Function ValidateInput() As String
        ' Messages accumulate one per line, and an empty result means the input passed.
        Dim validationString As String = String.Empty

        'Check stuff here
        If (AccountTypeComboBox.GetColumnValue(AccountTypeComboBox.Properties.Columns.Item(0))) Is Nothing Then
            ' A Nothing value from the hidden column means no account type is selected.
            validationString += "Select the account type." & Environment.NewLine
        End If

        If (ServerAddressTextbox.Text.Trim().Length = 0) Then
            validationString += "Enter the mail server address." & Environment.NewLine
        End If

        Dim intVal As Int32 = 0
        ' TryParse accepts any Int32, including 0 and negative numbers. Only non-numeric or
        ' out-of-range text is rejected here.
        If Not Int32.TryParse(ServerPortNumberTextbox.Text, intVal) Then
            validationString += "Invalid server port." & Environment.NewLine
        End If

        If Not Int32.TryParse(TimeoutSecondsTextbox.Text, intVal) Then
            validationString += "Invalid connection timeout value." & Environment.NewLine
        End If

        Return validationString
    End Function

End Class
End Namespace
