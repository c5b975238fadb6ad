' Provides the design-time editor dialog for an SFTP task. It reads the task's stored properties
' from the TaskHost into the controls, lets the user pick an action, and writes the values back
' when Save passes validation. Picking an action runs SetVisibleControls, which sets which
' controls are enabled, the help text kept in Tag, the browse mode and the type of result
' variable. The constructor fills the combo boxes before the Load event runs LoadProperties, so
' stored values can be matched to items that already exist. Each combo box starts with placeholder
' and "create new" entries, and choosing a "create new" entry opens a designer service prompt.
Imports Microsoft.DataTransformationServices.Controls
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design
Imports ZENMEFEN.TaskFactory.SFTPConnectionManager
Imports ZENMEFEN.TaskFactory.SFTPTask.Enums
Imports ZENMEFEN.TaskFactory.CommonManagers

Namespace SFTPTask.UI
Public Class SFTPTaskForm
  Inherits BaseForm

#Region "Local Variables"

    ''' <summary>
    ''' Host whose named properties are read in LoadProperties and written in Save; its Variables
    ''' collection also supplies every variable combo box.
    ''' </summary>
    Private m_TaskHost As TaskHost
    ''' <summary>
    ''' Package connections. They are enumerated to list SFTP managers and indexed by the selected
    ''' combo text in Save and in the browser handler.
    ''' </summary>
    Private m_Connections As Connections
    ''' <summary>
    ''' Used to fetch the connection and variable designer services each time a "create new" entry
    ''' is chosen.
    ''' </summary>
    Private m_ServiceProvider As IServiceProvider
    Private m_SftpConnectionName As String = String.Empty
    ''' <summary>
    ''' Service from the constructor. LoadSFTPConnectionManagers uses it to add each listed SFTP
    ''' manager to the package.
    ''' </summary>
    Private m_ConnectionService As IDtsConnectionService
    Private m_Container As DtsContainer
    Private m_Variables As Variables
    Private m_VariableService As IDtsVariableService
    Private m_WindowsHandler As IWin32Window
    Private Const SendFiles As String = "Send file(s) to a remote server"
    Private Const DownloadFiles As String = "Download file(s) from a remote server"
    ''' <summary>
    ''' Sentinel entry that LoadSFTPConnectionManagers always puts at index 1. Selecting it starts
    ''' the create-connection flow instead of choosing a manager.
    ''' </summary>
    Private Const CreateNewSftpConnection As String = "<Create New SFTP Connection...>"
    ''' <summary>
    ''' Set by SetVisibleControls for each action and passed to FTPBrowser, so directory actions
    ''' browse folders only and file actions browse files and folders.
    ''' </summary>
    Private m_BrowserType As FTPBrowser.BrowserTypeEnum = FTPBrowser.BrowserTypeEnum.Files_And_Folders
    ''' <summary>
    ''' Boolean for the file-exists check and Object for the file list actions. It decides which
    ''' variables fill FileExistsVariableCombobox, and the type and default name of a result
    ''' variable created from there.
    ''' </summary>
    Private m_VariableDatatype As TypeCode = TypeCode.Boolean

#End Region

    ''' <summary>
    ''' Applies the skin before InitializeComponent so the controls are created with it. A skin
    ''' failure is swallowed so styling can never stop the editor from opening.
    ''' </summary>
    Public Sub New(ByVal taskHost As TaskHost, _
                   ByVal connections As Connections, _
                   ByVal serviceProvider As IServiceProvider, _
                   ByVal connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService, _
                   ByVal variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try
        InitializeComponent()

        ' The services are stored before LoadComboBoxes because it reads variables and connections
        ' from m_TaskHost and m_Connections. Any failure is shown as a message and construction
        ' still completes.
        Try
            IsFreeTask = False
            m_TaskHost = taskHost
            m_Connections = connections
            m_ServiceProvider = serviceProvider
            m_ConnectionService = connectionService
            m_VariableService = variableService
            LoadComboBoxes()
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub

    ''' <summary>
    ''' Does only skin setup and InitializeComponent. No host, connections or services are stored,
    ''' and no combo box is filled.
    ''' </summary>
    Public Sub New()
        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception
        End Try
        IsFreeTask = False
        InitializeComponent()
    End Sub


#Region "Properties"

    ''' <summary>
    ''' Returns a fixed help key. The setter discards any value assigned.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-sftp"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

#End Region

  ''' <summary>
  ''' Runs whenever the action changes, including when LoadProperties assigns EditValue. The enum
  ''' value is read from the hidden column 0, which is Nothing while no row is selected.
  ''' </summary>
  Private Sub TaskActionComboBox_EditValueChanged(sender As Object, e As EventArgs) Handles TaskActionComboBox.EditValueChanged
    Try
      If TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)) Is Nothing Then
        Exit Sub
      End If
      ' Despite its name, True here turns the local overwrite label and checkbox on. Only the two
      ' download actions set it, because only they write local files.
      Dim disableOverwrite As Boolean = False
      Dim taskAction As TaskActionEnum = CType(TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)), TaskActionEnum)

      ' The local group is re-enabled first, then disabled for actions that only work on the
      ' server. For example, Delete_file_on_server leaves it disabled and Upload_file_to_server
      ' leaves it enabled.
      LocalGroupControl.Enabled = True

      If taskAction = TaskActionEnum.Download_file_from_server OrElse taskAction = TaskActionEnum.Download_directory_from_server Then
        disableOverwrite = True
      ElseIf taskAction = TaskActionEnum.Delete_directory_on_server OrElse taskAction = TaskActionEnum.Delete_file_on_server OrElse _
        taskAction = TaskActionEnum.Create_directory_on_server OrElse taskAction = TaskActionEnum.Check_if_file_exists_on_server _
        OrElse taskAction = TaskActionEnum.Get_list_of_files OrElse _
        taskAction = TaskActionEnum.Get_list_of_files_with_metadata OrElse _
        taskAction = TaskActionEnum.Delete_directory_files_on_server Then
        LocalGroupControl.Enabled = False
      End If
      OverwriteLabel.Enabled = disableOverwrite
      OverwriteLocalCheckbox.Enabled = disableOverwrite

      ' Must run after the selection is known to be non-empty, because it reads the same column
      ' value and casts it to the enum.
      SetVisibleControls()
    Catch ex As Exception
      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Each control is first put back to its default state. The branch for the current action then
  ''' enables what that action uses, so a new action must enable its controls explicitly. The
  ''' visibility of the remote overwrite controls is not reset here. It keeps whatever an earlier
  ''' branch set unless the current branch sets it.
  ''' </summary>
  Private Sub SetVisibleControls()
    LeaveBlankLabel.Visible = False
    OverwriteRemoteFileCheckbox.Enabled = False
    OverwriteRemoteLabel.Enabled = False
    FilterLabel.Enabled = False
    FileFilterTextbox.Enabled = False
    ' The label text is reset here because the Upload_file_to_server and Rename_file branches
    ' rename it to describe a new file name.
    FilterLabel.Text = "File Filter:"
    FileExistsVariableCombobox.Enabled = False
    SelectVariableLabel.Enabled = False
    IncludeRemoteSubdirectoriesCheckbox.Enabled = False
    IncludeRemoteSubDirectoriesLabel.Enabled = False
    IncludeLocalSubdirectoriesCheckbox.Enabled = False
    IncludeLocalSubdirectoriesLabel.Enabled = False
    LocalFileFilterLabel.Enabled = False
    LocalFileFilterTextbox.Enabled = False
    LocalGroupControl.Enabled = True
    RenameFileLeaveBlankLabel.Visible = False

    ' These help texts go into the Tag of the remote path textbox and variable combo. They differ
    ' by whether the path names a directory, names a file, or may be left blank for the default
    ' directory.
    Dim enterTheDirectoryText As String = "Enter the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test)"
    Dim enterTheFileText As String = "Enter the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test.txt or test.txt)"
    Dim enterTheDirectoryOptionalText As String = "Enter the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test). Leave blank if using the default directory."
    Dim selectVariableDirectoryText As String = "Select the variable that contains the path to the directory on the server. Make sure the path is defined using / not \ (e.g. /mydirectory/test)"
    Dim selectVariableFileText As String = "Select the variable that contains the path to the file on the server. Make sure the path is defined using / not \ (e.g. /mydirectory/test.txt or test.txt)"
    Dim selectVariableDirectoryOptionalText As String = "Select the variable that contains the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test). Leave blank if using the default directory."

    Dim action As TaskActionEnum = CType(TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)), TaskActionEnum)

    ' Directory actions set the browser to Folders_Only, and the server-only actions disable the
    ' local group because they transfer nothing locally.
    If action = TaskActionEnum.Create_directory_on_server Then
      RemoteDirectoryLabel.Text = "Directory to create on server:"
      OverwriteRemoteLabel.Enabled = False
      RemoteDirectoryTextbox.Tag = enterTheDirectoryText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
      LocalGroupControl.Enabled = False
    ElseIf action = TaskActionEnum.Delete_directory_on_server Then
      RemoteDirectoryLabel.Text = "Directory to delete on the server:"
      OverwriteRemoteLabel.Enabled = False
      RemoteDirectoryTextbox.Tag = enterTheDirectoryText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
      LocalGroupControl.Enabled = False
    ElseIf action = TaskActionEnum.Delete_directory_files_on_server Then
      RemoteDirectoryLabel.Text = "Directory to delete files on server:"
      OverwriteRemoteLabel.Enabled = False
      RemoteDirectoryTextbox.Tag = enterTheDirectoryText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
      FileFilterTextbox.Enabled = True
      FilterLabel.Enabled = True
      LocalGroupControl.Enabled = False
    ElseIf action = TaskActionEnum.Delete_file_on_server Then
      RemoteDirectoryLabel.Text = "File to delete on the server:"
      OverwriteRemoteLabel.Enabled = False
      RemoteDirectoryTextbox.Tag = enterTheFileText
      RemoteDirectoryVariableComboBox.Tag = selectVariableFileText
      LocalGroupControl.Enabled = False
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
    ElseIf action = TaskActionEnum.Check_if_file_exists_on_server Then
      RemoteDirectoryLabel.Text = "File to check on the server:"
      OverwriteRemoteLabel.Visible = Me.Enabled
      RemoteDirectoryTextbox.Tag = enterTheFileText
      RemoteDirectoryVariableComboBox.Tag = selectVariableFileText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
      SelectVariableLabel.Text = "Select Result Variable:"
      SelectVariableLabel.Enabled = True
      FileExistsVariableCombobox.Enabled = True
      FileExistsVariableCombobox.Tag = "The Select Result Variable is the variable used to store the whether the file exists or not. A boolean Variable is the only valid variable type for this property."
      m_VariableDatatype = TypeCode.Boolean
      LoadTypedVariableToComboBoxes(m_VariableDatatype)
      LocalGroupControl.Enabled = False
    ElseIf action = TaskActionEnum.Get_list_of_files OrElse action = TaskActionEnum.Get_list_of_files_with_metadata Then
      RemoteDirectoryLabel.Text = "Directory location on server:"
      OverwriteRemoteLabel.Enabled = False
      RemoteDirectoryTextbox.Tag = enterTheFileText
      RemoteDirectoryVariableComboBox.Tag = selectVariableFileText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
      SelectVariableLabel.Text = "Select Result Variable:"
      SelectVariableLabel.Enabled = True
      FileExistsVariableCombobox.Enabled = True
      FileExistsVariableCombobox.Tag = "The Result Variable is the variable used to store the entire list of results for the particular action. An Object Variable is the only valid variable type for this property."
      FileFilterTextbox.Enabled = True
      FilterLabel.Enabled = True
      m_VariableDatatype = TypeCode.Object
      LoadTypedVariableToComboBoxes(m_VariableDatatype)
      LocalGroupControl.Enabled = False
    ElseIf action = TaskActionEnum.Download_directory_from_server Then
      RemoteDirectoryLabel.Text = "Directory location on server:"
      LeaveBlankLabel.Visible = True
      OverwriteRemoteLabel.Enabled = False
      FilterLabel.Enabled = True
      FileFilterTextbox.Enabled = True
      RemoteDirectoryTextbox.Tag = enterTheDirectoryOptionalText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryOptionalText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
      IncludeRemoteSubdirectoriesCheckbox.Enabled = True
      IncludeRemoteSubDirectoriesLabel.Enabled = True
      IncludeLocalSubdirectoriesCheckbox.Enabled = False
      IncludeLocalSubdirectoriesLabel.Enabled = False
      LocalGroupControl.Enabled = True
    ElseIf action = TaskActionEnum.Download_file_from_server Then
      RemoteDirectoryLabel.Text = "File to download from server:"
      OverwriteRemoteLabel.Enabled = False
      RemoteDirectoryTextbox.Tag = enterTheFileText
      RemoteDirectoryVariableComboBox.Tag = selectVariableFileText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
      LocalGroupControl.Enabled = True
    ElseIf action = TaskActionEnum.Upload_file_to_server Then
      RemoteDirectoryLabel.Text = "Directory on server to upload file:"
      LeaveBlankLabel.Visible = True
      OverwriteRemoteFileCheckbox.Visible = True
      OverwriteRemoteLabel.Visible = True
      OverwriteRemoteFileCheckbox.Enabled = True
      OverwriteRemoteLabel.Enabled = True
      LocalGroupControl.Enabled = True
      IncludeLocalSubdirectoriesCheckbox.Enabled = False
      IncludeLocalSubdirectoriesLabel.Enabled = False
      FileFilterTextbox.Enabled = True
      FilterLabel.Text = "New name of file on server:"
      FilterLabel.Enabled = True
      RenameFileLeaveBlankLabel.Visible = True
      RemoteDirectoryTextbox.Tag = enterTheDirectoryOptionalText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryOptionalText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
    ElseIf action = TaskActionEnum.Upload_directory_to_server Then
      RemoteDirectoryLabel.Text = "Directory location on server:"
      LeaveBlankLabel.Visible = True
      OverwriteRemoteFileCheckbox.Enabled = True
      OverwriteRemoteLabel.Enabled = True
      OverwriteRemoteFileCheckbox.Enabled = True
      OverwriteRemoteLabel.Enabled = True
      IncludeLocalSubdirectoriesCheckbox.Enabled = True
      IncludeLocalSubdirectoriesLabel.Enabled = True
      LocalFileFilterLabel.Enabled = True
      LocalFileFilterTextbox.Enabled = True
      LocalGroupControl.Enabled = True
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
      RemoteDirectoryTextbox.Tag = enterTheDirectoryOptionalText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryOptionalText
    ElseIf action = TaskActionEnum.Rename_file Then
      RemoteDirectoryLabel.Text = "File to be renamed on server:"
      LeaveBlankLabel.Visible = True
      OverwriteRemoteFileCheckbox.Enabled = False
      OverwriteRemoteLabel.Enabled = False
      OverwriteRemoteFileCheckbox.Enabled = False
      OverwriteRemoteLabel.Enabled = False
      IncludeLocalSubdirectoriesCheckbox.Enabled = False
      IncludeLocalSubdirectoriesLabel.Enabled = False
      LocalFileFilterLabel.Enabled = False
      LocalFileFilterTextbox.Enabled = False
      FilterLabel.Enabled = True
      FilterLabel.Text = "New file name:"
      FileFilterTextbox.Enabled = True
      LeaveBlankLabel.Visible = False
      LocalGroupControl.Enabled = False
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
      RemoteDirectoryTextbox.Tag = enterTheFileText
      RemoteDirectoryVariableComboBox.Tag = selectVariableFileText
    Else
      RemoteDirectoryLabel.Text = "Remote directory:"
      RemoteDirectoryTextbox.Tag = enterTheDirectoryOptionalText
      RemoteDirectoryVariableComboBox.Tag = selectVariableDirectoryOptionalText
      m_BrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
    End If
  End Sub

  ''' <summary>
  ''' Returns at once when a data source already exists, so a second call cannot add duplicate
  ''' columns. Each enum member becomes a ListItem whose text replaces underscores with spaces, e.g.
  ''' Download_file_from_server becomes "Download file from server".
  ''' </summary>
  Private Sub LoadEnumItemsToTaskActionComboBox()
    If TaskActionComboBox.Properties.DataSource IsNot Nothing Then
      Exit Sub
    End If
    Dim list As New List(Of ListItem)
    For Each item In System.Enum.GetValues(GetType(TaskActionEnum))
      list.Add(New ListItem With {.Value = item, .Text = System.Enum.GetName(GetType(TaskActionEnum), item).Replace("_", " ")})
    Next
    ' Ordinal comparison sorts by character code, so the ordering is case-sensitive and ignores
    ' culture.
    list.Sort(Function(x, y) String.Compare(x.Text, y.Text, System.StringComparison.Ordinal))
    ' Column 0 must stay the hidden Value column, because every handler reads the enum value
    ' through GetColumnValue(Columns(0)).
    TaskActionComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
    TaskActionComboBox.Properties.Columns(0).Visible = False
    TaskActionComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
    TaskActionComboBox.Properties.Columns(1).Caption = "Select Action"
    TaskActionComboBox.Properties.DisplayMember = "Text"
    TaskActionComboBox.Properties.ValueMember = "Value"
    TaskActionComboBox.Properties.SortColumnIndex = 1
    TaskActionComboBox.Properties.DataSource = list
  End Sub


  ''' <summary>
  ''' The placeholder and "create new" entries are added at indexes 0 and 1 before the String
  ''' variables. Setting index 0 leaves the placeholder selected, which CheckEmptyFields rejects
  ''' until a real variable is picked.
  ''' </summary>
  Private Sub LoadComboBoxes()
    LoadEnumItemsToTaskActionComboBox()
    LocalVariableNameComboBox.Properties.Items.Add(SelectNewVariable)
    LocalVariableNameComboBox.Properties.Items.Add(CreateNewVariable)
    LoadStringVariablesIntoComboBox(LocalVariableNameComboBox, String.Empty, m_TaskHost.Variables)
    LocalVariableNameComboBox.SelectedIndex = 0
    RemoteDirectoryVariableComboBox.Properties.Items.Add(SelectNewVariable)
    RemoteDirectoryVariableComboBox.Properties.Items.Add(CreateNewVariable)
    LoadStringVariablesIntoComboBox(RemoteDirectoryVariableComboBox, String.Empty, m_TaskHost.Variables)
    RemoteDirectoryVariableComboBox.SelectedIndex = 0
    ' Fills the local connection list with no manager preselected. LoadProperties later selects
    ' the stored one by name.
    LoadFileConnectionManagers(LocalConnectionManagerComboBox, m_Connections, String.Empty, True)
  End Sub

  ''' <summary>
  ''' Clears the result variable list and rebuilds it with the two sentinel entries followed by
  ''' variables of the given TypeCode. It then selects the placeholder, so any previous choice is
  ''' dropped whenever the action changes.
  ''' </summary>
  Private Sub LoadTypedVariableToComboBoxes(ByVal VariableType As TypeCode)
    FileExistsVariableCombobox.Properties.Items.Clear()
    FileExistsVariableCombobox.Properties.Items.Add(SelectNewVariable)
    FileExistsVariableCombobox.Properties.Items.Add(CreateNewVariable)
    LoadVariablesIntoComboBox(FileExistsVariableCombobox, String.Empty, m_TaskHost.Variables, VariableType)
    FileExistsVariableCombobox.SelectedIndex = 0
  End Sub

