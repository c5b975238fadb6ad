' Designer dialog that edits an HTTP download task: the HTTP connection manager, where the remote
' file's URL comes from, where the local file is written, and two flags. On load it fills two
' storage-type pickers from ValueStorageEnum. LoadPackageProperties then reads the task's saved
' properties back into the controls, and the EditValueChanged handlers show only the input control
' that matches each picker's storage type. Each source keeps one saved string whose meaning
' depends on its companion storage-type property, so the control that is read or written is always
' chosen by that type. Save runs ValidateForm first and writes through SaveTaskValues only when no
' message comes back. Picking a "create new" entry in a list opens the designer's connection or
' variable dialog, then reloads the list with the new item selected.
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports ZENMEFEN.TaskFactory.Enums
Imports System.Reflection
Imports System.ComponentModel
Imports Microsoft.DataTransformationServices.Controls
Imports Microsoft.SqlServer.Dts.Design
Imports Microsoft.DataWarehouse

Namespace HttpDownloadFileTask.UI
''' <summary>
''' The task's settings are read from mTaskHost on load and written back to it in SaveTaskValues.
''' The texts SelectConnectionManager, SelectNewVariable and CreateNewVariable mark list entries
''' that are not real choices.
''' </summary>
Public Class HttpDownloadFileTaskForm
    Inherits BaseForm

    ' The task host that is associated with this UI.
    Private mTaskHost As TaskHost
    ''' <summary>
    ''' Package connections, used to fill the HTTP and file connection lists and to look up a file
    ''' connection's usage type by name.
    ''' </summary>
    Private mConnections As Connections
    ' The service provider that is passed in from designer.
    Private mServiceProvider As IServiceProvider
    Private mConnectionString As String = String.Empty
    Private mConnectionService As IDtsConnectionService
    ''' <summary>
    ''' The same object as the task host, kept as a DtsContainer because PromptAndCreateVariable
    ''' takes the container that will own a new variable.
    ''' </summary>
    Private dtsContainer As DtsContainer
    Private vars As Variables
    ''' <summary>
    ''' Replaced from the service provider each time a new variable is requested, so the instance
    ''' passed to the constructor is used only until then.
    ''' </summary>
    Private mDtsVariableService As IDtsVariableService
    ''' <summary>
    ''' Owner window for the variable prompt; it is set to this form so the prompt opens over it.
    ''' </summary>
    Private parentWindow As System.Windows.Forms.IWin32Window
    Private PopupDlgResult As DialogResult

    ''' <summary>
    ''' List entry added after the real HTTP connections; choosing it opens the create-connection
    ''' dialog instead of naming a connection.
    ''' </summary>
    Private Const CREATE_NEW_HTTP_CONNECTION As String = "<Create New HTTP Connection...>"

    Protected Overrides Property HelpLinkURL() As String
        Get
            ' Fixed help key for this task; the setter discards any value it is given.
            Return "taskfactory-help-httpdownloadfile"
        End Get
        Set(ByVal value As String)

        End Set
    End Property


    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService, ByVal variableService As IDtsVariableService)

        ' The loading indicator stays up while the controls are built; HideLoading is reached even
        ' when the assignments below fail, because that block catches its own errors.
        ShowLoading("DevExpress.XtraBars", "")

        ' Skin setup errors are swallowed, so a skin problem never stops the dialog from opening.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
            'Do Nothing for this case
        End Try

        Me.InitializeComponent()

        Try
            Me.IsFreeTask = True

            ' The host, connections and services are kept for the event handlers; a failure here
            ' is reported, but construction continues.
            Me.mTaskHost = taskHost
            Me.mConnections = connections
            Me.mServiceProvider = serviceProvider
            Me.mConnectionService = connectionService
            Me.mDtsVariableService = variableService
            ' TaskHost is a DtsContainer, so the same host is the scope for variables created from
            ' this dialog.
            Me.dtsContainer = taskHost
            Me.parentWindow = Me
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
        HideLoading()
    End Sub

    ''' <summary>
    ''' Fills a lookup editor with one row per ValueStorageEnum member, except members listed in
    ''' excludeOptions. Each row shows the member name with underscores turned into spaces; for
    ''' example, Connection_Manager becomes "Connection Manager". The hidden Value column holds the
    ''' enum value itself, and this is what GetColumnValue(Columns(0)) returns elsewhere in the
    ''' form.
    ''' </summary>
    Private Sub LoadSelectionEnumCombobox(ByVal lookupEditor As DevExpress.XtraEditors.LookUpEdit, _
                                          Optional ByVal excludeOptions As List(Of ValueStorageEnum) = Nothing)

        ' Runs only while no data source is set, so a second call on the same editor does not add
        ' the columns again.
        If lookupEditor.Properties.DataSource Is Nothing Then
            Dim items As New List(Of ListItem)

            Dim vals As Array = [Enum].GetValues(GetType(ValueStorageEnum))

            For Each val As Object In vals
                ' A Nothing exclusion list keeps every member.
                If excludeOptions Is Nothing OrElse (excludeOptions IsNot Nothing AndAlso Not excludeOptions.Contains(CType(val, ValueStorageEnum))) Then

                    items.Add(New ListItem With _
                                     {.Value = val, _
                                      .Text = [Enum].GetName(GetType(ValueStorageEnum), val).Replace("_", " ")})
                End If
            Next


            ' Column order matters: index 0 is Value and index 1 is Text, and the rest of the form
            ' reads the storage type through Columns(0).
            lookupEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            lookupEditor.Properties.Columns(0).Visible = False

            lookupEditor.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            lookupEditor.Properties.Columns(1).Caption = "Select"

            lookupEditor.Properties.DisplayMember = "Text"
            lookupEditor.Properties.ValueMember = "Value"
            ' Sorts rows by the Text column, so the list appears in alphabetical order rather than
            ' enum order.
            lookupEditor.Properties.SortColumnIndex = 1
            lookupEditor.Properties.DataSource = items
        End If
    End Sub

    Private Sub HttpDownloadFileTaskForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.TaskNameLabel.Text = "HTTP Download File Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to download a file over HTTP."
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("http_download_file_task_small"), System.Drawing.Image)

            'enum storage values
            Dim fileToDownloadExclude As New List(Of ValueStorageEnum)
            ' The download source cannot be a connection manager, so that option is left out of
            ' the first picker; the local file picker gets every option.
            fileToDownloadExclude.Add(ValueStorageEnum.Connection_Manager)

            LoadSelectionEnumCombobox(FileToDownloadStoredLookupEdit, fileToDownloadExclude)
            ' Text is the default when the task has no saved storage type; LoadPackageProperties
            ' replaces it when one was saved. Setting EditValue raises EditValueChanged, which
            ' shows the matching input control.
            FileToDownloadStoredLookupEdit.EditValue = ValueStorageEnum.Text

            LoadSelectionEnumCombobox(LocalFileStorageValueLookupEdit, Nothing)
            LocalFileStorageValueLookupEdit.EditValue = ValueStorageEnum.Text

            ' Must run after both pickers are filled, because it reads the chosen storage type
            ' back through their lookup rows.
            LoadPackageProperties()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads each saved task property into the controls; a property that is Nothing or has empty
    ''' text leaves its control at the default. Each storage type is applied before its value is
    ''' routed, since the value goes to the control for the type now in the picker. For example, if
    ''' FileToDownloadStorageValue was saved as Expression, the picker switches to Expression and
    ''' FileToDownloadURL lands in the expression box.
    ''' </summary>
    Private Sub LoadPackageProperties()

        ' Refills the HTTP list with the create-new entry; nothing is preselected here, and the
        ' saved name is selected just below.
        LoadConnectionManagers("HTTP", HttpConnectionManagerCombobox, mConnections, String.Empty, CREATE_NEW_HTTP_CONNECTION, False)

        If Not SharedMethods.GetProperty(mTaskHost, "HttpConnectionManagerName") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "HttpConnectionManagerName").ToString.Length > 0 Then
            ' Selects the saved connection name among the items just loaded.
            HttpConnectionManagerCombobox.SelectedItem = SharedMethods.GetProperty(mTaskHost, "HttpConnectionManagerName")
        End If

        If Not SharedMethods.GetProperty(mTaskHost, "FileToDownloadStorageValue") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "FileToDownloadStorageValue").ToString.Length > 0 Then
            ' Converted back to ValueStorageEnum; setting it raises EditValueChanged, which
            ' switches the visible control before the value below is placed.
            FileToDownloadStoredLookupEdit.EditValue = CType(SharedMethods.GetProperty(mTaskHost, "FileToDownloadStorageValue"), ValueStorageEnum)
        End If

        Dim FileToDownload As String = String.Empty
        If Not SharedMethods.GetProperty(mTaskHost, "FileToDownloadURL") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "FileToDownloadURL").ToString.Length > 0 Then
            FileToDownload = SharedMethods.GetProperty(mTaskHost, "FileToDownloadURL").ToString
        End If

        ' Reads the storage type from the hidden Value column of the selected row; when no row
        ' matches, the result is Nothing and no download value is loaded.
        If FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)) IsNot Nothing Then
            Select Case CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Variable
                    ' For a variable, the saved text is a variable name; it is passed so the
                    ' loader can select it in the list of string variables.
                    LoadStringVariablesIntoComboBox(FileToDownloadVariableCombobox, FileToDownload, mTaskHost.Variables)
                    Exit Select
                Case ValueStorageEnum.Text
                    FileToDownloadTextbox.Text = FileToDownload
                    Exit Select
                Case ValueStorageEnum.Expression
                    FileToDownloadExpressionTextbox.Text = FileToDownload
            End Select
        End If


        Dim LocalFileValue As String = String.Empty
        If Not SharedMethods.GetProperty(mTaskHost, "LocalFileValue") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "LocalFileValue").ToString.Length > 0 Then
            LocalFileValue = SharedMethods.GetProperty(mTaskHost, "LocalFileValue").ToString
        End If

        ' The local storage type is read after LocalFileValue but still before the value is
        ' routed, which is the order that matters.
        If Not SharedMethods.GetProperty(mTaskHost, "LocalPathStorageValue") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "LocalPathStorageValue").ToString.Length > 0 Then
            LocalFileStorageValueLookupEdit.EditValue = CType(SharedMethods.GetProperty(mTaskHost, "LocalPathStorageValue"), ValueStorageEnum)
        End If

        If LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)) IsNot Nothing Then
            Select Case CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Variable
                    LoadStringVariablesIntoComboBox(LocalFileVariablesCombobox, LocalFileValue, mTaskHost.Variables)
                    Exit Select
                Case ValueStorageEnum.Text
                    LocalFileTextbox.Text = LocalFileValue
                    Exit Select
                Case ValueStorageEnum.Expression
                    LocalFileExpressionTextbox.Text = LocalFileValue
                    Exit Select
                Case ValueStorageEnum.Connection_Manager
                    ' For a connection manager, the saved text is the connection name, which is
                    ' preselected in the file connection list.
                    LoadFileConnectionManagers(LocalFileConnectionManagerCombobox, mConnections, LocalFileValue, True)
            End Select
        End If

        If Not SharedMethods.GetProperty(mTaskHost, "StopPackageOnFailure") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "StopPackageOnFailure").ToString.Length > 0 Then
            ' GetBoolProperty turns the stored flag into a Boolean for the checkbox.
            StopPackageOnFailureCheckbox.Checked = SharedMethods.GetBoolProperty(mTaskHost, "StopPackageOnFailure")
        End If

        If Not SharedMethods.GetProperty(mTaskHost, "OverwriteLocalFile") Is Nothing AndAlso SharedMethods.GetProperty(mTaskHost, "OverwriteLocalFile").ToString.Length > 0 Then
            OverwriteLocalFileCheckbox.Checked = SharedMethods.GetBoolProperty(mTaskHost, "OverwriteLocalFile")
        End If

    End Sub

    ''' <summary>
    ''' When validation returns messages, they are shown and the dialog stays open. On success, the
    ''' values are written and setting DialogResult to OK closes the modal form. Any exception from
    ''' validating or saving is shown, and the form also stays open.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try
            Dim Message As String = ValidateForm()

            If Message.Length > 0 Then
                MessageHandler.ShowMessage(Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            SaveTaskValues()

            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Builds one line per problem, each ending in a line break, and returns an empty string when
    ''' the form is complete. Only the input control for the current storage type is checked. For
    ''' example, a Text source with a blank URL box adds "Enter a url..." even if a variable was
    ''' picked earlier under Variable.
    ''' </summary>
    Private Function ValidateForm() As String
        Dim message As String = String.Empty

        ' SelectConnectionManager is the placeholder entry, so a match means no HTTP connection
        ' was chosen.
        If HttpConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
            message &= "Select an http connection manager." & vbCrLf
        End If

        If FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)) Is Nothing Then
            message &= "Select where the path of the file to download." & vbCrLf
        Else
            Dim storagetype As ValueStorageEnum = CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)

            Select Case storagetype
                Case ValueStorageEnum.Variable
                    ' SelectNewVariable is the variable list's placeholder entry; a match means no
                    ' variable was chosen.
                    If FileToDownloadVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        message &= "Select a variable for the file to download." & vbCrLf
                    End If
                Case ValueStorageEnum.Text
                    ' Trim makes a box that holds only spaces count as empty.
                    If FileToDownloadTextbox.Text.Trim = String.Empty Then
                        message &= "Enter a url for the file to download." & vbCrLf
                    End If
                Case ValueStorageEnum.Expression
                    If FileToDownloadExpressionTextbox.Text.Trim = String.Empty Then
                        message &= "Enter an expression for the file to download." & vbCrLf
                    End If
            End Select
        End If


        If LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)) Is Nothing Then
            message &= "Select where the path of the file to download." & vbCrLf
        Else
            Dim storagetype As ValueStorageEnum = CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)

            Select Case storagetype
                Case ValueStorageEnum.Variable
                    If LocalFileVariablesCombobox.SelectedItem.ToString = SelectNewVariable Then
                        message &= "Select a variable for the local file." & vbCrLf
                    End If
                Case ValueStorageEnum.Text
                    If LocalFileTextbox.Text.Trim = String.Empty Then
                        message &= "Enter a path to the local file." & vbCrLf
                    End If
                Case ValueStorageEnum.Expression
                    If LocalFileExpressionTextbox.Text.Trim = String.Empty Then
                        message &= "Enter an expression for the local file." & vbCrLf
                    End If
                Case ValueStorageEnum.Connection_Manager
                    ' The placeholder also counts as no choice here; a connection with the wrong
                    ' usage type is already refused when it is picked, in
                    ' GetFileConnectionSelection.
                    If LocalFileConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
                        message &= "Select a connection manager for the local file." & vbCrLf
                    End If
            End Select
        End If

        Return message
    End Function


    ''' <summary>
    ''' Writes each source's value from the control that matches its storage type, then writes the
    ''' storage types and the flags. One property holds a URL, an expression or a variable name for
    ''' the download, and for the local file it may also hold a connection name. Anyone reading the
    ''' task must therefore check FileToDownloadStorageValue or LocalPathStorageValue to know how to
    ''' use that value.
    ''' </summary>
    Private Sub SaveTaskValues()

        'get values
        Dim FiletoDownloadStorageVal As ValueStorageEnum = CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)

        ' There is no Connection_Manager case because that option was excluded from this picker.
        Select Case FiletoDownloadStorageVal
            Case ValueStorageEnum.Variable
                ' Saves the selected item, which is a variable name.
                SharedMethods.SetValue(mTaskHost, "FileToDownloadURL", FileToDownloadVariableCombobox.SelectedItem)
            Case ValueStorageEnum.Text
                SharedMethods.SetValue(mTaskHost, "FileToDownloadURL", FileToDownloadTextbox.Text)
            Case ValueStorageEnum.Expression
                SharedMethods.SetValue(mTaskHost, "FileToDownloadURL", FileToDownloadExpressionTextbox.Text)
        End Select

        Dim LocalFileStorageVal As ValueStorageEnum = CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)

        Select Case LocalFileStorageVal
            Case ValueStorageEnum.Variable
                SharedMethods.SetValue(mTaskHost, "LocalFileValue", LocalFileVariablesCombobox.SelectedItem)
            Case ValueStorageEnum.Text
                SharedMethods.SetValue(mTaskHost, "LocalFileValue", LocalFileTextbox.Text)
            Case ValueStorageEnum.Expression
                SharedMethods.SetValue(mTaskHost, "LocalFileValue", LocalFileExpressionTextbox.Text)
            Case ValueStorageEnum.Connection_Manager
                ' Saves the connection name as listed, which LoadFileConnectionManagers preselects
                ' on the next load.
                SharedMethods.SetValue(mTaskHost, "LocalFileValue", LocalFileConnectionManagerCombobox.SelectedItem)
        End Select

        SharedMethods.SetValue(mTaskHost, "HttpConnectionManagerName", HttpConnectionManagerCombobox.SelectedItem)
        ' Storage types are saved as enum values, which LoadPackageProperties converts back with
        ' CType.
        SharedMethods.SetValue(mTaskHost, "FileToDownloadStorageValue", FiletoDownloadStorageVal)
        SharedMethods.SetValue(mTaskHost, "LocalPathStorageValue", LocalFileStorageVal)

        ' The flags are saved as Booleans and read back with GetBoolProperty.
        SharedMethods.SetValue(mTaskHost, "StopPackageOnFailure", StopPackageOnFailureCheckbox.Checked)
        SharedMethods.SetValue(mTaskHost, "OverwriteLocalFile", OverwriteLocalFileCheckbox.Checked)

    End Sub


#Region " Expressions button"

    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ' Opens the property expressions editor on the task host; errors are shown without an
            ' owner window.
            ShowExpressionsWindow(mTaskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every selection change, but acts only on the create-new entry. The connection
    ''' service is fetched from the service provider at that moment. CreateConnection returns the
    ''' managers the user created; after the list is reloaded, the first one is selected by name so
    ''' it appears among the choices. If nothing usable came back, the selection returns to index 0.
    ''' </summary>
    Private Sub HttpConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HttpConnectionManagerCombobox.SelectedIndexChanged
        Try
            If HttpConnectionManagerCombobox.SelectedItem.ToString = CREATE_NEW_HTTP_CONNECTION Then
                Dim svc As IDtsConnectionService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                If (Not (svc) Is Nothing) Then
                    Dim objectInCollection As ArrayList = svc.CreateConnection("HTTP")

                    If (objectInCollection.Count > 0) Then
                        Dim newConnection As ConnectionManager = TryCast(objectInCollection(0), ConnectionManager)

                        If (Not (newConnection) Is Nothing) Then
                            LoadConnectionManagers("HTTP", HttpConnectionManagerCombobox, mConnections, String.Empty, CREATE_NEW_HTTP_CONNECTION, False)
                            HttpConnectionManagerCombobox.SelectedItem = newConnection.Name
                            ' Returns before the reset below, which applies only when nothing was
                            ' created.
                            Exit Sub
                        End If
                    End If
                    HttpConnectionManagerCombobox.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub FileToDownloadVariableCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileToDownloadVariableCombobox.SelectedIndexChanged
        Try
            ' Called for its side effect of handling the create-variable entry; the returned name
            ' is not used, because SaveTaskValues reads SelectedItem.
            GetVariableSelection(FileToDownloadVariableCombobox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub LocalFileConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalFileConnectionManagerCombobox.SelectedIndexChanged
        Try
            ' Creates a file connection or checks the usage type of the chosen one; a refused
            ' choice raises an exception, and its text is shown here.
            GetFileConnectionSelection(LocalFileConnectionManagerCombobox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub LocalFileVariablesCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalFileVariablesCombobox.SelectedIndexChanged
        Try
            GetVariableSelection(LocalFileVariablesCombobox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub


#Region " Get Value Selections From Editors "

    Private Function GetVariableSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit) As String
        ' Defaults to string variables, the only type this form uses for paths.
        Return GetVariableSelection(comboBox, TypeCode.String)
    End Function

    ''' <summary>
    ''' Returns the chosen variable name, or an empty string when nothing is selected, the
    ''' placeholder is selected, or the create dialog is cancelled. For the create entry, it prompts
    ''' for a new User variable named NewVariable whose type matches the type code. It then reloads
    ''' the list with the new name selected; on cancel, it moves back to index 0.
    ''' </summary>
    Private Function GetVariableSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit, ByVal type As TypeCode) As String

        If comboBox.SelectedItem Is Nothing Then
            Return String.Empty
        End If

        If comboBox.SelectedItem.ToString = CreateNewVariable Then
            mDtsVariableService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)
            ' The new variable is created on dtsContainer, the task host, with parentWindow as the
            ' prompt's owner.
            Dim newVariable As Variable = mDtsVariableService.PromptAndCreateVariable(parentWindow, Me.dtsContainer, "NewVariable", "User", ConvertTypeCodeToType(type))
            If Not newVariable Is Nothing Then
                LoadVariablesIntoComboBox(comboBox, newVariable.Name, mTaskHost.Variables, type)
                Return newVariable.Name
            Else
                ' Changing the index raises SelectedIndexChanged again, which re-enters this
                ' method with a non-create item.
                comboBox.SelectedIndex = 0
            End If
        ElseIf comboBox.SelectedItem.ToString <> SelectNewVariable Then
            Return comboBox.SelectedItem.ToString
        End If

        'case if select variable selected or create new variable dialog is closed without a var created
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the chosen file connection name, creating one first when a create entry was picked;
    ''' the two create entries map to the FILE and FLATFILE connection types. Only connections whose
    ''' usage type is CreateFile or ExistingFile are accepted. Any other resets the list to index 0
    ''' and throws, and the calling handler shows the message. An empty string means no usable
    ''' connection was picked.
    ''' </summary>
    Private Function GetFileConnectionSelection(ByVal comboBox As DevExpress.XtraEditors.ComboBoxEdit) As String
        Dim newConnection As ConnectionManager

        Dim fileType As String = String.Empty

        If comboBox.SelectedItem.ToString = CreateLocalFileConnectionManager Then
            fileType = "FILE"
        ElseIf comboBox.SelectedItem.ToString = CreateLocalFlatfileConnectionManager Then
            fileType = "FLATFILE"
        End If

        If fileType.Length > 0 Then
            Dim svc As IDtsConnectionService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            If (Not (svc) Is Nothing) Then
                Dim objectInCollection As ArrayList = svc.CreateConnection(fileType)

                If (objectInCollection.Count > 0) Then
                    newConnection = TryCast(objectInCollection(0), ConnectionManager)

                    If Not newConnection Is Nothing Then

                        ' A new connection is checked by name through mConnections, the same
                        ' collection the list is loaded from.
                        If GetUsageType(newConnection.Name, mConnections) = DTSFileConnectionUsageType.CreateFile OrElse GetUsageType(newConnection.Name, mConnections) = DTSFileConnectionUsageType.ExistingFile Then
                            LoadFileConnectionManagers(comboBox, mConnections, newConnection.Name, True)
                            Return newConnection.Name
                        Else
                            comboBox.SelectedIndex = 0
                            Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
                        End If
                    End If
                End If
                ' Reached when creation was cancelled or returned nothing usable.
                comboBox.SelectedIndex = 0
            End If
        ElseIf comboBox.SelectedItem.ToString <> SelectConnectionManager Then
            ' Existing connections are checked too, so a FILE connection with a usage type such as
            ' CreateFolder is refused.
            Dim usageType As DTSFileConnectionUsageType = GetUsageType(comboBox.SelectedItem.ToString, mConnections)

            If usageType <> DTSFileConnectionUsageType.CreateFile AndAlso usageType <> DTSFileConnectionUsageType.ExistingFile Then
                comboBox.SelectedIndex = 0
                Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
            End If
            Return comboBox.SelectedItem.ToString
        End If

        Return String.Empty
    End Function

