' Provides the design-time settings dialog for a compression task: it reads the task's stored
' properties into DevExpress editors, lets the user edit them, and writes them back onto the
' TaskHost by property name. Main_Load first fills every combo with its choices and defaults, and
' then LoadPackageProperties replaces those defaults with any stored values. While the dialog is
' open, the combo handlers can start the host's own dialogs to create a variable or a file
' connection, and they reload the lists afterwards. On save, ValidateForm checks the source and
' destination choices before SaveTaskValues writes all the properties.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports System.Text

Namespace CompressionTask.UI
Public Class CompressionTaskForm
    Inherits BaseForm

    ''' <summary>
    ''' Format used to relabel the code page 437 entry in the encoding list, so an entry shown as
    ''' "X" becomes "Default Encoding (X)".
    ''' </summary>
    Private DefaultEncodingNameFormat As String = "Default Encoding ({0})"

#Region "Properties"

    Private mTaskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections
    Private mServiceProvider As System.IServiceProvider
    Private mConnectionString As String = String.Empty
    Private mConnectionService As IDtsConnectionService
    ''' <summary>
    ''' Holds the same TaskHost as mTaskHost, typed as a container, because it is the scope passed
    ''' in when a new variable is created.
    ''' </summary>
    Private dtsContainer As DtsContainer
    Private vars As Variables
    Private mDtsVariableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService
    Private parentWindow As System.Windows.Forms.IWin32Window

#End Region