#Region "Overrides Save Button OnClick Event"

  ''' <summary>
  ''' Validation runs first. Save and DialogResult OK only happen when no message came back. An
  ''' exception in Save is shown and the dialog stays open.
  ''' </summary>
  Private Sub SaveButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
    Try
      Dim emptyFields As String = String.Empty
      emptyFields = CheckEmptyFields()

      If emptyFields.Length > 0 Then
        MessageHandler.ShowMessage(emptyFields, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
      Else
        Save()
        Me.DialogResult = DialogResult.OK
      End If
    Catch ex As Exception

      MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Builds one line per missing setting, and an empty string means the form is valid. For example,
  ''' Download_file_from_server with the local variable checkbox on, the placeholder still selected
  ''' and a blank remote path produces two lines.
  ''' </summary>
  Private Function CheckEmptyFields() As String
    Dim emptyFields As String = String.Empty
    ' The message is added, but checking goes on. The cast below then turns the missing value into
    ' the enum's zero value, and the later checks run for that value.
    If TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)) Is Nothing Then
      emptyFields += "Select the action this task will perform" & Environment.NewLine
    End If
    Dim action As TaskActionEnum = CType(TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)), TaskActionEnum)
    ' Transfer actions need a local target, taken from either a variable or a file connection
    ' manager depending on the checkbox.
    If action = TaskActionEnum.Download_directory_from_server OrElse action = TaskActionEnum.Download_file_from_server OrElse action = TaskActionEnum.Upload_directory_to_server OrElse action = TaskActionEnum.Upload_file_to_server Then
      If LocalPathVariableCheckBox.Checked Then
        If LocalVariableNameComboBox.SelectedItem.ToString() = SelectNewVariable Then
          emptyFields += "Select the local path variable" & Environment.NewLine
        End If
      Else
        If LocalConnectionManagerComboBox.SelectedItem.ToString() = SelectConnectionManager Then
          emptyFields += "Select the local connection manager" & Environment.NewLine
        End If
      End If
      ' Of the transfer actions, only a single-file download insists on a remote path. The others
      ' accept a blank path to mean the default directory.
      If action = TaskActionEnum.Download_file_from_server Then
        If RemotePathStoredInVariableCheckbox.Checked Then
          If Me.RemoteDirectoryVariableComboBox.SelectedItem Is Nothing OrElse Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString.Length = 0 Then
            emptyFields += "Select the file to download from server" & Environment.NewLine
          End If
        Else
          If Me.RemoteDirectoryTextbox.Text.Trim().Length = 0 Then
            emptyFields += "Enter the file to download from server" & Environment.NewLine
          End If
        End If
      End If
    End If

    If action = TaskActionEnum.Check_if_file_exists_on_server Then
      If RemotePathStoredInVariableCheckbox.Checked Then
        If Me.RemoteDirectoryVariableComboBox.SelectedItem Is Nothing OrElse Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString.Length = 0 Then
          emptyFields += "Select the variable that contains the file to check on the server" & Environment.NewLine
        End If
      Else
        If Me.RemoteDirectoryTextbox.Text.Trim().Length = 0 Then
          emptyFields += "Enter the file to check on the server" & Environment.NewLine
        End If
      End If


      ' The "create new" entry is rejected as well as the placeholder, because it is not a usable
      ' variable name.
      If FileExistsVariableCombobox.SelectedItem.ToString = SelectNewVariable OrElse FileExistsVariableCombobox.SelectedItem.ToString = CreateNewVariable Then
        emptyFields += "Select the variable that will contain the result of the file check" & Environment.NewLine
      End If
    End If
    If action = TaskActionEnum.Get_list_of_files OrElse action = TaskActionEnum.Get_list_of_files_with_metadata Then
      If FileExistsVariableCombobox.SelectedItem.ToString = SelectNewVariable OrElse FileExistsVariableCombobox.SelectedItem.ToString = CreateNewVariable Then
        emptyFields += "Select the variable that will contain the result of the get files list" & Environment.NewLine
      End If
    End If

    ' Applies to every action, but only the placeholder is rejected here.
    If RemotePathStoredInVariableCheckbox.Checked Then
      If Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString() = SelectNewVariable Then
        emptyFields += "Select the remote directory variable" & Environment.NewLine
      End If
    End If
    ' Every action needs a remote SFTP connection manager.
    If RemoteConnectionManagerComboBox.SelectedItem.ToString() = SelectConnectionManager Then
      emptyFields += "Select the remote connection manager" & Environment.NewLine
    End If
    ' Creating or deleting on the server needs an explicit path, either as text or as a variable.
    If action = TaskActionEnum.Create_directory_on_server OrElse action = TaskActionEnum.Delete_directory_on_server OrElse action = TaskActionEnum.Delete_file_on_server Then
      If RemotePathStoredInVariableCheckbox.Checked Then
        If Me.RemoteDirectoryVariableComboBox.SelectedItem Is Nothing OrElse Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString.Length = 0 Then
          emptyFields += "Select the Remote directory variable" & Environment.NewLine
        End If
      Else
        If Me.RemoteDirectoryTextbox.Text.Trim().Length = 0 Then
          emptyFields += "Enter the Remote directory" & Environment.NewLine
        End If
      End If
    End If
    Return emptyFields
  End Function

  ''' <summary>
  ''' Writes every property by name whatever the action, so values from controls the action does not
  ''' use are stored as well. LoadProperties reads the same names back.
  ''' </summary>
  Private Sub Save()
    SharedMethods.SetValue(Me.m_TaskHost, "StopPackageOnFailure", Me.StopPackageOnFailureCheckbox.Checked)
    SharedMethods.SetValue(Me.m_TaskHost, "LocalConnectionManagerName", Me.LocalConnectionManagerComboBox.SelectedItem.ToString)
    SharedMethods.SetValue(Me.m_TaskHost, "LocalPathStoredInVariable", Me.LocalPathVariableCheckBox.Checked)
    SharedMethods.SetValue(Me.m_TaskHost, "OverwriteLocalFile", Me.OverwriteLocalCheckbox.Checked)
    SharedMethods.SetValue(Me.m_TaskHost, "OverwriteRemoteFile", Me.OverwriteRemoteFileCheckbox.Checked)

    ' The host's built-in failure flag mirrors the StopPackageOnFailure property so the two stay
    ' in step.
    Me.m_TaskHost.FailPackageOnFailure = Me.StopPackageOnFailureCheckbox.Checked
    If RemotePathStoredInVariableCheckbox.Checked Then
      ' RemoteDirectoryOrFile holds either a variable name or a literal path.
      ' RemotePathStoredInVariable, saved below, says which one it is.
      SharedMethods.SetValue(Me.m_TaskHost, "RemoteDirectoryOrFile", Me.RemoteDirectoryVariableComboBox.SelectedItem)
    Else
      SharedMethods.SetValue(Me.m_TaskHost, "RemoteDirectoryOrFile", Me.RemoteDirectoryTextbox.Text)
    End If
    SharedMethods.SetValue(Me.m_TaskHost, "LocalFileVariableName", Me.LocalVariableNameComboBox.SelectedItem)
    SharedMethods.SetValue(Me.m_TaskHost, "ResultVariable", Me.FileExistsVariableCombobox.SelectedItem)
    SharedMethods.SetValue(Me.m_TaskHost, "RemotePathStoredInVariable", Me.RemotePathStoredInVariableCheckbox.Checked)
    ' Stores the connection's ID rather than its display name. LoadSFTPConnectionManagers accepts
    ' either when it restores the selection.
    SharedMethods.SetValue(Me.m_TaskHost, "RemoteFTPConnectionName", Me.m_Connections.Item(Me.RemoteConnectionManagerComboBox.SelectedItem).ID)
    SharedMethods.SetValue(Me.m_TaskHost, "TaskAction", Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)))
    SharedMethods.SetValue(Me.m_TaskHost, "FileFilter", Me.FileFilterTextbox.Text)
    SharedMethods.SetValue(Me.m_TaskHost, "LocalFileFilter", Me.LocalFileFilterTextbox.Text)
    ' Both directions share the one IncludeSubdirectories property, so the checkbox that is read
    ' depends on whether the action uploads or downloads.
    Dim action As TaskActionEnum = CType(TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)), TaskActionEnum)
    If action = TaskActionEnum.Upload_directory_to_server Then
      SharedMethods.SetValue(Me.m_TaskHost, "IncludeSubdirectories", Me.IncludeLocalSubdirectoriesCheckbox.Checked)
    ElseIf action = TaskActionEnum.Download_directory_from_server Then
      SharedMethods.SetValue(Me.m_TaskHost, "IncludeSubdirectories", Me.IncludeRemoteSubdirectoriesCheckbox.Checked)
    ElseIf action = TaskActionEnum.Rename_file OrElse action = TaskActionEnum.Upload_file_to_server Then
      ' NewFileName comes from the same textbox already saved as FileFilter, so for these two
      ' actions both properties hold the same text.
      SharedMethods.SetValue(Me.m_TaskHost, "NewFileName", Me.FileFilterTextbox.Text)
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Only the "create new" sentinel needs handling here. Any real manager is simply kept as the
  ''' selection.
  ''' </summary>
  Private Sub RemoteConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RemoteConnectionManagerComboBox.SelectedIndexChanged
    Try
      If Me.RemoteConnectionManagerComboBox.SelectedItem Is Nothing Then
        Exit Sub
      End If
      If Me.RemoteConnectionManagerComboBox.SelectedItem.ToString = CreateNewSftpConnection Then
        Dim dtsConnectionService As IDtsConnectionService = TryCast(Me.m_ServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)
        If dtsConnectionService IsNot Nothing Then

          ' CreateConnection opens the designer's new-connection dialog for the given connection
          ' type and returns what was created, which may be empty if the user cancels.
          Dim newConnections As ArrayList = dtsConnectionService.CreateConnection("SFTPConnection")
          If newConnections.Count > 0 Then
            Dim con As ConnectionManager = TryCast(newConnections(0), ConnectionManager)
            If con IsNot Nothing Then
              ' Reloading selects the new manager by name, which raises this handler again with a
              ' non-sentinel item. Exit Sub skips the reset to the placeholder below.
              Me.LoadSFTPConnectionManagers(con.Name)
              Exit Sub
            End If
          End If
          ' A cancelled or empty creation returns the selection to the placeholder so the sentinel
          ' does not stay selected.
          Me.RemoteConnectionManagerComboBox.SelectedIndex = 0
        End If
      End If
    Catch ex As Exception
      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  Private Sub RemotePathStoredInVariableCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles RemotePathStoredInVariableCheckbox.CheckedChanged
    ' Only the variable combo's visibility changes here. CheckEmptyFields and Save read the same
    ' checkbox to decide whether the combo or the textbox supplies the remote path.
    If RemotePathStoredInVariableCheckbox.Checked Then
      Me.RemoteDirectoryVariableComboBox.Visible = True
    Else
      Me.RemoteDirectoryVariableComboBox.Visible = False
    End If
  End Sub

#Region "Overrides Form's Load Event"

  ''' <summary>
  ''' Runs after the constructor has filled the combo boxes, so LoadProperties can select stored
  ''' values among existing items.
  ''' </summary>
  Private Sub TaskPropertiesLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Me.LoadProperties()
      Me.TaskNameLabel.Text = "Secure FTP Task"
      Me.TaskDescriptionLabel.Text = "Configure the properties below to interact with a secure FTP site"
      Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("SecureFTP_small"), System.Drawing.Image)
    Catch ex As Exception
      MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Each property is applied only when it exists and is not an empty string, so missing values
  ''' keep the control defaults. The order matters: RemotePathStoredInVariable comes before
  ''' RemoteDirectoryOrFile, and TaskAction comes before ResultVariable.
  ''' </summary>
  Private Sub LoadProperties()
    If SharedMethods.GetProperty(Me.m_TaskHost, "StopPackageOnFailure") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "StopPackageOnFailure").ToString.Length > 0 Then
        Me.StopPackageOnFailureCheckbox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "StopPackageOnFailure"))
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "LocalConnectionManagerName") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "LocalConnectionManagerName").ToString.Length > 0 Then
        Me.LocalConnectionManagerComboBox.SelectedItem = SharedMethods.GetProperty(Me.m_TaskHost, "LocalConnectionManagerName")
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "LocalPathStoredInVariable") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "LocalPathStoredInVariable").ToString.Length > 0 Then
        Me.LocalPathVariableCheckBox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "LocalPathStoredInVariable"))
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "LocalFileVariableName") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "LocalFileVariableName").ToString.Length > 0 Then
        Me.LocalVariableNameComboBox.SelectedItem = SharedMethods.GetProperty(Me.m_TaskHost, "LocalFileVariableName")
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "OverwriteLocalFile") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "OverwriteLocalFile").ToString.Length > 0 Then
        Me.OverwriteLocalCheckbox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "OverwriteLocalFile"))
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "OverwriteRemoteFile") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "OverwriteRemoteFile").ToString.Length > 0 Then
        Me.OverwriteRemoteFileCheckbox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "OverwriteRemoteFile"))
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "RemoteFTPConnectionName") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "RemoteFTPConnectionName").ToString.Length > 0 Then
        ' The stored value is normally a connection ID, as Save writes it. The list is rebuilt
        ' with that manager selected, or with the placeholder when nothing is stored.
        Me.LoadSFTPConnectionManagers(SharedMethods.GetProperty(Me.m_TaskHost, "RemoteFTPConnectionName").ToString)
      Else
        Me.LoadSFTPConnectionManagers(String.Empty)
      End If
    Else
      Me.LoadSFTPConnectionManagers(String.Empty)
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "RemotePathStoredInVariable") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "RemotePathStoredInVariable").ToString.Length > 0 Then
        Me.RemotePathStoredInVariableCheckbox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "RemotePathStoredInVariable"))
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "RemoteDirectoryOrFile") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "RemoteDirectoryOrFile").ToString.Length > 0 Then
        ' The checkbox was restored just above, so the stored path goes to the variable combo or
        ' to the textbox to match how it was saved.
        If Me.RemotePathStoredInVariableCheckbox.Checked Then
          Me.RemoteDirectoryVariableComboBox.SelectedItem = SharedMethods.GetProperty(Me.m_TaskHost, "RemoteDirectoryOrFile")
        Else
          Me.RemoteDirectoryTextbox.Text = SharedMethods.GetProperty(Me.m_TaskHost, "RemoteDirectoryOrFile").ToString
        End If
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "TaskAction") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "TaskAction").ToString.Length > 0 Then
        ' Assigning EditValue raises EditValueChanged, which runs SetVisibleControls and refills
        ' the result variable list for the restored action.
        TaskActionComboBox.EditValue = CType(SharedMethods.GetProperty(Me.m_TaskHost, "TaskAction"), TaskActionEnum)
      End If
    End If
    Dim action As TaskActionEnum = CType(TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)), TaskActionEnum)
    If action = TaskActionEnum.Upload_directory_to_server Then
      ' Convert.ToBoolean returns False for Nothing, so a missing IncludeSubdirectories value
      ' leaves the checkbox unchecked.
      Me.IncludeLocalSubdirectoriesCheckbox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "IncludeSubdirectories"))
    ElseIf action = TaskActionEnum.Download_directory_from_server Then
      Me.IncludeRemoteSubdirectoriesCheckbox.Checked = System.Convert.ToBoolean(SharedMethods.GetProperty(Me.m_TaskHost, "IncludeSubdirectories"))
    End If
    If action = TaskActionEnum.Rename_file Then
      ' For Rename_file the new name is loaded into FileFilterTextbox. A non-empty FileFilter
      ' below then overwrites it, which gives the same text because Save wrote both from this
      ' textbox.
      Me.FileFilterTextbox.Text = SharedMethods.GetProperty(Me.m_TaskHost, "NewFileName").ToString
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "FileFilter") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "FileFilter").ToString.Length > 0 Then
        Me.FileFilterTextbox.Text = SharedMethods.GetProperty(Me.m_TaskHost, "FileFilter").ToString
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "LocalFileFilter") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "LocalFileFilter").ToString.Length > 0 Then
        Me.LocalFileFilterTextbox.Text = SharedMethods.GetProperty(Me.m_TaskHost, "LocalFileFilter").ToString
      End If
    End If
    If SharedMethods.GetProperty(Me.m_TaskHost, "ResultVariable") IsNot Nothing Then
      If SharedMethods.GetProperty(Me.m_TaskHost, "ResultVariable").ToString.Length > 0 Then
        ' Restored last because setting the action above reset this combo to the placeholder.
        Me.FileExistsVariableCombobox.SelectedItem = SharedMethods.GetProperty(Me.m_TaskHost, "ResultVariable")
      End If
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Choosing "create new" prompts for a variable. On success both path combos are rebuilt so each
  ''' lists the new variable: this one selects it and the remote one keeps its current selection. A
  ''' cancel returns to the placeholder.
  ''' </summary>
  Private Sub LocalVariableNameComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles LocalVariableNameComboBox.SelectedIndexChanged
    Try
      If Me.LocalVariableNameComboBox.SelectedItem Is Nothing Then
        Exit Sub
      End If
      If Me.LocalVariableNameComboBox.SelectedItem.ToString = CreateNewVariable Then
        ' The variable service is fetched again from the service provider, replacing the one
        ' passed to the constructor.
        Me.m_VariableService = TryCast(Me.m_ServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), IDtsVariableService)
        Dim returnVar As Variable = Me.m_VariableService.PromptAndCreateVariable(Me.m_WindowsHandler, Me.m_Container)
        If returnVar IsNot Nothing Then
          LoadStringVariablesIntoComboBox(Me.LocalVariableNameComboBox, returnVar.Name, Me.m_TaskHost.Variables)
          LoadStringVariablesIntoComboBox(Me.RemoteDirectoryVariableComboBox, Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString, Me.m_TaskHost.Variables)
        Else
          Me.LocalVariableNameComboBox.SelectedIndex = 0
        End If
      End If
    Catch ex As Exception

      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Mirrors the local variable handler. A new variable is selected here, and the local combo is
  ''' rebuilt keeping its current selection.
  ''' </summary>
  Private Sub RemoteDirectoryVariableComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles RemoteDirectoryVariableComboBox.SelectedIndexChanged
    Try
      If Me.RemoteDirectoryVariableComboBox.SelectedItem Is Nothing Then
        Exit Sub
      End If
      If Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
        Me.m_VariableService = TryCast(Me.m_ServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), IDtsVariableService)
        Dim returnVar As Variable = Me.m_VariableService.PromptAndCreateVariable(Me.m_WindowsHandler, Me.m_Container)
        If returnVar IsNot Nothing Then
          LoadStringVariablesIntoComboBox(Me.RemoteDirectoryVariableComboBox, returnVar.Name, Me.m_TaskHost.Variables)
          LoadStringVariablesIntoComboBox(Me.LocalVariableNameComboBox, Me.LocalVariableNameComboBox.SelectedItem.ToString, Me.m_TaskHost.Variables)
        Else
          Me.RemoteDirectoryVariableComboBox.SelectedIndex = 0
        End If
      End If
    Catch ex As Exception

      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Either of the two create entries maps to a connection type, "FILE" or "FLATFILE". Any other
  ''' selection leaves connectionName empty and nothing happens.
  ''' </summary>
  Private Sub LocalConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles LocalConnectionManagerComboBox.SelectedIndexChanged
    Try
      If Me.LocalConnectionManagerComboBox.SelectedItem Is Nothing Then
        Exit Sub
      End If
      Dim connectionName As String = String.Empty
      If Me.LocalConnectionManagerComboBox.SelectedItem.ToString = CreateLocalFileConnectionManager Then
        connectionName = "FILE"
      ElseIf Me.LocalConnectionManagerComboBox.SelectedItem.ToString = CreateLocalFlatfileConnectionManager Then
        connectionName = "FLATFILE"
      End If
      If connectionName.Length > 0 Then
        Dim dtsConnectionService As IDtsConnectionService = TryCast(Me.m_ServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService)), IDtsConnectionService)
        If dtsConnectionService IsNot Nothing Then

          Dim newConnections As ArrayList = dtsConnectionService.CreateConnection(connectionName)
          If newConnections.Count > 0 Then
            Dim con As ConnectionManager = TryCast(newConnections(0), ConnectionManager)
            If con IsNot Nothing Then
              ' Reloads the list with the new manager selected. Exit Sub skips the reset to the
              ' placeholder.
              LoadFileConnectionManagers(LocalConnectionManagerComboBox, Me.m_Connections, con.Name, True)
              Exit Sub
            End If
          End If
          Me.LocalConnectionManagerComboBox.SelectedIndex = 0
        End If
      End If
    Catch ex As Exception

      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Rebuilds the list as the placeholder, the create entry, then each connection whose
  ''' CreationName contains "SFTPConnection", in enumeration order. For example, SFTP managers A and
  ''' C with a flat file B between them, and a stored name "C", give items placeholder, create, A, C
  ''' with index 3 selected. A stored value that matches nothing selects the placeholder.
  ''' </summary>
  Protected Sub LoadSFTPConnectionManagers(ByVal selectedConnectionManager As String)
    Me.RemoteConnectionManagerComboBox.Properties.Items.Clear()
    Me.RemoteConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
    Me.RemoteConnectionManagerComboBox.Properties.Items.Add(CreateNewSftpConnection)
    Dim intIndex As Integer = 0
    Dim connection As ConnectionManager
    Dim enumerator As ConnectionEnumerator = m_Connections.GetEnumerator
    While enumerator.MoveNext()
      connection = enumerator.Current
      If connection.CreationName IsNot Nothing Then
        If connection.CreationName.Contains("SFTPConnection") Then
          Dim intCurrentIndex As Integer = Me.RemoteConnectionManagerComboBox.Properties.Items.Add(connection.Name)
          ' Matches by ID or by name, so both the ID written by Save and the name passed after
          ' creating a connection work. If several match, the last one wins.
          If selectedConnectionManager = connection.ID Or selectedConnectionManager = connection.Name Then
            intIndex = intCurrentIndex
          End If
          Me.m_ConnectionService.AddConnectionToPackage(connection)

        End If
      End If
    End While
    Me.RemoteConnectionManagerComboBox.SelectedIndex = intIndex
  End Sub

  ''' <summary>
  ''' Switches the local target between a variable and a connection manager by relabelling the row
  ''' and toggling the variable combo's visibility.
  ''' </summary>
  Private Sub LocalPathVariableCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles LocalPathVariableCheckBox.CheckedChanged
    If LocalPathVariableCheckBox.Checked Then
      LocalConnectionLabel.Text = "Select local variable:"
      Me.LocalVariableNameComboBox.Visible = True
    Else
      LocalConnectionLabel.Text = "Local connection manager:"
      Me.LocalVariableNameComboBox.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Opens the expression editor for the task host's properties.
  ''' </summary>
  Private Sub ExpressionsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ExpressionsButton.Click
    ShowExpressionsWindow(Me.m_TaskHost)
  End Sub

  ''' <summary>
  ''' Browsing needs a real SFTP manager. The placeholder or an empty selection falls through to the
  ''' prompt at the end.
  ''' </summary>
  Private Sub OpenFTPBrowserButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles OpenFTPBrowserButton.Click
    Try

      If RemoteConnectionManagerComboBox.SelectedItem IsNot Nothing Then
        If Me.RemoteConnectionManagerComboBox.SelectedItem.ToString <> SelectConnectionManager Then
          Dim remoteConnectionManager As ConnectionManager = Me.m_Connections.Item(Me.RemoteConnectionManagerComboBox.SelectedItem)
          ' DirectCast throws if the manager returns something other than an SFTPConnection. The
          ' Catch below shows that as an error message.
          Dim remoteConnection As SFTPConnection = DirectCast(remoteConnectionManager.AcquireConnection(Nothing), SFTPConnection)
          If remoteConnection Is Nothing Then
            MessageHandler.ShowMessage("Could not get the SFTP connection manager", "Error", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Exit Sub
          End If
          ' A blank path starts the browser at "/", but only for the SFTP connection type. Other
          ' connection types start from the blank path.
          If Me.RemoteDirectoryTextbox.Text.Trim().Length = 0 Then
            If remoteConnection.ConnectionType = ZENMEFEN.TaskFactory.SFTP.ConnectionType.SFTP__SSH_FTP Then
              RemoteDirectoryTextbox.Text = "/"
            End If
          End If
          ' m_BrowserType limits the browser to folders or to files and folders, depending on the
          ' current action. Only the textbox receives the chosen path, never the variable combo.
          Dim browser As New FTPBrowser(remoteConnection, Me.RemoteDirectoryTextbox.Text.Trim, m_BrowserType)
          If browser.ShowDialog = DialogResult.OK Then
            RemoteDirectoryTextbox.Text = browser.SelectedPath
          End If
          Exit Sub
        End If
      End If
      MessageHandler.ShowMessage("Select a SFTP connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    Catch ex As Exception

      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Creates a result variable with a default name and type taken from m_VariableDatatype: Boolean
  ''' "DoesFileExist" for the file check, or Object "FilesList" for the list actions, in the User
  ''' namespace.
  ''' </summary>
  Private Sub FileExistsVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles FileExistsVariableCombobox.SelectedIndexChanged
    Try
      If Me.FileExistsVariableCombobox.SelectedItem Is Nothing Then
        Exit Sub
      End If
      If Me.FileExistsVariableCombobox.SelectedItem.ToString = CreateNewVariable Then
        Me.m_VariableService = TryCast(Me.m_ServiceProvider.GetService(GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)), IDtsVariableService)
        Dim typeOfVariable As Type = GetType(Boolean)
        Dim variableNewName As String = "DoesFileExist"
        If m_VariableDatatype = TypeCode.Object Then
          typeOfVariable = GetType(Object)
          variableNewName = "FilesList"
        End If
        Dim returnVar As Variable = Me.m_VariableService.PromptAndCreateVariable(Me.m_WindowsHandler, Me.m_Container, variableNewName, "User", typeOfVariable)
        If returnVar IsNot Nothing Then
          ' The user can change the type in the prompt, so it is checked afterwards. For example,
          ' if Object is expected and a String variable is created, the message asks for Object
          ' and the combo returns to the placeholder.
          If returnVar.DataType <> System.Type.GetTypeCode(typeOfVariable) Then
            MessageHandler.ShowMessage("The data type selected for the variable is invalid. The type of " & System.Type.GetTypeCode(typeOfVariable).ToString() & " needs to be used.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            Me.FileExistsVariableCombobox.SelectedIndex = 0
            Exit Sub
          End If
          ' Rebuilds the list filtered by the current type and selects the new variable by its
          ' qualified form, e.g. "User::FilesList".
          LoadVariablesIntoComboBox(Me.FileExistsVariableCombobox, String.Format("{0}::{1}", returnVar.Namespace, returnVar.Name), Me.m_TaskHost.Variables, Me.m_VariableDatatype)
        Else
          Me.FileExistsVariableCombobox.SelectedIndex = 0
        End If
      End If
    Catch ex As Exception

      MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
    End Try
  End Sub

End Class

End Namespace
