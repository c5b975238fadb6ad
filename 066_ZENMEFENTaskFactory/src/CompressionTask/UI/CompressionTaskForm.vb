' Provides the design-time editor dialog for a compression task hosted in SSIS. The constructor
' stores the task host and the design services. The Load handler fills the combo boxes with enum
' values, file connection managers, string variables and the system encodings, then Fill_Form
' copies any stored task properties over those defaults. Event handlers switch between variable
' and connection manager pickers, enable the Zip-only settings, refresh guidance tags, and open
' the SSIS dialogs when a "create new" entry is picked. Saving validates the source and
' destination choices, writes every setting back to the task host by property name, and closes the
' dialog with OK.
Imports DevExpress.XtraEditors
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.CompressionTask.Enums
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace CompressionTask.UI


    Public Class CompressionTaskForm
        Inherits BaseForm


#Region "Class Variables"

        ''' <summary>
        ''' Composite format whose {0} receives the display name of the encoding marked as default
        ''' in Populate_CharacterEncoding.
        ''' </summary>
        Private _defaultEncodingFormat As String = "Default Encoding ({0})"
        ''' <summary>
        ''' The task whose properties this dialog reads in Fill_Form and writes in Save_Form.
        ''' </summary>
        Private _taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost
        Private _connections As Microsoft.SqlServer.Dts.Runtime.Connections
        Private _serviceProvider As System.IServiceProvider
        Private _stringValue As String = String.Empty
        Private _connectionService As IDtsConnectionService
        ''' <summary>
        ''' Holds the same object as _taskHost, typed as a container, so it can be passed as the
        ''' scope when a new variable is created.
        ''' </summary>
        Private _container As Microsoft.SqlServer.Dts.Runtime.DtsContainer
        Private _variables As Microsoft.SqlServer.Dts.Runtime.Variables
        ''' <summary>
        ''' Replaced with a fresh lookup from _serviceProvider each time a "create new variable"
        ''' entry is picked.
        ''' </summary>
        Private _variableService As IDtsVariableService
        ''' <summary>
        ''' Passed as the owner window to the variable creation prompt.
        ''' </summary>
        Private _parentWindow As System.Windows.Forms.IWin32Window


        ''' <summary>
        ''' Returns a fixed help key, and the setter discards any value, so the key cannot be
        ''' changed from outside.
        ''' </summary>
        Protected Overrides Property HelpLinkURL() As String
            Get
                Return "taskfactory-help-compression"
            End Get
            Set(ByVal value As String)

            End Set
        End Property