#Region "Public Properties"

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Returns a fixed help key, and the setter ignores any value assigned to it.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-compression"
        End Get
        Set(ByVal value As String)
        End Set
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Applies the skin before InitializeComponent, so the controls are built with that look, and
    ''' swallows any skin error so that it cannot stop the dialog from opening.
    ''' </summary>
    Public Sub New(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal serviceProvider As System.IServiceProvider, ByVal connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService, variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
        MyBase.New()
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            ' I don't want this trivial exception to be sent to the error reporting system at this time.
        End Try
        InitializeComponent()
        Try
            IsFreeTask = False
            mTaskHost = taskHost
            ' TaskHost derives from DtsContainer, so the same object also serves as the container
            ' for variables created from this form.
            dtsContainer = taskHost
            mConnections = connections
            mServiceProvider = serviceProvider
            mConnectionService = connectionService
            mDtsVariableService = variableService
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

#End Region

#Region "Form methods"

    ''' <summary>
    ''' The order matters: each combo must hold its items and defaults before LoadPackageProperties
    ''' selects stored values in them. Any exception shows a message and skips the remaining steps,
    ''' so the later fields and the header text keep their designer values.
    ''' </summary>
    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            LoadComboBoxWithEnum(ZipActionComboBox, GetType(Enums.CompressionTaskActionEnum), "Task Action") '  Load Zip actions
            ZipActionComboBox.EditValue = Enums.CompressionTaskActionEnum.Compress
            LoadComboBoxWithEnum(CompressionLevelComboBox, GetType(Enums.CompressionLevelEnum), "Compression Level") ' Load Compression Levels
            CompressionLevelComboBox.EditValue = Enums.CompressionLevelEnum.Level9 ' setting default value
            LoadComboBoxWithEnum(CompressionTypeComboBox, GetType(Enums.CompressionTypeEnum), "Compression Type") ' Load Compression Types
            CompressionTypeComboBox.EditValue = Enums.CompressionTypeEnum.Zip ' setting default value
            LoadFileConnectionManagers(Me.SourceConnectionManagerComboBox, Me.mConnections, String.Empty, True) ' Load Source connection manager
            LoadFileConnectionManagers(Me.DestinationConnectionManagerComboBox, Me.mConnections, String.Empty, True) ' Load Destination connection manager
            LoadStringVariablesIntoComboBox(Me.SourceVariablesComboBox, String.Empty, mTaskHost.Variables) 'Load variables
            LoadStringVariablesIntoComboBox(Me.DestinationVariableComboBox, String.Empty, mTaskHost.Variables) 'Load variables
            ' Must run before LoadPackageProperties, because the stored code page is found by
            ' scanning this combo's items.
            LoadCharacterEncodingComboBox()
            LoadPackageProperties() ' load existing values.
            ' setting the user interface
            Me.TaskNameLabel.Text = "Compression Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to compress or decompress files"
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("CompressionTask_Small"), System.Drawing.Image)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one ListItem per installed encoding, with its display name as text and its code page
    ''' as value. It sorts them by ListItem's own comparison and preselects the entry whose code
    ''' page is 437, after relabeling that entry with DefaultEncodingNameFormat. If no encoding has
    ''' that code page, nothing is selected.
    ''' </summary>
    Private Sub LoadCharacterEncodingComboBox()
        Dim characterEncodingList = (From encInfo In System.Text.Encoding.GetEncodings() Select encInfo).ToList()
        Dim characterEncodingComboBoxItems = New List(Of ListItem)()

        characterEncodingList.ForEach(Sub(encInfo)
                                          characterEncodingComboBoxItems.Add(New ListItem() With {.Text = encInfo.DisplayName, .Value = encInfo.CodePage})
                                      End Sub)

        characterEncodingComboBoxItems.Sort()
        Dim defaultItem = (From item In characterEncodingComboBoxItems Where Convert.ToInt32(item.Value) = 437).FirstOrDefault
        If defaultItem IsNot Nothing Then
            defaultItem.Text = String.Format(DefaultEncodingNameFormat, defaultItem.Text)
        End If
        CharacterEncodingComboBox.Properties.Items.AddRange(characterEncodingComboBoxItems)
        CharacterEncodingComboBox.SelectedItem = defaultItem
    End Sub

    ''' <summary>
    ''' Stores guidance text in the Tag of every control in the source and destination groups,
    ''' chosen by action and compression type. For example, Decompress with Zip asks for a single
    ''' file as the source and a directory as the destination, while Compress with Zip accepts a
    ''' directory or a file as the source and a single file as the destination.
    ''' </summary>
    Private Sub ChangeHelpText()
        ' Exits early while either lookup has no data source bound yet, for instance when a
        ' value-change event fires before the combos are filled.
        If Me.CompressionTypeComboBox.Properties.DataSource Is Nothing OrElse Me.ZipActionComboBox.Properties.DataSource Is Nothing Then
            Exit Sub
        End If

        ' Column 0 of each lookup holds the enum value, so it is read as the value to compare
        ' against the enums.
        Dim selectedAction As Integer = CInt(Me.ZipActionComboBox.GetColumnValue(Me.ZipActionComboBox.Properties.Columns(0)))
        Dim selectedCompressionType As Enums.CompressionTypeEnum = CType(Me.CompressionTypeComboBox.GetColumnValue(Me.CompressionTypeComboBox.Properties.Columns(0)), Enums.CompressionTypeEnum)

        Dim bothDirectorySourceAndDestText As String = "Choose a connection manager / variable that points to a directory or single file."
        Dim singleFileSourceAndDestText As String = "Choose a connection manager / variable that points to a single file."
        Dim singleDirectorySourceAndDestText As String = "Choose a connection manager / variable that points to a directory."

        If selectedAction = Enums.CompressionTaskActionEnum.Decompress Then
            Select Case selectedCompressionType
                Case Enums.CompressionTypeEnum.Zip
                    SetTagsForGroup(Me.SourceGroupBox, singleFileSourceAndDestText)
                    SetTagsForGroup(Me.DestinationGroupControl, singleDirectorySourceAndDestText)
                Case Enums.CompressionTypeEnum.GZip
                    SetTagsForGroup(Me.SourceGroupBox, singleFileSourceAndDestText)
                    SetTagsForGroup(Me.DestinationGroupControl, bothDirectorySourceAndDestText)
                ' Any compression type other than Zip or GZip uses a single file on both sides
                ' when decompressing.
                Case Else
                    SetTagsForGroup(Me.SourceGroupBox, singleFileSourceAndDestText)
                    SetTagsForGroup(Me.DestinationGroupControl, singleFileSourceAndDestText)
            End Select
        Else
            If selectedCompressionType = Enums.CompressionTypeEnum.Zip Then
                SetTagsForGroup(Me.SourceGroupBox, bothDirectorySourceAndDestText)
                SetTagsForGroup(Me.DestinationGroupControl, singleFileSourceAndDestText)
            Else
                SetTagsForGroup(Me.SourceGroupBox, singleFileSourceAndDestText)
                SetTagsForGroup(Me.DestinationGroupControl, singleFileSourceAndDestText)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks only the group's direct child controls, not controls nested deeper, and treats each
    ''' one as a DevExpress BaseControl.
    ''' </summary>
    Private Sub SetTagsForGroup(ByVal group As GroupControl, ByVal tagText As String)
        For Each item As DevExpress.XtraEditors.BaseControl In group.Controls
            item.Tag = tagText
        Next
    End Sub

    ''' <summary>
    ''' The Zip settings group is enabled only for the Zip type, and the help text is then
    ''' recomputed because it depends on the type.
    ''' </summary>
    Private Sub CompressionTypeComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CompressionTypeComboBox.EditValueChanged
        Try
            Dim selectedCompressionType As Enums.CompressionTypeEnum = CType(Me.CompressionTypeComboBox.GetColumnValue(Me.CompressionTypeComboBox.Properties.Columns(0)), Enums.CompressionTypeEnum)

            If selectedCompressionType = Enums.CompressionTypeEnum.Zip Then
                Me.ZipSettingsGroupBox.Enabled = True
            Else
                Me.ZipSettingsGroupBox.Enabled = False
            End If

            ChangeHelpText()

        Catch ex As Exception
            ' Shows the error with no owner window, because this can fire while the form is still
            ' loading.
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Shows either the variable combo or the connection manager combo for the source, never both.
    ''' The label text tells the user which kind the visible combo expects.
    ''' </summary>
    Private Sub SourceVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceVariableCheckbox.CheckedChanged
        If SourceVariableCheckbox.Checked = True Then
            Me.SourceLabel.Text = "Select source variable:"
            Me.SourceVariablesComboBox.Visible = True
            Me.SourceConnectionManagerComboBox.Visible = False
        Else
            Me.SourceLabel.Text = "Source connection manager:"
            Me.SourceVariablesComboBox.Visible = False
            Me.SourceConnectionManagerComboBox.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Works like the source toggle, but for the destination side. LoadPackageProperties applies
    ''' the same label and visibility settings directly when it restores the destination.
    ''' </summary>
    Private Sub DestinationSourceVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestinationVariableCheckbox.CheckedChanged
        If DestinationVariableCheckbox.Checked = True Then
            Me.DestinationLabel.Text = "Select destination variable:"
            Me.DestinationVariableComboBox.Visible = True
            Me.DestinationConnectionManagerComboBox.Visible = False
        Else
            Me.DestinationLabel.Text = "Destination connection manager:"
            Me.DestinationVariableComboBox.Visible = False
            Me.DestinationConnectionManagerComboBox.Visible = True
        End If
    End Sub

#End Region

#Region "Form Methods"

    ''' <summary>
    ''' Returns every problem found, one per line, and an empty string means the form is valid. Only
    ''' the combo that the checkbox makes active is checked, and it fails when its selected item
    ''' still reads as SelectNewVariable or SelectConnectionManager.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim errorMessage As String = String.Empty
        If SourceVariableCheckbox.Checked = True Then
            If Me.SourceVariablesComboBox.SelectedItem.ToString = SelectNewVariable Then
                errorMessage += "Select the variable for the source." & System.Environment.NewLine
            End If
        Else
            If Me.SourceConnectionManagerComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                errorMessage += "Select the source connection manager." & System.Environment.NewLine
            End If
        End If

        If DestinationVariableCheckbox.Checked = True Then
            If Me.DestinationVariableComboBox.SelectedItem.ToString = SelectNewVariable Then
                errorMessage += "Select the variable for the destination." & System.Environment.NewLine
            End If
        Else
            If Me.DestinationConnectionManagerComboBox.SelectedItem.ToString = SelectConnectionManager Then
                errorMessage += "Select the destination connection manager." & System.Environment.NewLine
            End If
        End If

        Return errorMessage
    End Function

    ''' <summary>
    ''' On a validation failure it shows the collected messages and leaves the dialog open with
    ''' nothing saved. On success, setting DialogResult to OK closes the modal dialog.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            Dim errorMessage As String = ValidateForm()
            If errorMessage.Length > 0 Then
                MessageHandler.ShowMessage(errorMessage, "Cannot save task settings", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                Exit Sub
            End If

            SaveTaskValues()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            ' Exceptions from SaveTaskValues end up here, so properties written before the failing
            ' one stay set on the task host.
            MessageHandler.ShowErrorMessage("Could not save task properties: " & ex.Message, "Error", Nothing, False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Writes each setting onto the task host by property name. Enum settings are taken from column
    ''' 0 of their lookups, and the code page from the selected encoding ListItem's value.
    ''' </summary>
    Private Sub SaveTaskValues()
        SharedMethods.SetValue(mTaskHost, "TaskAction", ZipActionComboBox.GetColumnValue(Me.ZipActionComboBox.Properties.Columns(0)))
        SharedMethods.SetValue(mTaskHost, "ZipCompressionLevel", CompressionLevelComboBox.GetColumnValue(Me.CompressionLevelComboBox.Properties.Columns(0)))
        SharedMethods.SetValue(mTaskHost, "CompressionType", CompressionTypeComboBox.GetColumnValue(Me.CompressionTypeComboBox.Properties.Columns(0)))
        SharedMethods.SetValue(mTaskHost, "Password", PasswordText.Text)
        SharedMethods.SetValue(mTaskHost, "TemporaryDirectory", TemporaryDirectoryTextbox.Text)
        SharedMethods.SetValue(mTaskHost, "IsSourceVariable", SourceVariableCheckbox.Checked)
        SharedMethods.SetValue(mTaskHost, "IsDestinationVariable", DestinationVariableCheckbox.Checked)
        SharedMethods.SetValue(mTaskHost, "CreateSelfExtractingExe", CreateSelfExtractingCheckbox.Checked)
        SharedMethods.SetValue(mTaskHost, "IncludeSubdirectories", IncludeSubDirectoriesCheckbox.Checked)
        ' If no encoding is selected, EditValue is Nothing and reading Value throws, which
        ' SaveButton_Click reports as a save failure.
        SharedMethods.SetValue(mTaskHost, "CodePage", (CType(CharacterEncodingComboBox.EditValue, ListItem)).Value)

        ' Source and Destination hold a variable name or a connection manager name under the same
        ' property. The IsSourceVariable and IsDestinationVariable flags saved above record which
        ' kind it is.
        If SourceVariableCheckbox.Checked = True Then
            SharedMethods.SetValue(mTaskHost, "Source", SourceVariablesComboBox.SelectedItem)
        Else
            SharedMethods.SetValue(mTaskHost, "Source", SourceConnectionManagerComboBox.SelectedItem)
        End If

        If DestinationVariableCheckbox.Checked = True Then
            SharedMethods.SetValue(mTaskHost, "Destination", DestinationVariableComboBox.SelectedItem)
        Else
            SharedMethods.SetValue(mTaskHost, "Destination", DestinationConnectionManagerComboBox.SelectedItem)
        End If
        SharedMethods.SetValue(mTaskHost, "OverwriteDestination", OverwriteDestinationFileCheckbox.Checked)
    End Sub

    ''' <summary>
    ''' Restores each stored property only when it exists and is not an empty string, so missing
    ''' values keep the defaults set in Main_Load. Compression level is the only one with an
    ''' explicit fallback, to Level9. Setting the checkboxes fires their CheckedChanged handlers,
    ''' which switch the visible source and destination combos.
    ''' </summary>
    Private Sub LoadPackageProperties()
        If SharedMethods.GetProperty(mTaskHost, "TaskAction") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "TaskAction").ToString.Length > 0 Then
            ' The stored value is cast straight to the enum, so the lookup selects the row whose
            ' key matches it.
            Me.ZipActionComboBox.EditValue = CType(SharedMethods.GetProperty(mTaskHost, "TaskAction"), Enums.CompressionTaskActionEnum)
        End If

        If SharedMethods.GetProperty(mTaskHost, "ZipCompressionLevel") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "ZipCompressionLevel").ToString.Length > 0 Then
            Me.CompressionLevelComboBox.EditValue = CType(SharedMethods.GetProperty(mTaskHost, "ZipCompressionLevel"), Enums.CompressionLevelEnum)
        Else
            Me.CompressionLevelComboBox.EditValue = Enums.CompressionLevelEnum.Level9
        End If

        If SharedMethods.GetProperty(mTaskHost, "CompressionType") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "CompressionType").ToString.Length > 0 Then
            Me.CompressionTypeComboBox.EditValue = CType(SharedMethods.GetProperty(mTaskHost, "CompressionType"), Enums.CompressionTypeEnum)
        End If

        If SharedMethods.GetProperty(mTaskHost, "IsSourceVariable") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "IsSourceVariable").ToString.Length > 0 Then
            Me.SourceVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "IsSourceVariable"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "Password") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "Password").ToString.Length > 0 Then
            PasswordText.Text = SharedMethods.GetProperty(mTaskHost, "Password").ToString
        End If

        If SharedMethods.GetProperty(mTaskHost, "TemporaryDirectory") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "TemporaryDirectory").ToString.Length > 0 Then
            TemporaryDirectoryTextbox.Text = SharedMethods.GetProperty(mTaskHost, "TemporaryDirectory").ToString
        End If

        If SharedMethods.GetProperty(mTaskHost, "IsDestinationVariable") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "IsDestinationVariable").ToString.Length > 0 Then
            Me.DestinationVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "IsDestinationVariable"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "CreateSelfExtractingExe") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "CreateSelfExtractingExe").ToString.Length > 0 Then
            Me.CreateSelfExtractingCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "CreateSelfExtractingExe"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "IncludeSubdirectories") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "IncludeSubdirectories").ToString.Length > 0 Then
            Me.IncludeSubDirectoriesCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "IncludeSubdirectories"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "OverwriteDestination") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "OverwriteDestination").ToString.Length > 0 Then
            Me.OverwriteDestinationFileCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(mTaskHost, "OverwriteDestination"))
        End If

        If SharedMethods.GetProperty(mTaskHost, "CodePage") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "CodePage").ToString.Length > 0 Then

            Dim selectedItem As ListItem = Nothing
            ' A value that is not an integer makes Integer.Parse throw. Main_Load catches that,
            ' and the source and destination are then left unrestored.
            Dim codePage As Integer = Integer.Parse(SharedMethods.GetProperty(mTaskHost, "CodePage").ToString)
            ' Scans every item without stopping early, so if two entries share a code page, the
            ' last match wins. If there is no match, the default selection from
            ' LoadCharacterEncodingComboBox stays.
            For Each characterItem As ListItem In CharacterEncodingComboBox.Properties.Items
                If Convert.ToInt32(characterItem.Value) = codePage Then
                    selectedItem = characterItem
                End If
            Next

            If Not (selectedItem Is Nothing) Then
                CharacterEncodingComboBox.SelectedItem = selectedItem
            End If
        End If

        Dim source As String = String.Empty
        If SharedMethods.GetProperty(mTaskHost, "Source") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "Source").ToString.Length > 0 Then
            source = SharedMethods.GetProperty(mTaskHost, "Source").ToString
        End If

        Dim destination As String = String.Empty
        If SharedMethods.GetProperty(mTaskHost, "Destination") IsNot Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "Destination").ToString.Length > 0 Then
            destination = SharedMethods.GetProperty(mTaskHost, "Destination").ToString
        End If

        ' This runs after the IsSourceVariable flag is restored, so the stored name is selected in
        ' whichever combo that flag made active.
        If Me.SourceVariableCheckbox.Checked = True Then
            Me.SourceVariablesComboBox.SelectedItem = source
        Else
            Me.SourceConnectionManagerComboBox.SelectedItem = source
        End If

        ' Sets the label and visibility directly as well as selecting the stored name, so the
        ' destination view matches the flag even if CheckedChanged did not fire, for example
        ' because the value did not change.
        If Me.DestinationVariableCheckbox.Checked = True Then
            Me.DestinationVariableComboBox.SelectedItem = destination
            Me.DestinationLabel.Text = "Select destination variable:"
            Me.DestinationVariableComboBox.Visible = True
            Me.DestinationConnectionManagerComboBox.Visible = False
        Else
            Me.DestinationConnectionManagerComboBox.SelectedItem = destination
            Me.DestinationLabel.Text = "Destination connection manager:"
            Me.DestinationVariableComboBox.Visible = False
            Me.DestinationConnectionManagerComboBox.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' When the user picks CreateNewVariable, this fetches the variable service again from the
    ''' service provider and opens its prompt. On success it reloads both variable combos, selecting
    ''' the new variable in the source and keeping the current destination choice. On cancel it
    ''' returns the source to its first entry.
    ''' </summary>
    Private Sub SourceVariablesComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceVariablesComboBox.SelectedIndexChanged
        Try
            If Me.SourceVariablesComboBox.SelectedItem Is Nothing Then Exit Sub
            If Me.SourceVariablesComboBox.SelectedItem.ToString = CreateNewVariable Then
                Me.mDtsVariableService = TryCast(Me.mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
                Dim newVariable As Microsoft.SqlServer.Dts.Runtime.Variable = mDtsVariableService.PromptAndCreateVariable(Me.parentWindow, Me.dtsContainer)
                If Not newVariable Is Nothing Then
                    LoadStringVariablesIntoComboBox(Me.SourceVariablesComboBox, newVariable.Name, mTaskHost.Variables) 'Load variables
                    LoadStringVariablesIntoComboBox(Me.DestinationVariableComboBox, Me.DestinationVariableComboBox.SelectedItem.ToString, mTaskHost.Variables)
                Else
                    Me.SourceVariablesComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Also wired to the source combo's change event, so a source selection runs this check against
    ''' the destination combo as well. It mirrors the source handler: it creates a variable for the
    ''' destination and keeps the source choice as it is.
    ''' </summary>
    Private Sub DestinationVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestinationVariableComboBox.SelectedIndexChanged, SourceVariablesComboBox.SelectedIndexChanged
        Try
            If Me.DestinationVariableComboBox.SelectedItem Is Nothing Then Exit Sub
            If Me.DestinationVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                Me.mDtsVariableService = TryCast(Me.mServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
                Dim newVariable As Microsoft.SqlServer.Dts.Runtime.Variable = mDtsVariableService.PromptAndCreateVariable(Me.parentWindow, Me.dtsContainer)
                If Not newVariable Is Nothing Then
                    LoadStringVariablesIntoComboBox(Me.DestinationVariableComboBox, newVariable.Name, mTaskHost.Variables) 'Load variables
                    LoadStringVariablesIntoComboBox(Me.SourceVariablesComboBox, Me.SourceVariablesComboBox.SelectedItem.ToString, mTaskHost.Variables)
                Else
                    Me.DestinationVariableComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the two "create" entries into the connection types FILE and FLATFILE and asks the
    ''' host's connection service to create one. If a ConnectionManager comes back, the combo is
    ''' reloaded with that manager's name selected. If the dialog is canceled or returns nothing
    ''' usable, the combo goes back to its first entry. Any other selection does nothing.
    ''' </summary>
    Private Sub HandleConnectionManagerIndexChange(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit)
        Dim selectedConnectionManagerToCreate As String = String.Empty
        If comboBox.SelectedItem Is Nothing Then
            Return
        End If

        If comboBox.SelectedItem.ToString() = CreateLocalFileConnectionManager Then
            selectedConnectionManagerToCreate = "FILE"
        ElseIf comboBox.SelectedItem.ToString() = CreateLocalFlatfileConnectionManager Then
            selectedConnectionManagerToCreate = "FLATFILE"
        End If

        If selectedConnectionManagerToCreate.Length > 0 Then
            ' If the provider offers no connection service, the "create" entry stays selected.
            Dim connectionService As IDtsConnectionService = TryCast(mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
            If Not connectionService Is Nothing Then
                Dim nullConnection As ArrayList = connectionService.CreateConnection(selectedConnectionManagerToCreate)
                If nullConnection.Count > 0 Then
                    Dim nullConn = TryCast(nullConnection(0), ConnectionManager)
                    If Not nullConn Is Nothing Then
                        ' Reloading selects the new manager's name, so the change event this
                        ' raises does not match a "create" entry again and does not start another
                        ' dialog.
                        LoadFileConnectionManagers(comboBox, mConnections, nullConn.Name, True)
                        Return
                    End If
                End If
                comboBox.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Errors from creating a connection are reported here, so they do not escape the event
    ''' handler.
    ''' </summary>
    Private Sub DestinationConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestinationConnectionManagerComboBox.SelectedIndexChanged
        Try
            HandleConnectionManagerIndexChange(Me.DestinationConnectionManagerComboBox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub
    Private Sub SourceConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceConnectionManagerComboBox.SelectedIndexChanged
        Try
            HandleConnectionManagerIndexChange(Me.SourceConnectionManagerComboBox)

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the base form's expression editor for this task host, so that property expressions are
    ''' edited on the same object these settings are saved to.
    ''' </summary>
    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            MyBase.ShowExpressionsWindow(mTaskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
