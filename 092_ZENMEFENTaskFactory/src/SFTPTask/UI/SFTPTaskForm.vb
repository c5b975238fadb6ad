' Provides the design-time editor for an SFTP task in an SSIS package. It reads the task's stored
' properties from the TaskHost into controls, reshapes the controls whenever the chosen action
' changes, validates the input and writes the values back. The constructor stores the host,
' connections and services and calls InitializeControls to fill the action, variable and file
' connection lists. The Load event then calls LoadPackageProperties, which builds the SFTP
' connection list and restores saved values; setting the action there fires the EditValueChanged
' handler, which sets mBrowserType and mCurrentTypeCode. The browser button and the
' result-variable creation handler later read those two fields. Saving runs ValidateForm, then
' SaveTaskValues, then sets DialogResult to OK.
Imports ZENMEFEN.TaskFactory.SCDComponentUtilities100.PublicMethods
Imports ZENMEFEN.TaskFactory.SFTP

Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Namespace SFTPTask.UI
Public Class SFTPTaskForm
    Inherits BaseForm

#Region "Declarations"
    ''' <summary>
    ''' Task being edited. LoadPackageProperties reads its properties and SaveTaskValues writes
    ''' them. Its Variables collection feeds every variable combo box on the form.
    ''' </summary>
    Private mTaskHost As TaskHost
    ''' <summary>
    ''' Package connection collection. LoadSFTPConnectionManagers scans it for SFTP managers. It is
    ''' also indexed by the selected manager name to get the manager's ID when saving and to acquire
    ''' a connection when browsing.
    ''' </summary>
    Private mConnections As Microsoft.SqlServer.Dts.Runtime.Connections
    ''' <summary>
    ''' Used to look up the connection and variable services each time the user picks one of the
    ''' "create" entries in a combo box.
    ''' </summary>
    Private mServiceProvider As IServiceProvider
    Private mConnectionString As String = String.Empty
    ''' <summary>
    ''' Stored by the constructor. LoadSFTPConnectionManagers calls AddConnectionToPackage with it
    ''' for every SFTP manager it lists.
    ''' </summary>
    Private mConnectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService
    Private dtsContainer As DtsContainer
    Private vars As Variables
    ''' <summary>
    ''' Set by the constructor. Each create-variable handler replaces it with a fresh lookup from
    ''' mServiceProvider before prompting.
    ''' </summary>
    Private mDtsVariableService As IDtsVariableService
    Private parentWindow As System.Windows.Forms.IWin32Window
    Private Const TASK_ACTION_SEND_FILES As String = "Send file(s) to a remote server"
    Private Const TASK_ACTION_DOWNLOAD_FILES As String = "Download file(s) from a remote server"
    ''' <summary>
    ''' Sentinel entry placed at index 1 of the remote connection list. Choosing it opens the
    ''' connection creation dialog instead of selecting a manager. It is recognised by comparing the
    ''' item's text.
    ''' </summary>
    Private Const CREATE_SFTP_CONNECTION_MANAGER As String = "<Create New SFTP Connection...>"
    ''' <summary>
    ''' Passed to FTPBrowser so the browser matches the current action, for example folders only for
    ''' directory actions. SetRemoteDirectoryLabel sets it for each action.
    ''' </summary>
    Private mBrowserType As FTPBrowser.BrowserTypeEnum = FTPBrowser.BrowserTypeEnum.Files_And_Folders

    ''' <summary>
    ''' Type the result variable must have for the current action: Boolean for the exists check and
    ''' Object for the file-list actions. It filters LoadVariablesIntoVariableBox and picks the type
    ''' and default name when a result variable is created.
    ''' </summary>
    Private mCurrentTypeCode As System.TypeCode = System.TypeCode.Boolean
#End Region
#Region "Properties"

    ''' <summary>
    ''' The getter always returns the same help key. The setter discards the value, so assigning the
    ''' property changes nothing.
    ''' </summary>
    Protected Overrides Property HelpLinkURL() As String
        Get
            Return "taskfactory-help-sftp"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

#End Region
#Region "Private Sub"
    'this is the event handler for what happens after I select a value from the task action combo box. 
    Private Sub TaskActionComboBox_EditValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TaskActionComboBox.EditValueChanged
        ' Any error while reconfiguring controls is shown as a message instead of escaping the
        ' event handler.
        Try
            ' Returns early when no row is selected, because the CInt conversion below needs an
            ' actual value. This happens, for example, before a task action has been chosen.
            If Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)) Is Nothing Then Exit Sub

            ' Only the two download actions write local files, so the overwrite-local option is
            ' enabled only for them.
            Dim overwriteFile As Boolean = False
            ' Column 0 is the hidden "Value" column that LoadTaskActionComboBox fills with enum
            ' values. Decisions use this value and never the display text.
            Dim currentTaskAction As Enums.TaskActionEnum = CType(CInt(Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0))), Enums.TaskActionEnum)
            LocalGroupControl.Enabled = True

            If currentTaskAction = Enums.TaskActionEnum.DOWNLOAD_FILE OrElse currentTaskAction = Enums.TaskActionEnum.DOWNLOAD_FOLDER_WITH_SUBFOLDERS Then
                overwriteFile = True
            ElseIf currentTaskAction = Enums.TaskActionEnum.DELETE_DIRECTORY OrElse _
                 currentTaskAction = Enums.TaskActionEnum.DELETE_FILE OrElse _
           currentTaskAction = Enums.TaskActionEnum.CREATE_DIRECTORY OrElse _
           currentTaskAction = Enums.TaskActionEnum.CHECK_FILE_OR_DIRECTORY_EXISTS OrElse _
           currentTaskAction = Enums.TaskActionEnum.GET_FILES_LIST_FROM_REMOTE_DIRECTORY OrElse _
            currentTaskAction = Enums.TaskActionEnum.GET_FILES_LIST_FROM_DIRECTORY_INCLUDE_SUBDIRECTORIES OrElse _
         currentTaskAction = Enums.TaskActionEnum.DELETE_FILES_IN_DIRECTORY Then
                ' These actions work only on the server, so the local group is turned off.
                LocalGroupControl.Enabled = False
            End If


            OverwriteLabel.Enabled = overwriteFile
            OverwriteLocalCheckbox.Enabled = overwriteFile


            ' Runs after the settings above and sets LocalGroupControl.Enabled again at its start
            ' and in each case, so the per-action choice made there is the one that stays.
            SetRemoteDirectoryLabel()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this method is used to set the label next to the remote directory text box
    Private Sub SetRemoteDirectoryLabel()

        ' Returns every action-specific control to a hidden or disabled baseline first. That way,
        ' switching from one action to another leaves nothing enabled from the earlier action, and
        ' each case below only turns on what it needs.
        LeaveBlankLabel.Visible = False
        OverwriteRemoteFileCheckbox.Enabled = False
        OverwriteRemoteLabel.Enabled = False

        FilterLabel.Enabled = False
        FileFilterTextbox.Enabled = False
        ' Restores the default caption because UPLOAD_FILE and RENAME_FILE reuse the same label
        ' and textbox for a new file name.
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

        ' Three tooltip variants are placed in the Tag of the remote textbox and variable combo
        ' box. They differ by whether the path names a directory, names a file, or may be left
        ' blank for the default directory.
        Dim strRemoteDirectoryTooltip As String = ("Enter the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test)")
        Dim strRemoteFileTooltip As String = ("Enter the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test.txt or test.txt)")
        Dim strRemoteDirectoryLeaveBlankTooltip As String = ("Enter the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test). Leave blank if using the default directory.")

        Dim strRemoteDirectoryVariableTooltip As String = ("Select the variable that contains the path to the directory on the server. Make sure the path is defined using / not \ (e.g. /mydirectory/test)")
        Dim strRemoteFileVariableTooltip As String = ("Select the variable that contains the path to the file on the server. Make sure the path is defined using / not \ (e.g. /mydirectory/test.txt or test.txt)")
        Dim strRemoteDirectoryLeaveBlankVariableTooltip As String = ("Select the variable that contains the path to the directory on the server. Use / not \ to define the path (e.g. /mydirectory/test). Leave blank if using the default directory.")


        ' Reads the same hidden Value column. The event handler has already returned early when it
        ' is Nothing.
        Select Case CType(CInt(Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0))), Enums.TaskActionEnum)
            ' Directory actions restrict the browser to folders and disable the local group, since
            ' no local file is involved.
            Case Enums.TaskActionEnum.CREATE_DIRECTORY
                Me.RemoteDirectoryLabel.Text = ("Directory to create on server:")
                OverwriteRemoteLabel.Enabled = False
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
                LocalGroupControl.Enabled = False
            Case Enums.TaskActionEnum.DELETE_DIRECTORY
                Me.RemoteDirectoryLabel.Text = ("Directory to delete on the server:")
                OverwriteRemoteLabel.Enabled = False
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
                LocalGroupControl.Enabled = False
            ' Enables the filter textbox so its text can be saved as FileFilter for this action.
            Case Enums.TaskActionEnum.DELETE_FILES_IN_DIRECTORY
                Me.RemoteDirectoryLabel.Text = ("Directory to delete files on server:")
                OverwriteRemoteLabel.Enabled = False
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
                FileFilterTextbox.Enabled = True
                FilterLabel.Enabled = True

                LocalGroupControl.Enabled = False
            Case Enums.TaskActionEnum.DELETE_FILE
                Me.RemoteDirectoryLabel.Text = ("File to delete on the server:")
                OverwriteRemoteLabel.Enabled = False
                RemoteDirectoryTextbox.Tag = strRemoteFileTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteFileVariableTooltip
                LocalGroupControl.Enabled = False
                mBrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
            ' The exists check needs a Boolean result variable. The result list is cleared and
            ' reloaded with only Boolean variables, so switching here from a file-list action
            ' drops the Object variables and resets the selection to index 0.
            Case Enums.TaskActionEnum.CHECK_FILE_OR_DIRECTORY_EXISTS
                Me.RemoteDirectoryLabel.Text = ("File to check on the server:")

                OverwriteRemoteLabel.Visible = Enabled
                RemoteDirectoryTextbox.Tag = strRemoteFileTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteFileVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
                SelectVariableLabel.Text = ("Select Result Variable:")
                SelectVariableLabel.Enabled = True
                FileExistsVariableCombobox.Enabled = True
                FileExistsVariableCombobox.Tag = ("The Select Result Variable is the variable used to store the whether the file exists or not. A boolean Variable is the only valid variable type for this property.")
                mCurrentTypeCode = TypeCode.Boolean
                LoadVariablesIntoVariableBox(mCurrentTypeCode)
                LocalGroupControl.Enabled = False
            ' Both file-list actions share one case. They use the file tooltips but a folders-only
            ' browser, and they require an Object result variable, which reloads the result list
            ' with that filter.
            Case Enums.TaskActionEnum.GET_FILES_LIST_FROM_REMOTE_DIRECTORY, Enums.TaskActionEnum.GET_FILES_LIST_FROM_DIRECTORY_INCLUDE_SUBDIRECTORIES
                Me.RemoteDirectoryLabel.Text = ("Directory location on server:")
                OverwriteRemoteLabel.Enabled = False
                RemoteDirectoryTextbox.Tag = strRemoteFileTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteFileVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only

                SelectVariableLabel.Text = ("Select Result Variable:")
                SelectVariableLabel.Enabled = True
                FileExistsVariableCombobox.Enabled = True
                FileExistsVariableCombobox.Tag = ("The Result Variable is the variable used to store the entire list of results for the particular action. An Object Variable is the only valid variable type for this property.")
                FileFilterTextbox.Enabled = True
                FilterLabel.Enabled = True
                mCurrentTypeCode = TypeCode.Object
                LoadVariablesIntoVariableBox(mCurrentTypeCode)
                LocalGroupControl.Enabled = False
            ' Folder download enables the remote subdirectory checkbox and keeps the local one
            ' off. SaveTaskValues stores the remote checkbox as IncludeSubdirectories for this
            ' action.
            Case Enums.TaskActionEnum.DOWNLOAD_FOLDER_WITH_SUBFOLDERS
                RemoteDirectoryLabel.Text = ("Directory location on server:")
                LeaveBlankLabel.Visible = True
                OverwriteRemoteLabel.Enabled = False
                FilterLabel.Enabled = True
                FileFilterTextbox.Enabled = True
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryLeaveBlankTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryLeaveBlankVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
                IncludeRemoteSubdirectoriesCheckbox.Enabled = True
                IncludeRemoteSubDirectoriesLabel.Enabled = True
                IncludeLocalSubdirectoriesCheckbox.Enabled = False
                IncludeLocalSubdirectoriesLabel.Enabled = False
                LocalGroupControl.Enabled = True
            ' Single-file download uses a browser that shows files and folders, so the user can
            ' pick a file.
            Case Enums.TaskActionEnum.DOWNLOAD_FILE
                Me.RemoteDirectoryLabel.Text = ("File to download from server:")
                OverwriteRemoteLabel.Enabled = False
                RemoteDirectoryTextbox.Tag = strRemoteFileTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteFileVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
                LocalGroupControl.Enabled = True
            ' The filter textbox is reused for the new name of the uploaded file. SaveTaskValues
            ' writes its text both as FileFilter and as NewFileName for this action.
            Case Enums.TaskActionEnum.UPLOAD_FILE
                RemoteDirectoryLabel.Text = ("Directory on server to upload file:")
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
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryLeaveBlankTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryLeaveBlankVariableTooltip
                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
            ' Folder upload enables the local subdirectory option, the local file filter and the
            ' remote overwrite option. SaveTaskValues takes IncludeSubdirectories from the local
            ' checkbox for this action.
            Case Enums.TaskActionEnum.UPLOAD_FOLDER_WITH_SUBFOLDERS
                RemoteDirectoryLabel.Text = ("Directory location on server:")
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

                mBrowserType = FTPBrowser.BrowserTypeEnum.Folders_Only
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryLeaveBlankTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryLeaveBlankVariableTooltip
            ' The filter textbox holds the new file name here. LeaveBlankLabel is set visible and
            ' later hidden in the same case, so it ends hidden because the later assignment wins.
            Case Enums.TaskActionEnum.RENAME_FILE
                Me.RemoteDirectoryLabel.Text = ("File to be renamed on server:")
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
                FilterLabel.Text = ("New file name:")
                FileFilterTextbox.Enabled = True
                LeaveBlankLabel.Visible = False
                LocalGroupControl.Enabled = False
                mBrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
                RemoteDirectoryTextbox.Tag = strRemoteFileTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteFileVariableTooltip
            ' Covers any enum member not listed above. It keeps the baseline state with a generic
            ' label and a browser that shows files and folders.
            Case Else
                Me.RemoteDirectoryLabel.Text = ("Remote directory:")
                RemoteDirectoryTextbox.Tag = strRemoteDirectoryLeaveBlankTooltip
                RemoteDirectoryVariableComboBox.Tag = strRemoteDirectoryLeaveBlankVariableTooltip

                mBrowserType = FTPBrowser.BrowserTypeEnum.Files_And_Folders
        End Select
    End Sub
    'this is the sub for loading the task action combo box
    Private Sub LoadTaskActionComboBox()
        ' Builds the list only once. Checking DataSource prevents duplicate columns from being
        ' added if this is called again.
        If Me.TaskActionComboBox.Properties.DataSource Is Nothing Then
            Dim comboList As New List(Of ListItem)
            ' Adds one item per enum member. Text is the member name with underscores replaced by
            ' spaces, so DOWNLOAD_FILE is shown as "DOWNLOAD FILE", and Value keeps the enum
            ' value.
            For Each item As Object In System.Enum.GetValues(GetType(Enums.TaskActionEnum))
                comboList.Add(New ListItem() With {.Value = item, .Text = System.Enum.GetName(GetType(Enums.TaskActionEnum), item).Replace("_", " ")})
            Next

            ' Sorts by the display text with an ordinal comparison, so the list does not follow
            ' the enum's numeric order. For example, "CHECK FILE OR DIRECTORY EXISTS" comes before
            ' "CREATE DIRECTORY".
            comboList.Sort(Function(x, y) String.Compare(x.Text, y.Text, StringComparison.Ordinal))

            ' Column order matters: index 0 must be Value, because every
            ' GetColumnValue(Columns(0)) call in the form depends on it. Value is hidden and Text
            ' is shown at index 1.
            Me.TaskActionComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Value"))
            Me.TaskActionComboBox.Properties.Columns(0).Visible = False
            Me.TaskActionComboBox.Properties.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Text"))
            Me.TaskActionComboBox.Properties.Columns(1).Caption = "Select Action"

            Me.TaskActionComboBox.Properties.DisplayMember = "Text"
            Me.TaskActionComboBox.Properties.ValueMember = "Value"

            ' Sorts the dropdown by the visible text column.
            TaskActionComboBox.Properties.SortColumnIndex = 1

            ' Binds the data source last, after the columns and display and value members are
            ' configured.
            Me.TaskActionComboBox.Properties.DataSource = comboList
        End If
    End Sub
    'this is called when I first load up the form
    Private Sub InitializeControls()
        'this populates the task action combo box
        Me.LoadTaskActionComboBox()

        'populates the local variable combo box
        Me.LocalVariableNameComboBox.Properties.Items.Add(Me.SelectNewVariable)
        ' The first two items are always the "select" and "create" sentinels, at indexes 0 and 1.
        ' Choosing the create entry triggers LocalVariableNameComboBox_SelectedIndexChanged.
        Me.LocalVariableNameComboBox.Properties.Items.Add(Me.CreateNewVariable)
        Me.LoadStringVariablesIntoComboBox(Me.LocalVariableNameComboBox, String.Empty, Me.mTaskHost.Variables)
        ' Starts on the "select" sentinel, which ValidateForm rejects when the local path is
        ' stored in a variable. This index does not match the create sentinel, so no prompt opens.
        Me.LocalVariableNameComboBox.SelectedIndex = 0

        'populates the remote variable combo box
        Me.RemoteDirectoryVariableComboBox.Properties.Items.Add(Me.SelectNewVariable)
        Me.RemoteDirectoryVariableComboBox.Properties.Items.Add(Me.CreateNewVariable)

        ' Same layout as the local list: sentinels at 0 and 1, then string variables. The remote
        ' path variable is also expected to hold a string path.
        Me.LoadStringVariablesIntoComboBox(Me.RemoteDirectoryVariableComboBox, String.Empty, Me.mTaskHost.Variables)
        Me.RemoteDirectoryVariableComboBox.SelectedIndex = 0

        'populates the local connection manager lookup
        Me.LoadFileConnectionManagers(Me.LocalConnectionManagerComboBox, Me.mConnections, String.Empty, True)

    End Sub
    'this is called to load the variables into the variable box
    Private Sub LoadVariablesIntoVariableBox(ByVal type As System.TypeCode)
        ' Clears the list first so that each action change replaces the entries instead of
        ' appending to them. The sentinels are added back at 0 and 1, only variables of the given
        ' type are loaded, and the selection resets to index 0.
        Me.FileExistsVariableCombobox.Properties.Items.Clear()
        Me.FileExistsVariableCombobox.Properties.Items.Add(Me.SelectNewVariable)
        Me.FileExistsVariableCombobox.Properties.Items.Add(Me.CreateNewVariable)
        Me.LoadVariablesIntoComboBox(Me.FileExistsVariableCombobox, String.Empty, Me.mTaskHost.Variables, type)
        Me.FileExistsVariableCombobox.SelectedIndex = 0
    End Sub
    'This is the method called when I want to save off the task information at the package level
    Private Sub SaveTaskValues()
        ' These property names are the same keys LoadPackageProperties reads back, so renaming a
        ' key means changing it in both methods.
        SharedMethods.SetValue(mTaskHost, "StopPackageOnFailure", Me.StopPackageOnFailureCheckbox.Checked)
        ' Stores the selected item's text. If the user never chose a manager, this is the sentinel
        ' text, which LoadPackageProperties later selects again as the same entry.
        SharedMethods.SetValue(mTaskHost, "LocalConnectionManagerName", Me.LocalConnectionManagerComboBox.SelectedItem.ToString)
        SharedMethods.SetValue(mTaskHost, "LocalPathStoredInVariable", Me.LocalPathVariableCheckBox.Checked)
        SharedMethods.SetValue(mTaskHost, "OverwriteLocalFile", OverwriteLocalCheckbox.Checked)
        SharedMethods.SetValue(mTaskHost, "OverwriteRemoteFile", OverwriteRemoteFileCheckbox.Checked)

        ' RemoteDirectoryOrFile holds either a variable name or a literal path. The
        ' RemotePathStoredInVariable flag saved below tells which, and LoadPackageProperties reads
        ' that flag first.
        If Me.RemotePathStoredInVariableCheckbox.Checked = True Then
            SharedMethods.SetValue(mTaskHost, "RemoteDirectoryOrFile", Me.RemoteDirectoryVariableComboBox.SelectedItem)
        Else
            SharedMethods.SetValue(mTaskHost, "RemoteDirectoryOrFile", Me.RemoteDirectoryTextbox.Text)
        End If

        ' The local variable and result variable are saved whatever the action is, so they may
        ' hold a sentinel's text when the action does not use them.
        SharedMethods.SetValue(mTaskHost, "LocalFileVariableName", Me.LocalVariableNameComboBox.SelectedItem)
        SharedMethods.SetValue(mTaskHost, "ResultVariable", FileExistsVariableCombobox.SelectedItem)
        SharedMethods.SetValue(mTaskHost, "RemotePathStoredInVariable", Me.RemotePathStoredInVariableCheckbox.Checked)
        ' Stores the connection's ID, found by looking up the selected name in mConnections.
        ' LoadSFTPConnectionManagers accepts either an ID or a name, so a renamed manager is still
        ' found. ValidateForm has already rejected the sentinel entry.
        SharedMethods.SetValue(mTaskHost, "RemoteFTPConnectionName", Me.mConnections.Item(Me.RemoteConnectionManagerComboBox.SelectedItem).ID)
        ' Saves the value from the hidden Value column, not the display text.
        SharedMethods.SetValue(mTaskHost, "TaskAction", Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)))
        ' FileFilter is written for every action, including those where the textbox holds a new
        ' file name instead of a filter.
        SharedMethods.SetValue(mTaskHost, "FileFilter", FileFilterTextbox.Text)
        SharedMethods.SetValue(mTaskHost, "LocalFileFilter", LocalFileFilterTextbox.Text)

        ' IncludeSubdirectories comes from the local checkbox for uploads and from the remote
        ' checkbox for downloads. Other actions leave the stored value unchanged.
        Dim currentTaskAction As Enums.TaskActionEnum = CType(CInt(Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0))), Enums.TaskActionEnum)
        If currentTaskAction = Enums.TaskActionEnum.UPLOAD_FOLDER_WITH_SUBFOLDERS Then
            SharedMethods.SetValue(mTaskHost, "IncludeSubdirectories", IncludeLocalSubdirectoriesCheckbox.Checked)
        ElseIf currentTaskAction = Enums.TaskActionEnum.DOWNLOAD_FOLDER_WITH_SUBFOLDERS Then
            SharedMethods.SetValue(mTaskHost, "IncludeSubdirectories", IncludeRemoteSubdirectoriesCheckbox.Checked)
        ElseIf currentTaskAction = Enums.TaskActionEnum.RENAME_FILE OrElse currentTaskAction = Enums.TaskActionEnum.UPLOAD_FILE Then
            SharedMethods.SetValue(mTaskHost, "NewFileName", FileFilterTextbox.Text)
        End If
    End Sub
    'this validates the form
    Private Function ValidateForm() As String
        ' Collects one message per line. An empty result means the form is valid, and
        ' SaveButton_Click checks only its length.
        Dim strValidation As String = String.Empty
        If TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0)) Is Nothing Then
            strValidation &= "Select the action this task will perform" & Environment.NewLine
        End If

        Dim currentAction As Enums.TaskActionEnum = CType(CInt(TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0))), Enums.TaskActionEnum)
        ' The four transfer actions need a local side: either a chosen variable or a chosen
        ' connection manager, depending on the local variable checkbox.
        If currentAction = Enums.TaskActionEnum.DOWNLOAD_FOLDER_WITH_SUBFOLDERS OrElse currentAction = Enums.TaskActionEnum.DOWNLOAD_FILE OrElse currentAction = Enums.TaskActionEnum.UPLOAD_FOLDER_WITH_SUBFOLDERS OrElse currentAction = Enums.TaskActionEnum.UPLOAD_FILE Then
            If LocalPathVariableCheckBox.Checked = True Then
                'if the local path location is stored in a variable make sure they user selected something from the local variable combo box (this combo box is visible when the path to the file is stored in a variable
                If Me.LocalVariableNameComboBox.SelectedItem.ToString = SelectNewVariable Then
                    strValidation &= "Select the local path variable" & Environment.NewLine
                End If
            Else
                'if the local path location is NOT stored in a variable then I need to validate that they selected a local connection manager
                If Me.LocalConnectionManagerComboBox.SelectedItem.ToString = SelectConnectionManager Then
                    strValidation &= "Select the local connection manager" & Environment.NewLine
                End If
            End If

            ' Among the transfer actions, only single-file download requires a remote path.
            ' Uploads and folder download may leave it blank to use the default directory.
            If currentAction = Enums.TaskActionEnum.DOWNLOAD_FILE Then
                If RemotePathStoredInVariableCheckbox.Checked = True Then
                    ' Treats both a missing selection and empty text as not chosen.
                    If RemoteDirectoryVariableComboBox.SelectedItem Is Nothing OrElse RemoteDirectoryVariableComboBox.SelectedItem.ToString.Length = 0 Then
                        strValidation &= "Select the file to download from server" & Environment.NewLine
                    End If
                Else
                    If RemoteDirectoryTextbox.Text.Trim.Length = 0 Then
                        strValidation &= "Enter the file to download from server" & Environment.NewLine
                    End If
                End If
            End If

        End If

        ' The exists check needs a remote file, given either through a variable or as literal
        ' text.
        If currentAction = Enums.TaskActionEnum.CHECK_FILE_OR_DIRECTORY_EXISTS Then
            If RemotePathStoredInVariableCheckbox.Checked = True Then
                If RemoteDirectoryVariableComboBox.SelectedItem Is Nothing OrElse RemoteDirectoryVariableComboBox.SelectedItem.ToString.Length = 0 Then
                    strValidation &= "Select the variable that contains the file to check on the server" & Environment.NewLine
                End If
            Else
                If RemoteDirectoryTextbox.Text.Trim.Length = 0 Then
                    strValidation &= "Enter the file to check on the server" & Environment.NewLine
                End If
            End If


            ' Both sentinels are rejected, because the result must go into a real variable.
            If FileExistsVariableCombobox.SelectedItem.ToString = Me.SelectNewVariable OrElse FileExistsVariableCombobox.SelectedItem.ToString = Me.CreateNewVariable Then
                strValidation &= "Select the variable that will contain the result of the file check" & Environment.NewLine
            End If
        End If

        ' File-list actions also need a real result variable. The list holds only Object variables
        ' while these actions are selected.
        If currentAction = Enums.TaskActionEnum.GET_FILES_LIST_FROM_REMOTE_DIRECTORY OrElse currentAction = Enums.TaskActionEnum.GET_FILES_LIST_FROM_DIRECTORY_INCLUDE_SUBDIRECTORIES Then
            If FileExistsVariableCombobox.SelectedItem.ToString = Me.SelectNewVariable OrElse FileExistsVariableCombobox.SelectedItem.ToString = Me.CreateNewVariable Then
                strValidation &= "Select the variable that will contain the result of the get files list" & Environment.NewLine
            End If
        End If

        ' Applies to every action. For example, CREATE_DIRECTORY in variable mode with the
        ' sentinel still selected produces only this message, because the sentinel text is not
        ' empty and so passes the directory-variable check below.
        If RemotePathStoredInVariableCheckbox.Checked = True AndAlso Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString = Me.SelectNewVariable Then
            strValidation &= "Select the remote directory variable" & Environment.NewLine
        End If

        ' Every action requires an SFTP connection manager to be chosen.
        If Me.RemoteConnectionManagerComboBox.SelectedItem.ToString = Me.SelectConnectionManager Then
            strValidation &= "Select the remote connection manager" & Environment.NewLine
        End If

        ' These three actions always need a remote path, given either through a variable or as
        ' literal text.
        If currentAction = Enums.TaskActionEnum.CREATE_DIRECTORY OrElse _
                currentAction = Enums.TaskActionEnum.DELETE_DIRECTORY OrElse _
                currentAction = Enums.TaskActionEnum.DELETE_FILE Then
            If RemotePathStoredInVariableCheckbox.Checked = True Then
                If RemoteDirectoryVariableComboBox.SelectedItem Is Nothing OrElse RemoteDirectoryVariableComboBox.SelectedItem.ToString.Length = 0 Then
                    strValidation &= "Select the Remote directory variable" & Environment.NewLine
                End If
            Else
                If RemoteDirectoryTextbox.Text.Trim.Length = 0 Then
                    strValidation &= "Enter the Remote directory" & Environment.NewLine
                End If
            End If
        End If
        Return strValidation
    End Function
    'this is called when I click save
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click
        Try
            ' Validation runs before any write, so an invalid form never changes the task's
            ' properties.
            Dim strValidationError As String = Me.ValidateForm()
            If strValidationError.Length > 0 Then
                MessageHandler.ShowMessage(strValidationError, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                Exit Sub
            End If

            ' The dialog can close only after this returns without error; an exception skips the
            ' DialogResult assignment and keeps the form open.
            Me.SaveTaskValues()

            'this lets .NET know that we can close the window
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this makes sure we create a new SFTP connection manager
    Private Sub RemoteConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoteConnectionManagerComboBox.SelectedIndexChanged
        Try
            ' Returns early when the list is briefly empty, for example while
            ' LoadSFTPConnectionManagers clears and refills it.
            If Me.RemoteConnectionManagerComboBox.SelectedItem Is Nothing Then Exit Sub

            If Me.RemoteConnectionManagerComboBox.SelectedItem.ToString = CREATE_SFTP_CONNECTION_MANAGER Then
                ' Looks the connection service up from the provider at this point instead of using
                ' the stored mConnectionService.
                Dim ci As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                If ci IsNot Nothing Then
                    ' The "SFTPConnection" creation name is the same text
                    ' LoadSFTPConnectionManagers searches for. The returned list holds the
                    ' managers the user actually created.
                    Dim cm As Collections.ArrayList = ci.CreateConnection("SFTPConnection")

                    If cm.Count > 0 Then
                        ' Only the first created manager is used.
                        Dim newCM As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(cm(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                        If newCM IsNot Nothing Then
                            ' Rebuilds the list and selects the new manager by name. The early
                            ' Exit skips the reset to the sentinel below.
                            LoadSFTPConnectionManagers(newCM.Name)
                            Exit Sub
                        End If
                    End If
                    ' When the user cancels or nothing usable is created, the selection goes back
                    ' to the "select" entry so the create entry does not stay selected.
                    RemoteConnectionManagerComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this makes sure that we show the remote directory variable combo box 
    Private Sub RemotePathStoredInVariableCheckbox_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemotePathStoredInVariableCheckbox.CheckedChanged
        ' Variable mode shows the variable combo box. SaveTaskValues and LoadPackageProperties use
        ' the same checkbox to choose between that combo box and the textbox.
        If RemotePathStoredInVariableCheckbox.Checked = True Then
            Me.RemoteDirectoryVariableComboBox.Visible = True
        Else
            Me.RemoteDirectoryVariableComboBox.Visible = False
        End If
    End Sub
    'this method is called when the form first gets loaded
    Private Sub SFTPTaskForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load runs after the constructor's InitializeControls, so the lists are already filled
        ' when the stored selections are restored by item value.
        Try
            'this loads up teh properties
            Me.LoadPackageProperties()
            Me.TaskNameLabel.Text = "Secure FTP Task"
            Me.TaskDescriptionLabel.Text = "Configure the properties below to interact with a secure FTP site"
            ' Loads the icon by resource name; a missing resource gives Nothing and leaves the
            ' picture box empty.
            Me.IconPictureBox.Image = CType(My.Resources.ResourceManager.GetObject("SecureFTP_small"), System.Drawing.Image)

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this loads up the initial values that were set up when I last opened the task
    Private Sub LoadPackageProperties()

        ' Every property below follows the same pattern: a stored value is applied only when it is
        ' present and not empty, so an unset property leaves the control's default in place.
        If SharedMethods.GetProperty(Me.mTaskHost, "StopPackageOnFailure") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "StopPackageOnFailure").ToString.Length > 0 Then
            Me.StopPackageOnFailureCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "StopPackageOnFailure"))
        End If

        If SharedMethods.GetProperty(Me.mTaskHost, "LocalConnectionManagerName") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "LocalConnectionManagerName").ToString.Length > 0 Then
            ' Selecting by value works only because InitializeControls already added the matching
            ' item to the list.
            Me.LocalConnectionManagerComboBox.SelectedItem = SharedMethods.GetProperty(Me.mTaskHost, "LocalConnectionManagerName")
        End If
        If SharedMethods.GetProperty(Me.mTaskHost, "LocalPathStoredInVariable") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "LocalPathStoredInVariable").ToString.Length > 0 Then
            Me.LocalPathVariableCheckBox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "LocalPathStoredInVariable"))
        End If

        If SharedMethods.GetProperty(Me.mTaskHost, "LocalFileVariableName") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "LocalFileVariableName").ToString.Length > 0 Then
            LocalVariableNameComboBox.SelectedItem = SharedMethods.GetProperty(Me.mTaskHost, "LocalFileVariableName")
        End If


        If SharedMethods.GetProperty(Me.mTaskHost, "OverwriteLocalFile") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "OverwriteLocalFile").ToString.Length > 0 Then
            Me.OverwriteLocalCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "OverwriteLocalFile"))
        End If

        If SharedMethods.GetProperty(Me.mTaskHost, "OverwriteRemoteFile") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "OverwriteRemoteFile").ToString.Length > 0 Then
            Me.OverwriteRemoteFileCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "OverwriteRemoteFile"))
        End If

        ' The stored value is the ID written by SaveTaskValues. An empty string matches no
        ' manager, so the list starts on the "select" entry.
        If SharedMethods.GetProperty(Me.mTaskHost, "RemoteFTPConnectionName") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "RemoteFTPConnectionName").ToString.Length > 0 Then
            LoadSFTPConnectionManagers(SharedMethods.GetProperty(Me.mTaskHost, "RemoteFTPConnectionName").ToString)
        Else
            LoadSFTPConnectionManagers(String.Empty)
        End If

        ' Restored before RemoteDirectoryOrFile because this flag decides whether that value goes
        ' into the variable combo box or the textbox.
        If SharedMethods.GetProperty(Me.mTaskHost, "RemotePathStoredInVariable") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "RemotePathStoredInVariable").ToString.Length > 0 Then
            Me.RemotePathStoredInVariableCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "RemotePathStoredInVariable"))
        End If

        If SharedMethods.GetProperty(Me.mTaskHost, "RemoteDirectoryOrFile") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "RemoteDirectoryOrFile").ToString.Length > 0 Then
            If Me.RemotePathStoredInVariableCheckbox.Checked = True Then
                Me.RemoteDirectoryVariableComboBox.SelectedItem = SharedMethods.GetProperty(Me.mTaskHost, "RemoteDirectoryOrFile")
            Else
                Me.RemoteDirectoryTextbox.Text = SharedMethods.GetProperty(Me.mTaskHost, "RemoteDirectoryOrFile").ToString
            End If
        End If


        ' Setting EditValue fires TaskActionComboBox_EditValueChanged, which configures the
        ' controls for the action and reloads the result-variable list. Because of this,
        ' ResultVariable is restored only at the end of this method.
        If SharedMethods.GetProperty(Me.mTaskHost, "TaskAction") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "TaskAction").ToString.Length > 0 Then
            Me.TaskActionComboBox.EditValue = CType(SharedMethods.GetProperty(Me.mTaskHost, "TaskAction"), Enums.TaskActionEnum)
        End If

        Dim currentTaskAction As Enums.TaskActionEnum = CType(CInt(Me.TaskActionComboBox.GetColumnValue(TaskActionComboBox.Properties.Columns(0))), Enums.TaskActionEnum)
        If currentTaskAction = Enums.TaskActionEnum.UPLOAD_FOLDER_WITH_SUBFOLDERS Then
            ' Reads IncludeSubdirectories into the checkbox for the action's direction, mirroring
            ' SaveTaskValues.
            Me.IncludeLocalSubdirectoriesCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "IncludeSubdirectories"))
        ElseIf currentTaskAction = Enums.TaskActionEnum.DOWNLOAD_FOLDER_WITH_SUBFOLDERS Then
            Me.IncludeRemoteSubdirectoriesCheckbox.Checked = Convert.ToBoolean(SharedMethods.GetProperty(Me.mTaskHost, "IncludeSubdirectories"))
        End If

        ' For a rename, NewFileName fills the textbox. The FileFilter step below then overwrites
        ' it when FileFilter is not empty, but SaveTaskValues writes both keys from the same
        ' textbox, so they hold the same text.
        If currentTaskAction = Enums.TaskActionEnum.RENAME_FILE Then
            Me.FileFilterTextbox.Text = SharedMethods.GetProperty(Me.mTaskHost, "NewFileName").ToString
        End If
        If SharedMethods.GetProperty(Me.mTaskHost, "FileFilter") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "FileFilter").ToString.Length > 0 Then
            Me.FileFilterTextbox.Text = SharedMethods.GetProperty(Me.mTaskHost, "FileFilter").ToString
        End If

        If SharedMethods.GetProperty(Me.mTaskHost, "LocalFileFilter") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "LocalFileFilter").ToString.Length > 0 Then
            Me.LocalFileFilterTextbox.Text = SharedMethods.GetProperty(Me.mTaskHost, "LocalFileFilter").ToString
        End If

        ' Comes after the action is set, so the result list already holds variables of the right
        ' type when the stored name is selected.
        If SharedMethods.GetProperty(Me.mTaskHost, "ResultVariable") IsNot Nothing AndAlso SharedMethods.GetProperty(Me.mTaskHost, "ResultVariable").ToString.Length > 0 Then
            Me.FileExistsVariableCombobox.SelectedItem = SharedMethods.GetProperty(Me.mTaskHost, "ResultVariable")
        End If
    End Sub
    'this makes sure we create a new local variable
    Private Sub LocalVariableNameComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalVariableNameComboBox.SelectedIndexChanged
        Try
            ' Returns early while the list is empty or being refilled.
            If Me.LocalVariableNameComboBox.SelectedItem Is Nothing Then Exit Sub

            If Me.LocalVariableNameComboBox.SelectedItem.ToString = CreateNewVariable Then
                ' Refreshes the variable service from the provider before each prompt.
                Me.mDtsVariableService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

                ' Opens the variable creation dialog. The result is Nothing when the user cancels.
                Dim newVariable As Variable = Me.mDtsVariableService.PromptAndCreateVariable(Me.parentWindow, Me.dtsContainer)

                If newVariable IsNot Nothing Then
                    ' Reloads the local list and selects the new variable. The remote list is
                    ' reloaded too, keeping its current selection, so the new string variable also
                    ' appears there.
                    Me.LoadStringVariablesIntoComboBox(Me.LocalVariableNameComboBox, newVariable.Name, Me.mTaskHost.Variables)
                    Me.LoadStringVariablesIntoComboBox(Me.RemoteDirectoryVariableComboBox, Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString, Me.mTaskHost.Variables)
                Else
                    ' On cancel, returns to the "select" entry so the create entry does not stay
                    ' selected.
                    Me.LocalVariableNameComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this makes sure we create a new remote variable
    Private Sub RemoteDirectoryVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoteDirectoryVariableComboBox.SelectedIndexChanged
        Try
            If (Me.RemoteDirectoryVariableComboBox.SelectedItem Is Nothing) Then Exit Sub

            ' Mirrors the local handler: the create entry prompts for a variable and then
            ' refreshes both string lists.
            If Me.RemoteDirectoryVariableComboBox.SelectedItem.ToString = CreateNewVariable Then
                Me.mDtsVariableService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)

                Dim newVariable As Variable = Me.mDtsVariableService.PromptAndCreateVariable(Me.parentWindow, Me.dtsContainer)

                If newVariable IsNot Nothing Then
                    ' Selects the new variable in the remote list and reloads the local list with
                    ' its current selection, so both lists show the same variables.
                    Me.LoadStringVariablesIntoComboBox(Me.RemoteDirectoryVariableComboBox, newVariable.Name, Me.mTaskHost.Variables)
                    Me.LoadStringVariablesIntoComboBox(Me.LocalVariableNameComboBox, Me.LocalVariableNameComboBox.SelectedItem.ToString, Me.mTaskHost.Variables)
                Else
                    ' On cancel, returns to the "select" entry.
                    Me.RemoteDirectoryVariableComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this makes sure we create a new local connection manager
    Private Sub LocalConnectionManagerComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocalConnectionManagerComboBox.SelectedIndexChanged
        Try
            If Me.LocalConnectionManagerComboBox.SelectedItem Is Nothing Then Exit Sub

            Dim connectionManagerType As String = String.Empty
            ' The two local create sentinels map to the "FILE" and "FLATFILE" creation names
            ' passed to CreateConnection.
            If Me.LocalConnectionManagerComboBox.SelectedItem.ToString = CreateLocalFileConnectionManager Then
                connectionManagerType = "FILE"
            ElseIf Me.LocalConnectionManagerComboBox.SelectedItem.ToString = CreateLocalFlatfileConnectionManager Then
                connectionManagerType = "FLATFILE"
            End If

            ' Stays empty when a real manager or the "select" entry was picked, so nothing is
            ' created.
            If connectionManagerType.Length > 0 Then
                Dim ci As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

                If ci IsNot Nothing Then
                    Dim cm As Collections.ArrayList = ci.CreateConnection(connectionManagerType)

                    If cm.Count > 0 Then
                        Dim newCM As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = TryCast(cm(0), Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
                        If newCM IsNot Nothing Then
                            ' Rebuilds the file connection list and selects the new manager by
                            ' name; the early Exit skips the reset below.
                            Me.LoadFileConnectionManagers(Me.LocalConnectionManagerComboBox, Me.mConnections, newCM.Name, True)
                            Exit Sub
                        End If
                    End If
                    ' When the user cancels or nothing usable is created, the list returns to
                    ' index 0.
                    LocalConnectionManagerComboBox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this loads the SFTP connection managers
    Protected Sub LoadSFTPConnectionManagers(ByVal selectedConnectionManager As String)
        ' Clears the list and adds the two sentinels back, so real managers always start at index
        ' 2.
        Me.RemoteConnectionManagerComboBox.Properties.Items.Clear()
        Me.RemoteConnectionManagerComboBox.Properties.Items.Add(SelectConnectionManager)
        Me.RemoteConnectionManagerComboBox.Properties.Items.Add(CREATE_SFTP_CONNECTION_MANAGER)

        ' Stays 0, the "select" entry, when no listed manager matches.
        Dim selectedIndex As Integer = 0
        For Each c As ConnectionManager In Me.mConnections
            ' Keeps only managers whose CreationName contains "SFTPConnection", the same name used
            ' when creating one.
            If c.CreationName IsNot Nothing AndAlso c.CreationName.Contains("SFTPConnection") Then
                Dim currentIndex As Integer = Me.RemoteConnectionManagerComboBox.Properties.Items.Add(c.Name)

                ' Matches either the ID, as saved by SaveTaskValues, or the name, as passed after
                ' a new manager is created.
                If selectedConnectionManager = c.ID Or selectedConnectionManager = c.Name Then
                    selectedIndex = currentIndex
                End If
                ' Calls AddConnectionToPackage for every SFTP manager placed in the list.
                Me.mConnectionService.AddConnectionToPackage(c)
            End If
        Next
        ' The chosen index is either 0 or a real manager at 2 or above, never the create entry at
        ' 1, so the change event this fires does not open the creation dialog.
        Me.RemoteConnectionManagerComboBox.SelectedIndex = selectedIndex
    End Sub
    'this makes sure that when I check that the local path is stored in the variable I show the local variable combo box
    Private Sub LocalPathVariableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LocalPathVariableCheckBox.CheckedChanged
        ' Swaps the label and shows the variable combo box in variable mode; ValidateForm checks
        ' the variable or the connection manager using the same checkbox.
        If Me.LocalPathVariableCheckBox.Checked = True Then
            Me.LocalConnectionLabel.Text = ("Select local variable:")
            Me.LocalVariableNameComboBox.Visible = True
        Else
            Me.LocalConnectionLabel.Text = ("Local connection manager:")
            Me.LocalVariableNameComboBox.Visible = False
        End If
    End Sub
    'this opens up my expressions window
    Private Sub ExpressionsButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpressionsButton.Click
        ' Opens the base form's expressions editor for this task host.
        Me.ShowExpressionsWindow(Me.mTaskHost)
    End Sub
    'this handles what happens when I click the open FTP browser button
    Private Sub OpenFTPBrowserButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFTPBrowserButton.Click
        Try
            ' Browsing needs a real SFTP manager; the "select" entry or a missing selection only
            ' shows a prompt.
            If Me.RemoteConnectionManagerComboBox.SelectedItem IsNot Nothing AndAlso Me.RemoteConnectionManagerComboBox.SelectedItem.ToString <> SelectConnectionManager Then
                ' AcquireConnection returns the manager's connection object, which is cast to
                ' SFTPConnection below.
                Dim cm As Object = Me.mConnections(Me.RemoteConnectionManagerComboBox.SelectedItem).AcquireConnection(Nothing)

                If cm Is Nothing Then
                    MessageHandler.ShowMessage("Could not get the SFTP connection manager", "Error", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                    Exit Sub
                End If

                ' DirectCast throws when the object is of another type; the Catch below shows that
                ' error as a message.
                Dim sftpConnectionManager As ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnection = DirectCast(cm, SFTPConnectionManager.SFTPConnection)

                ' For RsyncSSH connections, an empty path is replaced by "/" so the browser has a
                ' starting directory. The replacement stays in the textbox even if the browser is
                ' cancelled.
                If Me.RemoteDirectoryTextbox.Text.Trim.Length = 0 AndAlso sftpConnectionManager.ConnectionType = SFTP.ConnectionType.RsyncSSH Then
                    Me.RemoteDirectoryTextbox.Text = "/"
                End If

                ' Starts the browser at the path from the textbox and limits it by mBrowserType
                ' for the current action.
                Dim browserWindow As New FTPBrowser(sftpConnectionManager, Me.RemoteDirectoryTextbox.Text.Trim, mBrowserType)

                If browserWindow.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    ' Only an OK result replaces the textbox with the chosen path.
                    Me.RemoteDirectoryTextbox.Text = browserWindow.SelectedPath
                End If
            Else
                MessageHandler.ShowMessage("Select a SFTP connection manager.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub
    'this handles what happens when I elect a variable from the File Exists combo box
    Private Sub FileExistsVariableCombobox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExistsVariableCombobox.SelectedIndexChanged
        Try
            ' Returns early while the list is empty or being refilled by
            ' LoadVariablesIntoVariableBox.
            If FileExistsVariableCombobox.SelectedItem Is Nothing Then Exit Sub

            If FileExistsVariableCombobox.SelectedItem.ToString = CreateNewVariable Then
                Me.mDtsVariableService = TryCast(Me.mServiceProvider.GetService(GetType(IDtsVariableService)), IDtsVariableService)


                ' The default is a Boolean named "DoesFileExist". While a file-list action is
                ' selected, mCurrentTypeCode is Object, so the defaults become an Object named
                ' "FilesList".
                Dim createType As Type = GetType(Boolean)
                Dim defaultName As String = "DoesFileExist"
                If mCurrentTypeCode = TypeCode.Object Then
                    createType = GetType(Object)
                    defaultName = "FilesList"
                End If

                ' Creates the variable in the "User" namespace and offers the type and name chosen
                ' above.
                Dim newVariable As Variable = Me.mDtsVariableService.PromptAndCreateVariable(Me.parentWindow, Me.dtsContainer, defaultName, "User", createType)

                If newVariable IsNot Nothing Then

                    ' The dialog lets the user change the type. For example, choosing String
                    ' during the exists check shows a message naming Boolean and resets the
                    ' selection to index 0.
                    If newVariable.DataType <> Type.GetTypeCode(createType) Then
                        MessageHandler.ShowMessage("The data type selected for the variable is invalid. The type of " & Type.GetTypeCode(createType).ToString & " needs to be used.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
                        FileExistsVariableCombobox.SelectedIndex = 0
                        Exit Sub
                    End If

                    ' Selects the new variable as "Namespace::Name", for example
                    ' "User::DoesFileExist", which is the text format the list's items use.
                    LoadVariablesIntoComboBox(FileExistsVariableCombobox, String.Format("{0}::{1}", newVariable.Namespace, newVariable.Name), Me.mTaskHost.Variables, mCurrentTypeCode)
                Else
                    FileExistsVariableCombobox.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Error occurred", MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing)
        End Try
    End Sub

#End Region
#Region "Public Sub New()"
    ''' <summary>
    ''' Applies the skin inside a Try with an empty Catch, so a skin failure never stops the dialog
    ''' from opening.
    ''' </summary>
    Public Sub New(ByVal taskHost As TaskHost, ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService, ByVal variableService As Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService)


        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        InitializeComponent()
        ' InitializeComponent has already created the controls. The fields must be assigned before
        ' InitializeControls because it reads mTaskHost.Variables and mConnections.
        Try
            ' IsFreeTask is a base form flag; this form sets it to False in both constructors.
            Me.IsFreeTask = False
            Me.mTaskHost = taskHost
            Me.mConnections = connections
            Me.mServiceProvider = serviceProvider
            Me.mConnectionService = connectionService
            Me.mDtsVariableService = variableService

            ' An error here is shown as a message, and the form still opens with whatever lists
            ' were filled before the error.
            Me.InitializeControls()

        Catch ex As Exception
            MessageHandler.ShowMessage(ex.Message, "Information", MessageBoxButtons.OK, MessageBoxIcon.Information, Me)
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same skin and builds the controls but stores no task host or services, so
    ''' InitializeControls is not called and the lists stay empty.
    ''' </summary>
    Public Sub New()

        Try
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        Me.IsFreeTask = False
        InitializeComponent()
    End Sub

    Private Sub LocalPathIsVariableComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#End Region


   
End Class
End Namespace