#End Region

        ''' <summary>
        ''' Stores the task host, the connection collection and the design services that the Load,
        ''' Save and "create new" handlers rely on later.
        ''' </summary>
        Public Sub New(ByVal taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections _
                       , ByVal serviceProvider As System.IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)

            ' Any failure while applying the DevExpress skin is swallowed, so a theming problem
            ' never stops the dialog from opening.
            Try
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
                DevExpress.Skins.SkinManager.EnableFormSkins()
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
            Catch ex As Exception

            End Try

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' The host references are kept in fields because the Load event runs after
            ' construction and needs them.
            Try
                Me.IsFreeTask = False
                _taskHost = taskHost
                ' A TaskHost is a DtsContainer, so the same object serves as the container for
                ' variable creation.
                _container = taskHost
                _connections = connections
                _serviceProvider = serviceProvider
                _connectionService = connectionService
                _variableService = variableService
            Catch ex As Exception
                ' On failure the error is shown with this form as owner, and construction still
                ' completes.
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)

            End Try
        End Sub

        ''' <summary>
        ''' The order of steps matters: every combo box first gets its items and a default value,
        ''' and Fill_Form then overwrites them with stored values. A default stays only where the
        ''' matching property is missing or empty.
        ''' </summary>
        Private Sub CompressionTaskForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                'Load the action combobox
                LoadComboBoxWithEnum(ZipActionComboBox, GetType(CompressionTaskActionEnum), "Task Action")
                'Set the default value for the ZipAction
                ZipActionComboBox.EditValue = CompressionTaskActionEnum.Compress

                LoadComboBoxWithEnum(CompressionLevelComboBox, GetType(CompressionLevelEnum), "Compression Level")
                CompressionLevelComboBox.EditValue = CompressionLevelEnum.Maximum

                LoadComboBoxWithEnum(CompressionTypeComboBox, GetType(CompressionTypeEnum), "Compression Type")
                CompressionTypeComboBox.EditValue = CompressionTypeEnum.Zip

                ' Source and destination both list the same file connection managers, and
                ' String.Empty means no particular manager is preselected.
                LoadFileConnectionManagers(SourceConnectionManagerComboBox, _connections, String.Empty, True)
                LoadFileConnectionManagers(DestinationConnectionManagerComboBox, _connections, String.Empty, True)

                ' Variables come from the task host's own collection, which is the same collection
                ' used when the list is reloaded after a variable is created.
                LoadStringVariablesIntoComboBox(SourceVariablesComboBox, String.Empty, _taskHost.Variables)
                LoadStringVariablesIntoComboBox(DestinationVariableComboBox, String.Empty, _taskHost.Variables)

                ' Must run before Fill_Form, because restoring the stored code page searches the
                ' items this call adds.
                Populate_CharacterEncoding()
                Fill_Form()

                TaskNameLabel.Text = "Compression Task"
                TaskDescriptionLabel.Text = "Configure the properties below to compress or decompress files"
                IconPictureBox.Image = My.Resources.CompressionTask_Small
            Catch ex As Exception
                ' Any exception during loading, including a failed parse inside Fill_Form, stops
                ' the remaining steps and shows the message with this form as owner.
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
            End Try
        End Sub

#Region "Character encoding populate"
        ''' <summary>
        ''' Builds one ListItem per installed system encoding, with the display name as text and the
        ''' numeric code page as value. The list is sorted with ListItem's own ordering, and the
        ''' code page 437 entry is preselected.
        ''' </summary>
        Private Sub Populate_CharacterEncoding()
            Dim encodingItems As List(Of ListItem) = New List(Of ListItem)()
            System.Text.Encoding.GetEncodings().ToList().ForEach(Sub(e) encodingItems.Add(New ListItem() With { _
                                                                                     .Text = e.DisplayName, _
                                                                                     .Value = e.CodePage _
                                                                                 }))


            encodingItems.Sort()
            ' Looks up the entry whose value is code page 437. For a display name "X", its text
            ' becomes "Default Encoding (X)" through _defaultEncodingFormat.
            Dim defaultCharacterEncoding As ListItem = encodingItems.FirstOrDefault(Function(x) Convert.ToInt32(x.Value) = 437)
            If Not (defaultCharacterEncoding Is Nothing) Then defaultCharacterEncoding.Text = String.Format(_defaultEncodingFormat, defaultCharacterEncoding.Text)
            CharacterEncodingComboBox.Properties.Items.AddRange(encodingItems)
            ' If no encoding has code page 437, defaultCharacterEncoding is Nothing and nothing is
            ' preselected.
            CharacterEncodingComboBox.SelectedItem = defaultCharacterEncoding
        End Sub

#End Region