#End Region


#Region " Value From Selection Type Events "

    ''' <summary>
    ''' Shows only the input that matches the chosen download storage type and relabels it. The
    ''' hidden controls keep their text, so switching back shows what was typed before. Choosing
    ''' Variable reloads the string variables with nothing preselected.
    ''' </summary>
    Private Sub FileToDownloadStoredLookupEdit_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileToDownloadStoredLookupEdit.EditValueChanged
        Try

            Select Case CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)

                Case ValueStorageEnum.Text
                    FileToDownloadLabel.Text = "Enter Path of File To Download:"
                    FileToDownloadVariableCombobox.Visible = False
                    FileToDownloadTextbox.Visible = True
                    FileToDownloadExpressionTextbox.Visible = False
                    Exit Select
                Case ValueStorageEnum.Expression
                    FileToDownloadLabel.Text = "Create Expression For The Path:"
                    FileToDownloadExpressionTextbox.Visible = True
                    FileToDownloadVariableCombobox.Visible = False
                    FileToDownloadTextbox.Visible = False
                    Exit Select
                Case ValueStorageEnum.Variable
                    FileToDownloadLabel.Text = "Choose Variable:"
                    FileToDownloadVariableCombobox.Visible = True
                    LoadStringVariablesIntoComboBox(FileToDownloadVariableCombobox, String.Empty, mTaskHost.Variables)
                    FileToDownloadTextbox.Visible = False
                    FileToDownloadExpressionTextbox.Visible = False
                    Exit Select
            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub


    Private Sub FileToDownloadExpressionTextbox_ButtonPressed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FileToDownloadExpressionTextbox.ButtonPressed
        Try
            ' Opens the expression builder with the current text and the task's variables,
            ' expecting a String result; only OK copies the expression back, and the builder is
            ' then disposed.
            Dim builder As ExpressionBuilder = ExpressionBuilder.Instantiate(mTaskHost.Variables, mTaskHost.VariableDispenser, GetType(String), FileToDownloadExpressionTextbox.Text)
            builder.ShowDialog()

            If (builder.DialogResult = DialogResult.OK) Then
                FileToDownloadExpressionTextbox.Text = builder.Expression
            End If
            builder.Dispose()
            builder = Nothing

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub


    ''' <summary>
    ''' Does the same swap for the local file, with a fourth option: Connection_Manager shows the
    ''' file connection list, which is reloaded each time with nothing preselected.
    ''' </summary>
    Private Sub LocalFileStorageValueLookupEdit_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalFileStorageValueLookupEdit.EditValueChanged
        Try

            Select Case CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)

                Case ValueStorageEnum.Text
                    LocalFileLabel.Text = "Enter File Path For Local File:"
                    LocalFileConnectionManagerCombobox.Visible = False
                    LocalFileVariablesCombobox.Visible = False
                    LocalFileExpressionTextbox.Visible = False
                    LocalFileTextbox.Visible = True
                    Exit Select
                Case ValueStorageEnum.Connection_Manager
                    LocalFileLabel.Text = "Local File Path Connection Manager:"
                    LocalFileConnectionManagerCombobox.Visible = True
                    LoadFileConnectionManagers(LocalFileConnectionManagerCombobox, mConnections, String.Empty, True)
                    LocalFileVariablesCombobox.Visible = False
                    LocalFileTextbox.Visible = False
                    LocalFileExpressionTextbox.Visible = False
                    Exit Select
                Case ValueStorageEnum.Expression
                    LocalFileLabel.Text = "Create Expression For Local File Path:"
                    LocalFileVariablesCombobox.Visible = False
                    LocalFileConnectionManagerCombobox.Visible = False
                    LocalFileExpressionTextbox.Visible = True
                    LocalFileTextbox.Visible = False
                    Exit Select
                Case ValueStorageEnum.Variable
                    LocalFileLabel.Text = "Choose Variable For File Path:"
                    LocalFileVariablesCombobox.Visible = True
                    LoadStringVariablesIntoComboBox(LocalFileVariablesCombobox, String.Empty, mTaskHost.Variables)
                    LocalFileConnectionManagerCombobox.Visible = False
                    LocalFileExpressionTextbox.Visible = False
                    LocalFileTextbox.Visible = False
                    Exit Select
            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub


    Private Sub LocalFileExpressionTextbox_ButtonPressed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles LocalFileExpressionTextbox.ButtonPressed
        Try
            ' Works like the download expression button but edits the local file expression box.
            Dim builder As ExpressionBuilder = ExpressionBuilder.Instantiate(mTaskHost.Variables, mTaskHost.VariableDispenser, GetType(String), LocalFileExpressionTextbox.Text)
            builder.ShowDialog()

            If (builder.DialogResult = DialogResult.OK) Then
                LocalFileExpressionTextbox.Text = builder.Expression
            End If
            builder.Dispose()
            builder = Nothing

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
