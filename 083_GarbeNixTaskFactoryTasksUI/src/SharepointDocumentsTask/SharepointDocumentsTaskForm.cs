/*
 * Edits the settings of a SharePoint document upload/download task stored on an SSIS TaskHost. On
 * load, LoadTaskProperties copies the host's properties into the controls, and SaveButton_Click
 * validates them with ValidateForm and writes them back. The selected connection is the shared key
 * for everything else. Changing it clears the documents-list items. Clicking the list combo loads
 * the lists lazily through GetConnectionFromSharepoint and LoadLists. The remote-path browser
 * needs both a connection and a list chosen first. The task-mode value decides the labels, the
 * kind of local-path dialog, the validation rules and the remote browser mode.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using Microsoft.SqlServer.Dts.Runtime;
using Microsoft.SqlServer.Dts.Runtime.Design;
using GarbeNix.TaskFactory.ConnectionManagers.Sharepoint;
using GarbeNix.TaskFactory.Tasks.UI.TFClasses;
using GarbeNix.TaskFactory.Tasks.SharepointDocumentsTask;

namespace GarbeNix.TaskFactory.Tasks.UI.SharepointDocumentsTask
{
    using SharepointDocumentsTask = GarbeNix.TaskFactory.Tasks.SharepointDocumentsTask;

    public partial class SharepointDocumentsTaskForm : BaseForm
    {

        /// <summary>
        /// The form edits this host directly: its Properties are read by key in LoadTaskProperties
        /// and written by the same keys in SaveButton_Click.
        /// </summary>
        private readonly TaskHost _taskHost;
        /// <summary>
        /// Indexed by the connection combo's value to resolve the chosen connection manager, both
        /// when acquiring it for browsing and when saving its ID.
        /// </summary>
        private readonly Connections _connections;
        /// <summary>
        /// Used only to obtain IDtsConnectionService when the user picks the create-new entry.
        /// </summary>
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Sentinel combo item; every place that reads the connection combo treats this exact text
        /// like no selection.
        /// </summary>
        private const string CreateNewSpConnection = "<Create New Sharepoint Connection...>";

        /// <summary>
        /// The skin setup has its own empty catch, so a skin failure cannot prevent the fields from
        /// being assigned and InitializeComponent from running.
        /// </summary>
        public SharepointDocumentsTaskForm(TaskHost taskHost, Connections connections, IServiceProvider serviceProvider, IDtsConnectionService connectionService, IDtsVariableService variableService)
        {
            try
            {
                DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black";
                DevExpress.Skins.SkinManager.EnableFormSkins();
                DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged();
            }
            catch 
            {
            }
            try
            {
                _taskHost = taskHost;
                _connections = connections;
                _serviceProvider = serviceProvider;
                InitializeComponent();
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Error", this, false);
            }
        }

        /// <summary>
        /// Returns a fixed help key; values assigned to the setter are discarded.
        /// </summary>
        protected override string HelpLinkURL
        {
            get
            {
                return "taskfactory-help-sharepointdocs";
            }
            set
            {
            }
        }
        /// <summary>
        /// Always reports false; the setter ignores assignments.
        /// </summary>
        protected override bool IsProTask
        {
            get { return false; }
            set { }
        }

        /// <summary>
        /// Replaces the combo items with every list name returned by the connection, remembering
        /// the index of the one equal to defaultSelection. For example, lists ["Shared Documents",
        /// "Archive"] with default "Archive" select index 1. If an exception is thrown, the message
        /// is shown and the items added up to that point remain.
        /// </summary>
        private void LoadLists(SharePointConnection connection, string defaultSelection = "")
        {
            try
            {
                ListsComboBox.Properties.Items.Clear();
                var lists = connection.GetLists();
                var selectedIndex = -1;
                foreach (var item in lists)
                {
                    var index = ListsComboBox.Properties.Items.Add(item);
                    if (item == defaultSelection)
                    {
                        selectedIndex = index;
                    }
                }
                // selectedIndex stays -1 when no name matched, and the combo's selection is then
                // left as Items.Clear left it.
                if (selectedIndex > -1)
                {
                    ListsComboBox.SelectedIndex = selectedIndex;
                }

            }
            catch (Exception ex)
            {
                MessageBox.Show("Could not load lists: " + ex.Message);
            }
        }
        /// <summary>
        /// Any exception here is swallowed without a message, so a failure part-way leaves the
        /// remaining controls unfilled.
        /// </summary>
        private void SharepointDocumentsTaskForm_Load(object sender, EventArgs e)
        {
            try
            {
                IsFreeTask = false;
                TaskNameLabel.Text = "Sharepoint Documents Task";
                TaskDescriptionLabel.Text =
                    "Configure the properties below to upload / download documents to sharepoint";
                IconPictureBox.Image = (System.Drawing.Image)Properties.Resources.ResourceManager.GetObject("SharePointDocuments");
                // The task-mode lookup is filled before LoadTaskProperties assigns its EditValue.
                LoadLookupEditWithEnum(TaskModeLookupEdit, typeof(SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum), "Select Task Mode", null);
                LoadTaskProperties();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Empty or missing path strings leave the textboxes at their designer text.
        /// CheckInOutSetting and TaskAction are unboxed directly, so a value of another type
        /// throws, and the Load handler's catch stops the remaining steps.
        /// </summary>
        private void LoadTaskProperties()
        {
            var localPath = _taskHost.Properties["LocalPath"].GetValue(_taskHost) as string;
            if (!string.IsNullOrEmpty(localPath))
            {
                LocalFileTextbox.Text = localPath;
            }
            var remotePath = _taskHost.Properties["RemotePath"].GetValue(_taskHost) as string;
            if (!string.IsNullOrEmpty(remotePath))
            {
                FileToDownloadTextbox.Text = remotePath;
            }
            var connectionId = _taskHost.Properties["ConnectionManagerId"].GetValue(_taskHost) as string;
            CheckinCheckbox.Checked = (bool) _taskHost.Properties["CheckInOutSetting"].GetValue(_taskHost);
            // A missing connection ID is normalised to an empty string before being passed as the
            // connection to preselect.
            LoadConnectionManagers("SharePointDocumentsTF", ConnectionComboBox, _connections, string.IsNullOrEmpty(connectionId) ? string.Empty : connectionId, CreateNewSpConnection, false);

            var taskAction = (SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum)
                _taskHost.Properties["TaskAction"].GetValue(_taskHost);
            TaskModeLookupEdit.EditValue = taskAction;

            var listName = _taskHost.Properties["DocumentsList"].GetValue(_taskHost) as string;
            if (string.IsNullOrEmpty(listName))
            {
                return;
            }
            // Only the saved list name is added, not the full set of lists. Because the count is
            // then 1, the Count > 1 check in ListsComboBox_Click still loads the real lists on the
            // first click.
            ListsComboBox.Properties.Items.Add(listName);
            ListsComboBox.SelectedIndex = 0;
        }

        /// <summary>
        /// Relabels the path fields and the check-in/out caption to match the mode.
        /// Download_Directory gives "Check out files" and Upload_Directory gives "Check in files".
        /// Any other enum value leaves the labels unchanged.
        /// </summary>
        private void TaskModeLookupEdit_EditValueChanged(object sender, EventArgs e)
        {
            var taskMode = (SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum)TaskModeLookupEdit.EditValue;
            switch (taskMode)
            {
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Download_File:
                    LocalFileLabel.Text = "Local File Path:";
                    RemoteFileLabel.Text = "SP Document Path:";
                    CheckinCheckbox.Text = "Check out file";
                    break;
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Upload_File:
                    LocalFileLabel.Text = "Local File Path:";
                    RemoteFileLabel.Text = "Documents Subfolder:";
                    CheckinCheckbox.Text = "Check in file";
                    break;
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Download_Directory:
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Upload_Directory:
                    LocalFileLabel.Text = "Local Directory:";
                    RemoteFileLabel.Text = "Documents Subfolder:";
                    CheckinCheckbox.Text = string.Format("Check {0} files", taskMode == SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Upload_Directory ? "in" : "out");
                    break;
            }
        }

        /// <summary>
        /// Returns null when nothing or only the sentinel is chosen. Otherwise it acquires the
        /// connection named by the selected item; the result is null if the acquired object is not
        /// a SharePointConnection.
        /// </summary>
        private SharePointConnection GetConnectionFromSharepoint()
        {
            if (ConnectionComboBox.EditValue == null || ConnectionComboBox.EditValue.ToString() == CreateNewSpConnection)
            {
                return null;
            }
            return _connections[ConnectionComboBox.SelectedItem.ToString()].AcquireConnection(null) as SharePointConnection;
        }

        /// <summary>
        /// Nothing is written while ValidateForm reports any message. The properties are then set
        /// one at a time, so an exception after some SetValue calls leaves those already applied.
        /// Setting DialogResult to OK closes the modal dialog.
        /// </summary>
        private void SaveButton_Click(object sender, EventArgs e)
        {
            try
            {
                var valError = ValidateForm();
                if (!string.IsNullOrEmpty(valError))
                {
                    MessageHandler.ShowMessage(valError, "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return;
                }
                // The connection is looked up by the combo's EditValue, and its ID is what gets
                // stored, not its name.
                var connid = _connections[ConnectionComboBox.EditValue].ID;
                _taskHost.Properties["ConnectionManagerId"].SetValue(_taskHost, connid);
                _taskHost.Properties["LocalPath"].SetValue(_taskHost, LocalFileTextbox.Text);
                _taskHost.Properties["RemotePath"].SetValue(_taskHost, FileToDownloadTextbox.Text);
                _taskHost.Properties["CheckInOutSetting"].SetValue(_taskHost, CheckinCheckbox.Checked);
                var taskMode = (SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum)TaskModeLookupEdit.EditValue;
                _taskHost.Properties["TaskAction"].SetValue(_taskHost, taskMode);
                // ValidateForm has already rejected a null SelectedItem, so ToString is called on
                // a selected list.
                _taskHost.Properties["DocumentsList"].SetValue(_taskHost, ListsComboBox.SelectedItem.ToString());
                DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(string.Format("Could not save properties. Error was '{0}'", ex.Message), "Information",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Collects every failed rule into one newline-separated string; an empty result means
        /// valid. For example, with no connection and no list the result has two lines. Upload_File
        /// requires only the local file, so its remote subfolder may be blank.
        /// </summary>
        private string ValidateForm()
        {
            var sb = string.Empty;
            if (ConnectionComboBox.EditValue == null || ConnectionComboBox.EditValue.ToString() == CreateNewSpConnection)
            {
                sb = "You must choose a connection. \n";

            }
            if (ListsComboBox.SelectedItem == null)
            {
                sb += "You must choose a documents list.\n";
            }
            switch ((SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum)TaskModeLookupEdit.EditValue)
            {
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Download_File:
                    if (LocalFileTextbox.Text.Trim().Length == 0)
                    {
                        sb += "You must choose a local file path. \n";
                    }
                    if (FileToDownloadTextbox.Text.Trim().Length == 0)
                    {
                        sb += "You must enter the URL of the file to download. \n";
                    }
                    break;
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Upload_File:
                    if (LocalFileTextbox.Text.Trim().Length == 0)
                    {
                        sb += "You must choose a file to upload. \n";
                    }
                    break;
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Upload_Directory:
                case SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Download_Directory:
                    if (LocalFileTextbox.Text.Trim().Length == 0)
                    {
                        sb += "You must choose a local directory.\n";
                    }
                    else if (
                        !System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(LocalFileTextbox.Text))
                        )
                    {
                        sb += string.Format("The directory '{0}' is invalid. Verify this is a valid directory and that you have permission to it.\n", LocalFileTextbox.Text);
                    }
                    break;
            }
            return sb;
        }

        /// <summary>
        /// The file modes open a file dialog seeded with the current text. The directory modes open
        /// a folder browser that starts at the Personal folder regardless of the current text.
        /// </summary>
        private void LocalFileTextbox_ButtonPressed(object sender, ButtonPressedEventArgs e)
        {
            try
            {
                var taskMode = (SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum)TaskModeLookupEdit.EditValue;
                if (taskMode == SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Upload_File || taskMode == SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Download_File)
                {
                    openFileDialog1.FileName = LocalFileTextbox.Text;
                    openFileDialog1.Filter = "All Files (*.*)|*.*";
                    if (openFileDialog1.ShowDialog() == DialogResult.OK)
                    {
                        LocalFileTextbox.Text = openFileDialog1.FileName;
                    }
                }
                else
                {
                    folderBrowserDialog1.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
                    if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
                    {
                        LocalFileTextbox.Text = folderBrowserDialog1.SelectedPath;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        private void ExpressionsButton_Click(object sender, EventArgs e)
        {
            ShowExpressionsWindow(_taskHost);
        }

        /// <summary>
        /// Picking the sentinel asks the SSIS connection service to create a SharePointDocumentsTF
        /// connection. If one is created, the combo is reloaded with that ID preselected and the
        /// method returns before the list items are cleared. If none is created, the combo goes
        /// back to index 0.
        /// </summary>
        private void ConnectionComboBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                if (ConnectionComboBox.SelectedItem.ToString() == CreateNewSpConnection)
                {
                    var connectionService = _serviceProvider.GetService(typeof(IDtsConnectionService)) as IDtsConnectionService;
                    if (connectionService != null)
                    {
                        var connections = connectionService.CreateConnection("SharePointDocumentsTF");
                        if (connections.Count > 0)
                        {
                            var connection = connections[0] as ConnectionManager;
                            if (connection != null)
                            {
                                LoadConnectionManagers("SharePointDocumentsTF", ConnectionComboBox, _connections, connection.ID, CreateNewSpConnection, false);
                                return;
                            }
                        }
                        ConnectionComboBox.SelectedIndex = 0;
                    }
                }
                // The lists belong to the previous connection, so they are cleared; the next click
                // on the list combo then reloads them for the new connection.
                ListsComboBox.Properties.Items.Clear();
            }
            catch (Exception ex)
            {
                MessageHandler.ShowErrorMessage(ex.Message, "Could not change or create connection manager.", this, false);
            }
        }

        /// <summary>
        /// Loads the lists only on demand, because fetching them needs a live connection.
        /// HideLoading in the finally block runs on every path, including the early return and the
        /// no-connection message.
        /// </summary>
        private void ListsComboBox_Click(object sender, EventArgs e)
        {
            try
            {
                var spconn = GetConnectionFromSharepoint();
                if (spconn != null)
                {
                    // More than one item means the full set was already fetched; a single item is
                    // only the saved name from LoadTaskProperties and still triggers a reload.
                    if (ListsComboBox.Properties.Items.Count > 1)
                    {
                        return;
                    }
                    ShowLoading("", "Loading Lists...");
                    // No default is passed, so the previously saved list name is not reselected by
                    // name after the reload.
                    LoadLists(spconn);
                    ListsComboBox.ShowPopup();
                }
                else
                {
                    MessageHandler.ShowMessage("You must choose a connection.", "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(ex.Message, "Information",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            finally
            {
                BaseForm.HideLoading();
            }
        }

        /// <summary>
        /// The remote browser needs a connection and a selected list, checked in that order so that
        /// each message names the first missing step.
        /// </summary>
        private void FileToDownloadTextbox_ButtonPressed(object sender, ButtonPressedEventArgs e)
        {
            try
            {
                if (ConnectionComboBox.EditValue == null || ConnectionComboBox.EditValue.ToString() == CreateNewSpConnection)
                {
                    MessageHandler.ShowMessage("You must choose a connection first.", "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return;
                }
                if (!ListsComboBox.Enabled || ListsComboBox.SelectedItem == null)
                {
                    MessageHandler.ShowMessage("You must choose a Documents list first.", "Information",
                        MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    return;
                }
                // Can still be null if the chosen connection manager does not yield a
                // SharePointConnection; in that case the method returns silently.
                var conn = GetConnectionFromSharepoint();
                if (conn == null)
                {
                    return;
                }
                var taskMode = (SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum)TaskModeLookupEdit.EditValue;
                // Only Download_File lets the user pick a file. Every other mode browses folders
                // only, since the remote field then names a documents subfolder.
                var mode = SharepointDocumentBrowser.BrowserTypeEnum.Folders_Only;
                if (taskMode == SharepointDocumentsTask.SharepointDocumentsTask.SharepointDocumentsTaskActionEnum.Download_File)
                {
                    mode = SharepointDocumentBrowser.BrowserTypeEnum.Files_And_Folders;
                }
                var listName = ListsComboBox.SelectedItem.ToString();

                var browser = new SharepointDocumentBrowser(conn, mode, listName);
                if (browser.ShowDialog() == DialogResult.OK)
                {
                    FileToDownloadTextbox.Text = browser.SelectedPath;
                }
            }
            catch (Exception ex)
            {
                MessageHandler.ShowMessage(String.Format("Could not load browser window. Error was {0}", ex.Message), "Information",
                    MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
    }
}