#Region "Form Layout"

        ''' <summary>
        ''' Picks the guidance text stored in the Tag of every control inside the source and
        ''' destination group boxes. The text depends on the first-column value of the action and
        ''' compression type lookups.
        ''' </summary>
        Private Sub UpdateGroupControlTags()
            ' Returns early while either lookup still has no data source, because reading its
            ' column value would fail. This can happen when EditValueChanged fires during Load
            ' before both lists are bound.
            If CompressionTypeComboBox.Properties.DataSource Is Nothing Then Return
            If ZipActionComboBox.Properties.DataSource Is Nothing Then Return
            Dim taskchoice As Integer = ZipActionComboBox.GetColumnValue(ZipActionComboBox.Properties.Columns(0))
            Dim compressionType As CompressionTypeEnum = CompressionTypeComboBox.GetColumnValue(CompressionTypeComboBox.Properties.Columns(0))


            Dim SelectConnectionManagerAndVariableDirectory As String = "Choose a connection manager / variable that points to a directory or single file."
            Dim SelectConnectionManagerAndVariableFile As String = "Choose a connection manager / variable that points to a single file."
            Dim SelectConnectionManagerAndVariableFolder As String = "Choose a connection manager / variable that points to a directory."

            ' An action value of 2 selects the first table. Zip expects a single source file and a
            ' destination directory, GZip allows a directory or a single file as destination, and
            ' every other type expects single files on both sides.
            If taskchoice = 2 Then
                Select Case compressionType
                    Case CompressionTypeEnum.Zip
                        Setgroupcontrol(SourceGroupBox, SelectConnectionManagerAndVariableFile)
                        Setgroupcontrol(DestinationGroupControl, SelectConnectionManagerAndVariableFolder)
                    Case CompressionTypeEnum.GZip
                        Setgroupcontrol(SourceGroupBox, SelectConnectionManagerAndVariableFile)
                        Setgroupcontrol(DestinationGroupControl, SelectConnectionManagerAndVariableDirectory)
                    Case Else
                        Setgroupcontrol(SourceGroupBox, SelectConnectionManagerAndVariableFile)
                        Setgroupcontrol(DestinationGroupControl, SelectConnectionManagerAndVariableFile)
                End Select
            Else
                ' For any other action value, Zip accepts a directory or a single file as source
                ' with a single file as destination, and every other type expects single files on
                ' both sides.
                Select Case compressionType
                    Case CompressionTypeEnum.Zip
                        Setgroupcontrol(SourceGroupBox, SelectConnectionManagerAndVariableDirectory)
                        Setgroupcontrol(DestinationGroupControl, SelectConnectionManagerAndVariableFile)
                    Case Else
                        Setgroupcontrol(SourceGroupBox, SelectConnectionManagerAndVariableFile)
                        Setgroupcontrol(DestinationGroupControl, SelectConnectionManagerAndVariableFile)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' The typed For Each casts each child to BaseControl, so a child of another type raises
        ''' InvalidCastException.
        ''' </summary>
        Private Sub Setgroupcontrol(ByVal targetGroup As GroupControl, ByVal tagText As String)
            For Each childControl As DevExpress.XtraEditors.BaseControl In targetGroup.Controls
                childControl.Tag = tagText
            Next
        End Sub

        ''' <summary>
        ''' The Zip-only settings group is enabled just for the Zip type. The tags are then
        ''' refreshed, because the guidance text also depends on the type.
        ''' </summary>
        Private Sub CompressionTypeComboBox_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompressionTypeComboBox.EditValueChanged
            Try
                Dim compresType As CompressionTypeEnum = CompressionTypeComboBox.GetColumnValue(CompressionTypeComboBox.Properties.Columns(0))
                ' Switching to any other type disables the group but leaves its values in place,
                ' and Save_Form still writes them.
                If compresType = CompressionTypeEnum.Zip Then ZipSettingsGroupBox.Enabled = True Else ZipSettingsGroupBox.Enabled = False
                UpdateGroupControlTags()
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try

        End Sub

        ''' <summary>
        ''' Shows either the variable picker or the connection manager picker for the source.
        ''' GetValidationErrors and Save_Form check the same checkbox to decide which picker to
        ''' read, so the hidden one is ignored.
        ''' </summary>
        Private Sub SourceVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceVariableCheckbox.CheckedChanged
            If SourceVariableCheckbox.Checked Then
                SourceLabel.Text = "Select source variable:"
                SourceVariablesComboBox.Visible = True
                SourceConnectionManagerComboBox.Visible = False
            Else
                SourceLabel.Text = "Source connection manager:"
                SourceVariablesComboBox.Visible = False
                SourceConnectionManagerComboBox.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' Does the same for the destination, and Fill_Form repeats these label and visibility
        ''' settings when it restores a saved destination.
        ''' </summary>
        Private Sub DestinationVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestinationVariableCheckbox.CheckedChanged
            If DestinationVariableCheckbox.Checked Then
                DestinationLabel.Text = "Select destination variable:"
                DestinationVariableComboBox.Visible = True
                DestinationConnectionManagerComboBox.Visible = False
            Else
                DestinationLabel.Text = "Destination connection manager:"
                DestinationVariableComboBox.Visible = False
                DestinationConnectionManagerComboBox.Visible = True
            End If
        End Sub

