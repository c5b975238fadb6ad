' Edits the settings of an HTTP file-download task stored as properties on an SSIS TaskHost. On
' Load, two DevExpress lookups are filled with the ValueStorageEnum kinds, and LoadDefaults copies
' the saved properties into the controls. The EditValueChanged handlers then show only the input
' control that matches each chosen kind. The SelectedIndexChanged handlers call design-time
' services from the service provider when the user picks a "create" entry. Save runs
' ValidateUserInput first and calls FinalSave only when no messages come back, so properties are
' never written from an invalid form.
Imports ZENMEFEN.TaskFactory.Enums
Imports ZENMEFEN.TaskFactory.Constants
Imports ZENMEFEN.TaskFactory.ListItem
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.DataTransformationServices.Controls
Imports DevExpress.XtraEditors.Controls

Namespace HttpDownloadFileTask.UI
Public Class HttpDownloadFileTaskForm

#Region " Member Variables "
    Private _connectionService As Design.IDtsConnectionService
    Private _taskHost As TaskHost
    Private _connections As Connections
    Private _serviceProvider As IServiceProvider
    Private _localConnectionID As String = String.Empty
    Private _variableService As Design.IDtsVariableService
    Private _container As DtsContainer
    Private _variables As Microsoft.SqlServer.Dts.Runtime.Variables
    Private _parentWindow As IWin32Window
    Private _dialogResult As DialogResult

    ''' <summary>
    ''' Entry appended to the HTTP connection list by LoadConnectionManagers.
    ''' HttpConnectionManagerCombobox_SelectedIndexChanged compares the selected text against this
    ''' exact string to decide whether to open the create-connection dialog.
    ''' </summary>
    Private Const CreateHttpConnectionManager As String = "<Create New HTTP Connection...>"

#End Region

#Region " Code "
    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Connections, _
                   ByVal serviceProvider As IServiceProvider, _
                   ByVal connectionService As Design.IDtsConnectionService, _
                   ByVal variableService As Design.IDtsVariableService)

        'Set the skin manager
        ShowLoading("DevExpress.XtraBars", "")
        ' Skin setup is wrapped in an empty catch so that a skinning failure cannot stop the
        ' dialog from opening.
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        InitializeComponent()

        ' The service references are only stored here, never called. They are used later by the
        ' selection and save handlers, which all need _taskHost, _connections and _serviceProvider
        ' to be set.
        Try
            Me.IsFreeTask = True

            Me._taskHost = taskHost
            Me._connections = connections
            Me._serviceProvider = serviceProvider
            Me._connectionService = connectionService
            Me._variableService = variableService
            ' The TaskHost also acts as the container passed to PromptAndCreateVariable, so new
            ' variables are scoped to this task.
            Me._container = taskHost
            ' The form itself is the owner window for the variable-creation dialog.
            Me._parentWindow = Me
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try
        HideLoading()
    End Sub

    ''' <summary>
    ''' Returns a fixed help key, and the setter ignores assignments, so the help link cannot be
    ''' changed from outside.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-httpdownloadfile"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    ''' <summary>
    ''' Binds a lookup to every ValueStorageEnum member that is not in uniqueTypesToIgnore. Column 0
    ''' is the hidden enum value and column 1 is the display text, and that order must hold: every
    ''' caller reads the chosen kind with GetColumnValue(Properties.Columns(0)).
    ''' </summary>
    Private Sub LoadUniqueValueStorages(ByVal lookupEdit As DevExpress.XtraEditors.LookUpEdit, _
                               Optional ByVal uniqueTypesToIgnore As List(Of ValueStorageEnum) = Nothing)

        'Exit if combo box has been populated
        If lookupEdit.Properties.DataSource IsNot Nothing Then
            ' A lookup that already has a data source is left alone, so a second call cannot add
            ' duplicate columns.
            Exit Sub
        End If

        Dim comboItems As New List(Of ListItem)

        For Each value As Object In System.Enum.GetValues(GetType(ValueStorageEnum))

            If uniqueTypesToIgnore IsNot Nothing Then
                ' Members in the ignore list are skipped. For example, the download-source lookup
                ' passes Connection_Manager, so that kind never appears as an option.
                If uniqueTypesToIgnore Is Nothing OrElse uniqueTypesToIgnore.Contains(CType(value, ValueStorageEnum)) Then
                    Continue For
                End If
            End If

            ' Display text is the enum name with underscores turned into spaces, so Text_Value
            ' shows as "Text Value".
            comboItems.Add(New ListItem With {.Value = value, _
                                   .Text = [Enum].GetName(GetType(ValueStorageEnum), value).Replace("_", " ")})
        Next

        lookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Value"))
        lookupEdit.Properties.Columns(0).Visible = False
        lookupEdit.Properties.Columns.Add(New LookUpColumnInfo("Text"))
        lookupEdit.Properties.Columns(1).Caption = "Select"
        lookupEdit.Properties.DisplayMember = "Text"
        lookupEdit.Properties.ValueMember = "Value"
        ' Rows are sorted by the Text column, so the list order follows the display names and not
        ' the numeric enum values.
        lookupEdit.Properties.SortColumnIndex = 1
        lookupEdit.Properties.DataSource = comboItems
    End Sub

    ''' <summary>
    ''' Both lookups must be filled before LoadDefaults runs, because LoadDefaults reads the
    ''' selected kind back through column 0.
    ''' </summary>
    Private Sub HttpDownloadFileTaskForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            TaskNameLabel.Text = "HTTP Download File Task"
            TaskDescriptionLabel.Text = "Configure the properties below to download a file over HTTP."
            IconPictureBox.Image = My.Resources.http_download_file_task_small

            Dim listValueStorageToIgnore As New List(Of ValueStorageEnum)
            listValueStorageToIgnore.Add(ValueStorageEnum.Connection_Manager)
            LoadUniqueValueStorages(FileToDownloadStoredLookupEdit, listValueStorageToIgnore)
            ' Text_Value is a starting value that LoadDefaults replaces whenever a storage kind
            ' was saved. Setting EditValue also runs the matching EditValueChanged handler, so the
            ' text box is visible from the start.
            FileToDownloadStoredLookupEdit.EditValue = ValueStorageEnum.Text_Value
            LoadUniqueValueStorages(LocalFileStorageValueLookupEdit)
            LocalFileStorageValueLookupEdit.EditValue = ValueStorageEnum.Text_Value
            LoadDefaults()

        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try

    End Sub

    ''' <summary>
    ''' Each property is read twice before it is used: once for Nothing and once for an empty
    ''' string. A task that was never configured keeps the control defaults set in Load.
    ''' </summary>
    Private Sub LoadDefaults()
        'Load Connection Managers into combo box.
        LoadConnectionManagers("HTTP", HttpConnectionManagerCombobox, _
                               Me._connections, String.Empty, CreateHttpConnectionManager, False)

        ' The stored connection-manager name is selected only after LoadConnectionManagers has
        ' filled the combo, so the item can be found in the list.
        If SharedMethods.GetProperty(Me._taskHost, "HttpConnectionManagerName") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "HttpConnectionManagerName").ToString.Length > 0 Then
                HttpConnectionManagerCombobox.SelectedItem = SharedMethods.GetProperty(Me._taskHost, "HttpConnectionManagerName")
            End If
        End If

        If SharedMethods.GetProperty(Me._taskHost, "FileToDownloadStorageValue") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "FileToDownloadStorageValue").ToString.Length > 0 Then
                ' The storage kind is restored before the URL. The Select Case below uses the
                ' lookup's current row to choose the control that gets the value. For example, a
                ' stored Expression kind sends the URL text into FileToDownloadExpressionTextbox.
                FileToDownloadStoredLookupEdit.EditValue = CType(SharedMethods.GetProperty(Me._taskHost, "FileToDownloadStorageValue"), ValueStorageEnum)
            End If
        End If

        Dim fileToDownloadValue As String = String.Empty
        If SharedMethods.GetProperty(Me._taskHost, "FileToDownloadURL") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "FileToDownloadURL").ToString.Length > 0 Then
                fileToDownloadValue = SharedMethods.GetProperty(Me._taskHost, "FileToDownloadURL").ToString
            End If
        End If

        ' Setting EditValue to Variable above has already made the change handler load the
        ' variable list with no selection. Loading it again here with fileToDownloadValue selects
        ' the saved variable name.
        If FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)) IsNot Nothing Then
            Select Case CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Variable
                    LoadStringVariablesIntoComboBox(FileToDownloadVariableCombobox, fileToDownloadValue, Me._taskHost.Variables)
                Case ValueStorageEnum.Text_Value
                    FileToDownloadTextbox.Text = fileToDownloadValue
                Case ValueStorageEnum.Expression
                    FileToDownloadExpressionTextbox.Text = fileToDownloadValue
            End Select
        End If

        Dim localFileValue As String = String.Empty
        If SharedMethods.GetProperty(Me._taskHost, "LocalFileValue") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "LocalFileValue").ToString.Length > 0 Then
                localFileValue = SharedMethods.GetProperty(Me._taskHost, "LocalFileValue").ToString
            End If
        End If

        If SharedMethods.GetProperty(Me._taskHost, "LocalPathStorageValue") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "LocalPathStorageValue").ToString.Length > 0 Then
                LocalFileStorageValueLookupEdit.EditValue = CType(SharedMethods.GetProperty(Me._taskHost, "LocalPathStorageValue"), ValueStorageEnum)
            End If
        End If

        ' Same flow as the download source, with one extra Connection_Manager branch. That branch
        ' loads file connection managers and selects the saved name.
        If LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)) IsNot Nothing Then
            Select Case CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Variable
                    LoadStringVariablesIntoComboBox(LocalFileVariablesCombobox, localFileValue, Me._taskHost.Variables)
                Case ValueStorageEnum.Text_Value
                    LocalFileTextbox.Text = localFileValue
                Case ValueStorageEnum.Expression
                    LocalFileExpressionTextbox.Text = localFileValue
                Case ValueStorageEnum.Connection_Manager
                    LoadFileConnectionManagers(LocalFileConnectionManagerCombobox, Me._connections, localFileValue, True)
            End Select
        End If

        If SharedMethods.GetProperty(Me._taskHost, "StopPackageOnFailure") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "StopPackageOnFailure").ToString.Length > 0 Then
                ' The empty-string check keeps the checkbox at its designer default when no value
                ' was saved.
                StopPackageOnFailureCheckbox.Checked = SharedMethods.GetBoolProperty(Me._taskHost, "StopPackageOnFailure")
            End If
        End If

        If SharedMethods.GetProperty(Me._taskHost, "OverwriteLocalFile") IsNot Nothing Then
            If SharedMethods.GetProperty(Me._taskHost, "OverwriteLocalFile").ToString.Length > 0 Then
                OverwriteLocalFileCheckbox.Checked = SharedMethods.GetBoolProperty(Me._taskHost, "OverwriteLocalFile")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes back only the value that belongs to the chosen storage kind. Values left in hidden
    ''' controls are discarded. The download source has no Connection_Manager branch because its
    ''' lookup never offers that kind.
    ''' </summary>
    Private Sub FinalSave()
        'Actual Save Implementation
        Dim fileToDownloadStoreValue As ValueStorageEnum = CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)

        Select Case fileToDownloadStoreValue
            Case ValueStorageEnum.Variable
                ' For variables, the selected combo item is stored rather than text. LoadDefaults
                ' later selects it again by that value.
                SharedMethods.SetValue(Me._taskHost, "FileToDownloadURL", FileToDownloadVariableCombobox.SelectedItem)
            Case ValueStorageEnum.Text_Value
                SharedMethods.SetValue(Me._taskHost, "FileToDownloadURL", FileToDownloadTextbox.Text)
            Case ValueStorageEnum.Expression
                SharedMethods.SetValue(Me._taskHost, "FileToDownloadURL", FileToDownloadExpressionTextbox.Text)
        End Select

        Dim localFileStoreValue As ValueStorageEnum = CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)

        Select Case localFileStoreValue
            Case ValueStorageEnum.Variable
                SharedMethods.SetValue(Me._taskHost, "LocalFileValue", LocalFileVariablesCombobox.SelectedItem)
            Case ValueStorageEnum.Text_Value
                SharedMethods.SetValue(Me._taskHost, "LocalFileValue", LocalFileTextbox.Text)
            Case ValueStorageEnum.Expression
                SharedMethods.SetValue(Me._taskHost, "LocalFileValue", LocalFileExpressionTextbox.Text)
            Case ValueStorageEnum.Connection_Manager
                SharedMethods.SetValue(Me._taskHost, "LocalFileValue", LocalFileConnectionManagerCombobox.SelectedItem)
        End Select

        ' The storage kinds are saved next to their values, so LoadDefaults can tell how to read
        ' FileToDownloadURL and LocalFileValue back.
        SharedMethods.SetValue(Me._taskHost, "HttpConnectionManagerName", HttpConnectionManagerCombobox.SelectedItem)
        SharedMethods.SetValue(Me._taskHost, "FileToDownloadStorageValue", fileToDownloadStoreValue)
        SharedMethods.SetValue(Me._taskHost, "LocalPathStorageValue", localFileStoreValue)
        SharedMethods.SetValue(Me._taskHost, "StopPackageOnFailure", StopPackageOnFailureCheckbox.Checked)
        SharedMethods.SetValue(Me._taskHost, "OverwriteLocalFile", OverwriteLocalFileCheckbox.Checked)

    End Sub

    ''' <summary>
    ''' Collects one line per failed check and returns them all together. An empty result means the
    ''' input is valid. For example, an unselected HTTP manager plus a blank URL text box gives two
    ''' lines, and SaveButton_Click shows both in one message.
    ''' </summary>
    Private Function ValidateUserInput() As String
        Dim strMsg As String = String.Empty

        ' SelectConnectionManager is the placeholder entry of the combo. Leaving it selected
        ' counts as no choice.
        If HttpConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
            strMsg += "Select an http connection manager." & ControlChars.NewLine
        End If

        If FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)) Is Nothing Then
            strMsg += "Select where the path of the file to download." & ControlChars.NewLine
        Else
            ' Only the control for the chosen kind is checked. A blank text box is fine when the
            ' kind is Variable or Expression.
            Select Case CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Variable
                    If FileToDownloadVariableCombobox.SelectedItem.ToString = SelectNewVariable Then
                        strMsg += "Select a variable for the file to download." & ControlChars.NewLine
                    End If
                Case ValueStorageEnum.Text_Value
                    ' Trimming makes a URL made only of spaces count as empty.
                    If FileToDownloadTextbox.Text.Trim = String.Empty Then
                        strMsg += "Enter a url for the file to download." & ControlChars.NewLine
                    End If
                Case ValueStorageEnum.Expression
                    If FileToDownloadExpressionTextbox.Text.Trim = String.Empty Then
                        strMsg += "Enter an expression for the file to download." & ControlChars.NewLine
                    End If
            End Select
        End If

        If LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)) Is Nothing Then
            strMsg += "Select where the path of the file to download." & ControlChars.NewLine
        Else
            ' Each kind of the local-file lookup has its own check. For Connection_Manager, the
            ' placeholder entry counts as no selection.
            Select Case CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Variable
                    If LocalFileVariablesCombobox.SelectedItem.ToString = SelectNewVariable Then
                        strMsg += "Select a variable for the local file." & ControlChars.NewLine
                    End If
                Case ValueStorageEnum.Text_Value
                    If LocalFileTextbox.Text.Trim = String.Empty Then
                        strMsg += "Enter a path to the local file." & ControlChars.NewLine
                    End If
                Case ValueStorageEnum.Expression
                    If LocalFileExpressionTextbox.Text.Trim = String.Empty Then
                        strMsg += "Enter an expression for the local file." & ControlChars.NewLine
                    End If
                Case ValueStorageEnum.Connection_Manager
                    If LocalFileConnectionManagerCombobox.SelectedItem.ToString = SelectConnectionManager Then
                        strMsg += "Select a connection manager for the local file." & ControlChars.NewLine
                    End If
            End Select
        End If

        Return strMsg

    End Function

    ''' <summary>
    ''' Properties are written only when validation passes. Otherwise the messages are shown and the
    ''' form stays open so the user can correct the input.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click

        Try
            Dim strMsg As String = ValidateUserInput()

            If strMsg.Length > 0 Then
                MessageHandler.ShowMessage(strMsg, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Else
                FinalSave()
                ' Setting DialogResult to OK closes a form that was shown modally and tells the
                ' caller the task was saved.
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

    Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        Try
            ' Opens the shared expressions window for the task host. Any failure is shown as a
            ' message instead of escaping the handler.
            ShowExpressionsWindow(Me._taskHost)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only when the create entry is picked. Choosing an existing manager needs no action
    ''' here, because FinalSave reads SelectedItem directly.
    ''' </summary>
    Private Sub HttpConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HttpConnectionManagerCombobox.SelectedIndexChanged
        Try
            'Check if Create New... Choice is selected
            If HttpConnectionManagerCombobox.SelectedItem.ToString = CreateHttpConnectionManager Then
                ' The connection service is fetched from the service provider each time, not taken
                ' from the stored field.
                Dim connectionService As Design.IDtsConnectionService = TryCast(Me._serviceProvider.GetService(GetType(Design.IDtsConnectionService)), Design.IDtsConnectionService)

                If connectionService IsNot Nothing Then
                    ' CreateConnection("HTTP") opens the designer's new-connection dialog. The
                    ' ArrayList it returns holds the managers that were created, and only the
                    ' first is used.
                    Dim connectionManagerCreated As ArrayList = connectionService.CreateConnection("HTTP")
                    If connectionManagerCreated.Count > 0 Then
                        Dim connection As ConnectionManager = TryCast(connectionManagerCreated(0), ConnectionManager)
                        If connection IsNot Nothing Then
                            ' The list is rebuilt so it contains the new manager, which is then
                            ' selected by name. Since that name differs from the create entry, the
                            ' event raised by the selection does nothing further.
                            LoadConnectionManagers("HTTP", HttpConnectionManagerCombobox, Me._connections, String.Empty, CreateHttpConnectionManager, False)
                            HttpConnectionManagerCombobox.SelectedItem = connection.Name
                            Return
                        End If
                    End If
                    ' Reached when the dialog created nothing, for example when it was cancelled.
                    ' Index 0 moves the combo off the create entry.
                    HttpConnectionManagerCombobox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub FileToDownloadVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileToDownloadVariableCombobox.SelectedIndexChanged
        Try
            SetSelectedVariableToCombobox(FileToDownloadVariableCombobox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub LocalFileConnectionManagerCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalFileConnectionManagerCombobox.SelectedIndexChanged
        Try
            CreateConnectionManager(LocalFileConnectionManagerCombobox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    Private Sub LocalFileVariablesCombobox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalFileVariablesCombobox.SelectedIndexChanged
        Try
            SetSelectedVariableToCombobox(LocalFileVariablesCombobox)
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shortcut for the usual case in this form, where both variable combos hold String variables.
    ''' </summary>
    Private Function SetSelectedVariableToCombobox(ByVal cbo As ComboBoxEdit) As String
        Return SetSelectedVariableToCombobox(cbo, TypeCode.String)
    End Function

    ''' <summary>
    ''' Sets a variable returned by PromptAndCreateVariable() and 
    ''' sets selection for cbo to the new variable.
    ''' </summary>
    Private Function SetSelectedVariableToCombobox(ByVal cbo As ComboBoxEdit, ByVal variableTypeCode As TypeCode) As String
        ' No selection means nothing to create or return.
        If cbo.SelectedItem Is Nothing Then Return String.Empty
        ' CreateNewVariable is the entry that asks for a new variable. Any other entry except the
        ' placeholder is treated as an existing variable name.
        If cbo.SelectedItem.ToString = CreateNewVariable Then
            'MUST USE PROMPT METHOD WHICH
            'CONSERVES VARIABLE CREATION BETWEEN SCRIPT TASKS
            Me._variableService = TryCast(Me._serviceProvider.GetService(GetType(Design.IDtsVariableService)), Design.IDtsVariableService)

            ' The dialog starts with the name "NewVariable" in the User namespace, and the
            ' variable type comes from the TypeCode. The result is Nothing when the user cancels.
            Dim newVariable As Variable = _
                Me._variableService.PromptAndCreateVariable( _
                    Me._parentWindow, Me._container, "NewVariable", "User", ConvertTypeCodeToType(variableTypeCode))

            If Not newVariable Is Nothing Then
                'Select New Variable
                LoadVariablesIntoComboBox(cbo, newVariable.Name, Me._taskHost.Variables, variableTypeCode)
                ' The list is reloaded with the new variable selected, so the combo and the return
                ' value both show the created name.
                Return newVariable.Name
            Else
                'Cancel was pressed on Add Variable dialog
                cbo.SelectedIndex = 0
            End If
        ElseIf cbo.SelectedItem.ToString <> SelectNewVariable Then
            ' An existing variable was picked. Its name is returned as shown in the combo.
            Return cbo.SelectedItem.ToString
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Handles a selection in the local-file connection combo. The two create entries map to the
    ''' FILE and FLATFILE connection types. Any other entry is an existing manager whose usage type
    ''' is checked. A new or existing manager is accepted only with usage type FileExists or
    ''' CreateFile. Otherwise the combo goes back to index 0 and an exception is thrown, which the
    ''' calling handler shows as a message.
    ''' </summary>
    Private Function CreateConnectionManager(ByVal cbo As ComboBoxEdit) As String
        Dim connectionManagerType As String = String.Empty

        Select Case cbo.SelectedItem.ToString
            Case CreateLocalFileConnectionManager
                connectionManagerType = "FILE"
            Case CreateLocalFlatfileConnectionManager
                connectionManagerType = "FLATFILE"
        End Select

        ' A non-empty type means a create entry was chosen. An empty type means an existing
        ' manager or the placeholder was chosen.
        If connectionManagerType.Length > 0 Then
            Dim connectionService As Design.IDtsConnectionService = TryCast(Me._serviceProvider.GetService(GetType(Design.IDtsConnectionService)), Design.IDtsConnectionService)

            If Not connectionService Is Nothing Then
                Dim connectionManagerCreated As ArrayList = connectionService.CreateConnection(connectionManagerType)
                If connectionManagerCreated.Count > 0 Then
                    Dim connection As ConnectionManager = TryCast(connectionManagerCreated(0), ConnectionManager)
                    If Not connection Is Nothing Then
                        ' A file connection with another usage type cannot serve as the download
                        ' target, so it is refused even though the manager has already been
                        ' created.
                        If GetUsageType(connection.Name, Me._connections) = DTSFileConnectionUsageType.FileExists OrElse _
                           GetUsageType(connection.Name, Me._connections) = DTSFileConnectionUsageType.CreateFile Then

                            ' Reloads the file managers with the new one selected and returns its
                            ' name.
                            LoadFileConnectionManagers(cbo, Me._connections, connection.Name, True)
                            Return connection.Name
                        Else
                            cbo.SelectedIndex = 0
                            Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
                        End If
                    End If
                End If
                ' Reached when nothing was created. The combo goes back to index 0.
                cbo.SelectedIndex = 0
            End If
        Else
            'Check to see that a proper connection manager was selected.
            If cbo.SelectedItem.ToString() <> SelectConnectionManager Then

                ' The empty Case keeps valid usage types and lets them reach the Return below.
                ' Every other usage type resets the combo and throws.
                Select Case GetUsageType(cbo.SelectedItem.ToString, Me._connections)
                    Case DTSFileConnectionUsageType.FileExists, DTSFileConnectionUsageType.CreateFile

                    Case Else
                        'Return Select Connection Manager
                        cbo.SelectedIndex = 0
                        Throw New Exception("Please select a file connection manager with a usage type of Create File or File Exists.")
                End Select
                ' SelectedItem is read after the usage check, so the returned name is one that
                ' passed the check.
                Return cbo.SelectedItem.ToString
            End If
        End If
        ' Returned for the placeholder, or when no connection service is available.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Shows exactly one input control for the chosen kind and relabels the field. Hidden controls
    ''' keep their contents, but FinalSave ignores them.
    ''' </summary>
    Private Sub FileToDownloadStoredLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileToDownloadStoredLookupEdit.EditValueChanged
        Try
            Select Case CType(FileToDownloadStoredLookupEdit.GetColumnValue(FileToDownloadStoredLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Text_Value
                    FileToDownloadLabel.Text = "Enter Path of File To Download:"
                    FileToDownloadVariableCombobox.Visible = False
                    FileToDownloadTextbox.Visible = True
                    FileToDownloadExpressionTextbox.Visible = False

                Case ValueStorageEnum.Expression
                    FileToDownloadLabel.Text = "Create Expression For The Path:"
                    FileToDownloadExpressionTextbox.Visible = True
                    FileToDownloadVariableCombobox.Visible = False
                    FileToDownloadTextbox.Visible = False

                Case ValueStorageEnum.Variable
                    FileToDownloadLabel.Text = "Choose Variable:"
                    FileToDownloadVariableCombobox.Visible = True
                    ' The variable list is loaded with no selection each time Variable is chosen.
                    ' Switching away and back therefore clears an earlier pick.
                    LoadStringVariablesIntoComboBox(FileToDownloadVariableCombobox, String.Empty, Me._taskHost.Variables)
                    FileToDownloadTextbox.Visible = False
                    FileToDownloadExpressionTextbox.Visible = False
            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the expression builder with the current text as the starting expression and String as
    ''' the result type. The text box is overwritten only when the builder closes with OK.
    ''' </summary>
    Private Sub FileToDownloadExpressionTextbox_ButtonPressed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FileToDownloadExpressionTextbox.ButtonPressed
        Try
            Dim builder As ExpressionBuilder = Nothing
            builder = ExpressionBuilder.Instantiate(Me._taskHost.Variables, Me._taskHost.VariableDispenser, GetType(System.String), FileToDownloadExpressionTextbox.Text)
            Dim result As DialogResult = builder.ShowDialog()

            If builder.DialogResult = Windows.Forms.DialogResult.OK Then
                'Set Expression
                FileToDownloadExpressionTextbox.Text = builder.Expression
            End If
            ' The builder is disposed after its result has been read.
            builder.Dispose()
            builder = Nothing 'Clean up expression builder
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

#Region "Local File Destination"


    ''' <summary>
    ''' Does the same job as the download-source handler, plus a fourth kind. Choosing
    ''' Connection_Manager loads the file connection managers with none preselected.
    ''' </summary>
    Private Sub LocalFileStorageValueLookupEdit_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocalFileStorageValueLookupEdit.EditValueChanged
        Try
            Select Case CType(LocalFileStorageValueLookupEdit.GetColumnValue(LocalFileStorageValueLookupEdit.Properties.Columns(0)), ValueStorageEnum)
                Case ValueStorageEnum.Text_Value
                    LocalFileLabel.Text = "Enter File Path For Local File:"
                    LocalFileConnectionManagerCombobox.Visible = False
                    LocalFileVariablesCombobox.Visible = False
                    LocalFileExpressionTextbox.Visible = False
                    LocalFileTextbox.Visible = True
                Case ValueStorageEnum.Connection_Manager
                    LocalFileLabel.Text = "Local File Path Connection Manager:"
                    LocalFileConnectionManagerCombobox.Visible = True
                    ' The last argument, True, is the same one LoadDefaults and
                    ' CreateConnectionManager pass, so all three build the list the same way.
                    LoadFileConnectionManagers(LocalFileConnectionManagerCombobox, Me._connections, String.Empty, True)
                    LocalFileVariablesCombobox.Visible = False
                    LocalFileTextbox.Visible = False
                    LocalFileExpressionTextbox.Visible = False
                Case ValueStorageEnum.Expression
                    LocalFileLabel.Text = "Create Expression For Local File Path:"
                    LocalFileVariablesCombobox.Visible = False
                    LocalFileConnectionManagerCombobox.Visible = False
                    LocalFileExpressionTextbox.Visible = True
                    LocalFileTextbox.Visible = False
                Case ValueStorageEnum.Variable
                    LocalFileLabel.Text = "Choose Variable For File Path:"
                    LocalFileVariablesCombobox.Visible = True
                    ' Only String variables are offered, which matches the TypeCode.String default
                    ' used when a variable is created from this combo.
                    LoadStringVariablesIntoComboBox(LocalFileVariablesCombobox, String.Empty, Me._taskHost.Variables)
                    LocalFileConnectionManagerCombobox.Visible = False
                    LocalFileExpressionTextbox.Visible = False
                    LocalFileTextbox.Visible = False
            End Select
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the download-source builder, applied to the local file path expression.
    ''' </summary>
    Private Sub LocalFileExpressionTextbox_ButtonPressed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles LocalFileExpressionTextbox.ButtonPressed
        Try
            Dim builder As ExpressionBuilder = Nothing
            builder = ExpressionBuilder.Instantiate(Me._taskHost.Variables, Me._taskHost.VariableDispenser, GetType(System.String), LocalFileExpressionTextbox.Text)
            Dim result As DialogResult = builder.ShowDialog()

            If builder.DialogResult = Windows.Forms.DialogResult.OK Then
                'Set Expression
                LocalFileExpressionTextbox.Text = builder.Expression
            End If
            ' Dispose runs only after the dialog returns normally. If the dialog throws, the catch
            ' below shows the error instead.
            builder.Dispose()
            builder = Nothing 'Clean up expression builder
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error occurred", Me, False)
        End Try
    End Sub

#End Region


#End Region

End Class
End Namespace