#End Region

#Region "Save the form"

        ''' <summary>
        ''' Returns one line per missing selection, and an empty string means the form is valid. A
        ''' picker counts as unset while its selection text still equals the placeholder entry,
        ''' SelectNewVariable or SelectConnectionManager.
        ''' </summary>
        Private Function GetValidationErrors() As String
            Dim errorDescription As String = String.Empty
            If SourceVariableCheckbox.Checked Then
                ' Only the picker that matches the checkbox state is checked, which mirrors the
                ' choice made in Save_Form.
                If SourceVariablesComboBox.SelectedItem.ToString() = SelectNewVariable Then
                    errorDescription += "Select the variable for the source." + Environment.NewLine
                End If
            Else
                If SourceConnectionManagerComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                    errorDescription += "Select the source connection manager." + Environment.NewLine
                End If
            End If

            If DestinationVariableCheckbox.Checked Then
                If DestinationVariableComboBox.SelectedItem.ToString() = SelectNewVariable Then
                    errorDescription += "Select the variable for the destination." + Environment.NewLine
                End If
            Else
                If DestinationConnectionManagerComboBox.SelectedItem.ToString() = SelectConnectionManager Then
                    errorDescription += "Select the destination connection manager." + Environment.NewLine
                End If
            End If

            Return errorDescription
        End Function

        ''' <summary>
        ''' Nothing is written unless validation returns no text. A non-empty result lists every
        ''' problem in one message box and leaves the dialog open.
        ''' </summary>
        Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
            Try
                Dim errors As String = GetValidationErrors()

                If (errors.Length > 0) Then
                    MessageHandler.ShowMessage(errors, "Cannot save task settings", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, Nothing)
                    Exit Sub
                End If

                ' Setting DialogResult closes the dialog only after every property has been
                ' written. An exception from Save_Form skips it, so the dialog stays open with the
                ' error shown.
                Save_Form()

                Me.DialogResult = Windows.Forms.DialogResult.OK
            Catch ex As Exception
                MessageHandler.ShowErrorMessage("Could not save task properties: " + ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes each setting to the task host under a fixed property name. These names must match
        ''' the names Fill_Form reads, or saved settings will not reappear when the dialog is
        ''' reopened.
        ''' </summary>
        Private Sub Save_Form()
            ' The enum lookups store their first-column value, the same column
            ' UpdateGroupControlTags reads.
            SharedMethods.SetValue(_taskHost, "TaskAction", ZipActionComboBox.GetColumnValue(ZipActionComboBox.Properties.Columns(0)))
            SharedMethods.SetValue(_taskHost, "ZipCompressionLevel", CompressionLevelComboBox.GetColumnValue(CompressionLevelComboBox.Properties.Columns(0)))
            SharedMethods.SetValue(_taskHost, "CompressionType", CompressionTypeComboBox.GetColumnValue(CompressionTypeComboBox.Properties.Columns(0)))
            SharedMethods.SetValue(_taskHost, "Password", PasswordText.Text)
            SharedMethods.SetValue(_taskHost, "TemporaryDirectory", TemporaryDirectoryTextbox.Text)
            SharedMethods.SetValue(_taskHost, "IsSourceVariable", SourceVariableCheckbox.Checked)
            SharedMethods.SetValue(_taskHost, "IsDestinationVariable", DestinationVariableCheckbox.Checked)
            SharedMethods.SetValue(_taskHost, "CreateSelfExtractingExe", CreateSelfExtractingCheckbox.Checked)
            SharedMethods.SetValue(_taskHost, "IncludeSubdirectories", IncludeSubDirectoriesCheckbox.Checked)
            ' EditValue holds the selected ListItem, and its Value is the numeric code page that
            ' Fill_Form later parses back with Int32.Parse.
            SharedMethods.SetValue(_taskHost, "CodePage", CType(Me.CharacterEncodingComboBox.EditValue, ListItem).Value)

            ' Source and Destination store the selected item of whichever picker is active.
            ' Whether that value is a variable or a connection manager is recorded separately in
            ' IsSourceVariable and IsDestinationVariable.
            If SourceVariableCheckbox.Checked Then
                SharedMethods.SetValue(_taskHost, "Source", SourceVariablesComboBox.SelectedItem)
            Else
                SharedMethods.SetValue(_taskHost, "Source", SourceConnectionManagerComboBox.SelectedItem)
            End If

            If DestinationVariableCheckbox.Checked Then
                SharedMethods.SetValue(_taskHost, "Destination", DestinationVariableComboBox.SelectedItem)
            Else
                SharedMethods.SetValue(_taskHost, "Destination", DestinationConnectionManagerComboBox.SelectedItem)
            End If

            SharedMethods.SetValue(_taskHost, "OverwriteDestination", OverwriteDestinationFileCheckbox.Checked)
        End Sub

#End Region

#Region "Load the form"

        ''' <summary>
        ''' Restores the controls from the task host. Each property is applied only when it exists
        ''' and its text is non-empty, so a task that was never saved keeps the defaults set during
        ''' Load.
        ''' </summary>
        Private Sub Fill_Form()
            If SharedMethods.GetProperty(_taskHost, "TaskAction") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "TaskAction").ToString().Length > 0 Then
                    ' Casts the stored value to the enum and assigns it, which raises
                    ' EditValueChanged and refreshes the Zip panel and tags.
                    ZipActionComboBox.EditValue = CType(SharedMethods.GetProperty(_taskHost, "TaskAction"), CompressionTaskActionEnum)
                End If
            End If
            If SharedMethods.GetProperty(_taskHost, "ZipCompressionLevel") IsNot Nothing AndAlso SharedMethods.GetProperty(_taskHost, "ZipCompressionLevel").ToString().Length > 0 Then
                CompressionLevelComboBox.EditValue = CType(SharedMethods.GetProperty(_taskHost, "ZipCompressionLevel"), CompressionLevelEnum)
            Else
                ' This is the only property whose missing value is explicitly reset to a default,
                ' Maximum, which matches the value set in Load.
                CompressionLevelComboBox.EditValue = CompressionLevelEnum.Maximum
            End If

            If SharedMethods.GetProperty(_taskHost, "CompressionType") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "CompressionType").ToString().Length > 0 Then
                    CompressionTypeComboBox.EditValue = CType(SharedMethods.GetProperty(_taskHost, "CompressionType"), CompressionTypeEnum)
                End If
            End If

            ' The checkbox states are restored before Source and Destination, because the later
            ' branch uses them to decide which picker receives the stored value.
            If SharedMethods.GetProperty(_taskHost, "IsSourceVariable") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "IsSourceVariable").ToString().Length > 0 Then
                    ' Setting Checked raises CheckedChanged, which switches the visible source
                    ' picker.
                    SourceVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "IsSourceVariable"))
                End If
            End If

            If SharedMethods.GetProperty(_taskHost, "Password") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "Password").ToString().Length > 0 Then
                    PasswordText.Text = SharedMethods.GetProperty(_taskHost, "Password").ToString()
                End If
            End If

            If SharedMethods.GetProperty(_taskHost, "TemporaryDirectory") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "TemporaryDirectory").ToString().Length > 0 Then
                    TemporaryDirectoryTextbox.Text = SharedMethods.GetProperty(_taskHost, "TemporaryDirectory").ToString()
                End If
            End If

            If SharedMethods.GetProperty(_taskHost, "IsDestinationVariable") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "IsDestinationVariable").ToString().Length > 0 Then
                    DestinationVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "IsDestinationVariable"))
                End If
            End If

            If SharedMethods.GetProperty(_taskHost, "CreateSelfExtractingExe") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "CreateSelfExtractingExe").ToString().Length > 0 Then
                    CreateSelfExtractingCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "CreateSelfExtractingExe"))
                End If
            End If


            If SharedMethods.GetProperty(_taskHost, "IncludeSubdirectories") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "IncludeSubdirectories").ToString().Length > 0 Then
                    IncludeSubDirectoriesCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "IncludeSubdirectories"))
                End If
            End If

            If SharedMethods.GetProperty(_taskHost, "OverwriteDestination") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "OverwriteDestination").ToString().Length > 0 Then
                    OverwriteDestinationFileCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(_taskHost, "OverwriteDestination"))
                End If
            End If

            If SharedMethods.GetProperty(_taskHost, "CodePage") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "CodePage").ToString().Length > 0 Then
                    Dim enc As ListItem = Nothing
                    ' Int32.Parse throws on text that is not a number. That exception ends
                    ' Fill_Form, and Source and Destination are then not restored.
                    Dim cp = Int32.Parse(SharedMethods.GetProperty(_taskHost, "CodePage").ToString())

                    ' Scans all encoding items for a matching code page. The last match wins, and
                    ' if none matches the code page 437 default stays selected.
                    For Each item As ListItem In Me.CharacterEncodingComboBox.Properties.Items
                        If Convert.ToInt32(item.Value) = cp Then enc = item
                    Next

                    If Not (enc Is Nothing) Then Me.CharacterEncodingComboBox.SelectedItem = enc
                End If
            End If


            ' Source and destination fall back to an empty string when missing, and the selection
            ' is then set to that empty value.
            Dim sourceValue As String = String.Empty
            If SharedMethods.GetProperty(_taskHost, "Source") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "Source").ToString().Length > 0 Then
                    sourceValue = SharedMethods.GetProperty(_taskHost, "Source").ToString()
                End If
            End If
            Dim destinationValue As String = String.Empty
            If SharedMethods.GetProperty(_taskHost, "Destination") IsNot Nothing Then
                If SharedMethods.GetProperty(_taskHost, "Destination").ToString().Length > 0 Then
                    destinationValue = SharedMethods.GetProperty(_taskHost, "Destination").ToString()

                End If
            End If

            ' Assigning SelectedItem raises SelectedIndexChanged, which for a connection manager
            ' picker runs the "create new" check. A stored name is not a create entry, so nothing
            ' further happens.
            If SourceVariableCheckbox.Checked Then
                SourceVariablesComboBox.SelectedItem = sourceValue
            Else
                SourceConnectionManagerComboBox.SelectedItem = sourceValue
            End If


            ' The destination label and visibility are set explicitly here, giving the same result
            ' as DestinationVariableCheckbox_CheckedChanged.
            If DestinationVariableCheckbox.Checked Then
                DestinationVariableComboBox.SelectedItem = destinationValue
                DestinationLabel.Text = "Select destination variable:"
                DestinationVariableComboBox.Visible = True
                DestinationConnectionManagerComboBox.Visible = False
            Else
                DestinationConnectionManagerComboBox.SelectedItem = destinationValue
                DestinationLabel.Text = "Destination connection manager:"
                DestinationVariableComboBox.Visible = False
                DestinationConnectionManagerComboBox.Visible = True
            End If

        End Sub

#End Region

#Region "Expressions"

        ''' <summary>
        ''' When the "create new variable" entry is picked, it asks the design services to prompt
        ''' for a variable scoped to the task. Success reloads both variable lists so the new
        ''' variable appears in each.
        ''' </summary>
        Private Sub SourceVariablesComboBoxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceVariablesComboBox.SelectedIndexChanged

            Try
                If SourceVariablesComboBox.SelectedItem Is Nothing Then Exit Sub

                If SourceVariablesComboBox.SelectedItem.ToString() = CreateNewVariable Then
                    _variableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                    Dim newVariable As Variable = _variableService.PromptAndCreateVariable(_parentWindow, _container)

                    If Not newVariable Is Nothing Then
                        ' The source list selects the new variable, and the destination list keeps
                        ' its current selection text.
                        LoadStringVariablesIntoComboBox(SourceVariablesComboBox, newVariable.Name, _taskHost.Variables)
                        LoadStringVariablesIntoComboBox(DestinationVariableComboBox, DestinationVariableComboBox.SelectedItem.ToString(), _taskHost.Variables)
                    Else
                        ' A cancelled prompt returns Nothing, and the selection falls back to
                        ' index 0.
                        SourceVariablesComboBox.SelectedIndex = 0
                    End If
                End If
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        ''' <summary>
        ''' This handler is wired to both variable combo boxes, but it inspects only the destination
        ''' combo. Its success and cancel paths are the same as the source handler's, with the two
        ''' lists swapped.
        ''' </summary>
        Private Sub DestinationVariablesComboBoxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceVariablesComboBox.SelectedIndexChanged, DestinationVariableComboBox.SelectedIndexChanged
            Try
                If DestinationVariableComboBox.SelectedItem Is Nothing Then Exit Sub

                If DestinationVariableComboBox.SelectedItem.ToString() = CreateNewVariable Then
                    _variableService = TryCast(_serviceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
                    Dim newVariable As Variable = _variableService.PromptAndCreateVariable(_parentWindow, _container)

                    If Not newVariable Is Nothing Then
                        LoadStringVariablesIntoComboBox(DestinationVariableComboBox, newVariable.Name, _taskHost.Variables)
                        LoadStringVariablesIntoComboBox(SourceVariablesComboBox, SourceVariablesComboBox.SelectedItem.ToString(), _taskHost.Variables)
                    Else
                        DestinationVariableComboBox.SelectedIndex = 0
                    End If
                End If

            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

#End Region

#Region "Create new connection manager"

        ''' <summary>
        ''' Maps the two "create local connection" placeholder entries to the connection types
        ''' "FILE" and "FLATFILE" and opens the SSIS creation dialog for that type. Any other
        ''' selection leaves the type empty and does nothing.
        ''' </summary>
        Private Sub Create_ConnectionManagerFile_ConnectionManagerSelection(ByVal comboBox As ComboBoxEdit)

            Dim ConnectionMannagerType As String = String.Empty

            If comboBox.SelectedItem Is Nothing = False Then
                If comboBox.SelectedItem.ToString() = CreateLocalFileConnectionManager Then
                    ConnectionMannagerType = "FILE"
                ElseIf comboBox.SelectedItem.ToString() = CreateLocalFlatfileConnectionManager Then
                    ConnectionMannagerType = "FLATFILE"
                End If

                If ConnectionMannagerType.Length > 0 Then
                    Dim connectionService As IDtsConnectionService = TryCast(_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
                    If Not connectionService Is Nothing Then
                        ' CreateConnection returns the connection managers created by the dialog,
                        ' and an empty list means the user cancelled.
                        Dim connection As System.Collections.ArrayList = connectionService.CreateConnection(ConnectionMannagerType)
                        If connection.Count > 0 Then
                            Dim newConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(connection.Item(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                            If Not newConnectionManager Is Nothing Then
                                ' Reloads the combo with the new manager's name selected and
                                ' returns, so it skips the reset below.
                                LoadFileConnectionManagers(comboBox, _connections, newConnectionManager.Name, True)
                                Return
                            End If
                        End If
                        ' Reached when the dialog was cancelled or its first result is not a
                        ' ConnectionManager. The selection is moved off the create entry back to
                        ' index 0.
                        comboBox.SelectedIndex = 0
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Both connection manager pickers share the creation logic and differ only in the combo
        ''' box they pass.
        ''' </summary>
        Private Sub DestinationConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DestinationConnectionManagerComboBox.SelectedIndexChanged
            Try
                Create_ConnectionManagerFile_ConnectionManagerSelection(DestinationConnectionManagerComboBox)
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

        Private Sub SourceConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SourceConnectionManagerComboBox.SelectedIndexChanged
            Try
                Create_ConnectionManagerFile_ConnectionManagerSelection(SourceConnectionManagerComboBox)
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

#End Region

#Region "Toolbar commands"
        ''' <summary>
        ''' Opens the expressions editor for the task host, so property expressions are edited on
        ''' the task itself rather than through this form's controls.
        ''' </summary>
        Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
            Try
                ShowExpressionsWindow(_taskHost)
            Catch ex As Exception
                MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
            End Try
        End Sub

#End Region


    End Class

End Namespace
