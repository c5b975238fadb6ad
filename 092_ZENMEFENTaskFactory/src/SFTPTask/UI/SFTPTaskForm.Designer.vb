Namespace SFTPTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SFTPTaskForm
    Inherits BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim ResourceManager1 As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SFTPTaskForm))
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.TaskActionComboBox = New DevExpress.XtraEditors.LookUpEdit
        Me.StopPackageOnFailureCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController
        Me.LocalGroupControl = New DevExpress.XtraEditors.GroupControl
        Me.LocalFileFilterLabel = New DevExpress.XtraEditors.LabelControl
        Me.LocalFileFilterTextbox = New DevExpress.XtraEditors.TextEdit
        Me.IncludeLocalSubdirectoriesCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.IncludeLocalSubdirectoriesLabel = New DevExpress.XtraEditors.LabelControl
        Me.LocalPathVariableCheckBox = New DevExpress.XtraEditors.CheckEdit
        Me.LocalVariableNameComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.OverwriteLocalCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.OverwriteLabel = New DevExpress.XtraEditors.LabelControl
        Me.LocalConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LocalConnectionLabel = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl
        Me.RenameFileLeaveBlankLabel = New DevExpress.XtraEditors.LabelControl
        Me.IncludeRemoteSubdirectoriesCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.IncludeRemoteSubDirectoriesLabel = New DevExpress.XtraEditors.LabelControl
        Me.SelectVariableLabel = New DevExpress.XtraEditors.LabelControl
        Me.FilterLabel = New DevExpress.XtraEditors.LabelControl
        Me.RemotePathStoredInVariableCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LeaveBlankLabel = New DevExpress.XtraEditors.LabelControl
        Me.RemoteDirectoryVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.RemoteDirectoryTextbox = New DevExpress.XtraEditors.TextEdit
        Me.RemoteDirectoryLabel = New DevExpress.XtraEditors.LabelControl
        Me.OverwriteRemoteFileCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.OverwriteRemoteLabel = New DevExpress.XtraEditors.LabelControl
        Me.RemoteConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.OpenFTPBrowserButton = New DevExpress.XtraEditors.SimpleButton
        Me.FileExistsVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.FileFilterTextbox = New DevExpress.XtraEditors.TextEdit
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TaskActionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StopPackageOnFailureCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LocalGroupControl.SuspendLayout()
        CType(Me.LocalFileFilterTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncludeLocalSubdirectoriesCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalPathVariableCheckBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalVariableNameComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OverwriteLocalCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LocalConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.IncludeRemoteSubdirectoriesCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RemotePathStoredInVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RemoteDirectoryVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RemoteDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OverwriteRemoteFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RemoteConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileExistsVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileFilterTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(486, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 491)
        Me.HelpPanel.Size = New System.Drawing.Size(486, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(-1774, 5)
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.TaskActionComboBox)
        Me.GroupControl1.Controls.Add(Me.StopPackageOnFailureCheckbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 65)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(462, 75)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Task Settings"
        '
        'TaskActionComboBox
        '
        Me.TaskActionComboBox.Location = New System.Drawing.Point(172, 23)
        Me.TaskActionComboBox.Name = "TaskActionComboBox"
        Me.TaskActionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TaskActionComboBox.Properties.NullText = "<Select Task Action>"
        Me.TaskActionComboBox.Size = New System.Drawing.Size(285, 20)
        Me.TaskActionComboBox.TabIndex = 1
        Me.TaskActionComboBox.Tag = "Select what action this task will perform."
        '
        'StopPackageOnFailureCheckbox
        '
        Me.StopPackageOnFailureCheckbox.Location = New System.Drawing.Point(170, 46)
        Me.StopPackageOnFailureCheckbox.Name = "StopPackageOnFailureCheckbox"
        Me.StopPackageOnFailureCheckbox.Properties.Caption = ""
        Me.StopPackageOnFailureCheckbox.Size = New System.Drawing.Size(75, 18)
        ToolTipItem1.Text = "Select this option if you want to stop the execution of the package if this task " & _
            "fails"
        SuperToolTip1.Items.Add(ToolTipItem1)
        Me.StopPackageOnFailureCheckbox.SuperTip = SuperToolTip1
        Me.StopPackageOnFailureCheckbox.TabIndex = 3
        Me.StopPackageOnFailureCheckbox.Tag = "Select this option if you want to stop the execution of the package if this task" & _
            " fails"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(6, 52)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(118, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Tag = "Select this option if you want to stop the execution of the package if this task " & _
            "fails"
        Me.LabelControl2.Text = "Stop package on failure?"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(6, 26)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(106, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Tag = "Select what action this task will perform."
        Me.LabelControl1.Text = "What will this task do?"
        '
        'LocalGroupControl
        '
        Me.LocalGroupControl.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LocalGroupControl.AppearanceCaption.Options.UseFont = True
        Me.LocalGroupControl.Controls.Add(Me.LocalFileFilterLabel)
        Me.LocalGroupControl.Controls.Add(Me.LocalFileFilterTextbox)
        Me.LocalGroupControl.Controls.Add(Me.IncludeLocalSubdirectoriesCheckbox)
        Me.LocalGroupControl.Controls.Add(Me.IncludeLocalSubdirectoriesLabel)
        Me.LocalGroupControl.Controls.Add(Me.LocalPathVariableCheckBox)
        Me.LocalGroupControl.Controls.Add(Me.LocalVariableNameComboBox)
        Me.LocalGroupControl.Controls.Add(Me.OverwriteLocalCheckbox)
        Me.LocalGroupControl.Controls.Add(Me.OverwriteLabel)
        Me.LocalGroupControl.Controls.Add(Me.LocalConnectionManagerComboBox)
        Me.LocalGroupControl.Controls.Add(Me.LocalConnectionLabel)
        Me.LocalGroupControl.Controls.Add(Me.LabelControl3)
        Me.LocalGroupControl.Location = New System.Drawing.Point(12, 146)
        Me.LocalGroupControl.Name = "LocalGroupControl"
        Me.LocalGroupControl.Size = New System.Drawing.Size(462, 121)
        Me.LocalGroupControl.TabIndex = 1
        Me.LocalGroupControl.Text = "Local Directory or File Settings"
        '
        'LocalFileFilterLabel
        '
        Me.LocalFileFilterLabel.Enabled = False
        Me.LocalFileFilterLabel.Location = New System.Drawing.Point(4, 75)
        Me.LocalFileFilterLabel.Name = "LocalFileFilterLabel"
        Me.LocalFileFilterLabel.Size = New System.Drawing.Size(47, 13)
        Me.LocalFileFilterLabel.TabIndex = 19
        Me.LocalFileFilterLabel.Text = "File Filter:"
        '
        'LocalFileFilterTextbox
        '
        Me.LocalFileFilterTextbox.Enabled = False
        Me.LocalFileFilterTextbox.Location = New System.Drawing.Point(172, 72)
        Me.LocalFileFilterTextbox.Name = "LocalFileFilterTextbox"
        Me.LocalFileFilterTextbox.Size = New System.Drawing.Size(285, 20)
        ToolTipTitleItem1.Text = "File Filter"
        ToolTipItem2.LeftIndent = 6
        SuperToolTip2.Items.Add(ToolTipTitleItem1)
        SuperToolTip2.Items.Add(ToolTipItem2)
        Me.LocalFileFilterTextbox.SuperTip = SuperToolTip2
        Me.LocalFileFilterTextbox.TabIndex = 20
        Me.LocalFileFilterTextbox.Tag = ResourceManager1.GetString("LocalFileFilterTextbox.Tag")
        '
        'IncludeLocalSubdirectoriesCheckbox
        '
        Me.IncludeLocalSubdirectoriesCheckbox.Enabled = False
        Me.IncludeLocalSubdirectoriesCheckbox.Location = New System.Drawing.Point(170, 98)
        Me.IncludeLocalSubdirectoriesCheckbox.Name = "IncludeLocalSubdirectoriesCheckbox"
        Me.IncludeLocalSubdirectoriesCheckbox.Properties.Caption = ""
        Me.IncludeLocalSubdirectoriesCheckbox.Size = New System.Drawing.Size(23, 18)
        ToolTipItem3.Text = "Check this option if you want the subdirectories of the local directory to be inc" & _
            "luded in the upload"
        SuperToolTip3.Items.Add(ToolTipItem3)
        Me.IncludeLocalSubdirectoriesCheckbox.SuperTip = SuperToolTip3
        Me.IncludeLocalSubdirectoriesCheckbox.TabIndex = 18
        '
        'IncludeLocalSubdirectoriesLabel
        '
        Me.IncludeLocalSubdirectoriesLabel.Enabled = False
        Me.IncludeLocalSubdirectoriesLabel.Location = New System.Drawing.Point(5, 101)
        Me.IncludeLocalSubdirectoriesLabel.Name = "IncludeLocalSubdirectoriesLabel"
        Me.IncludeLocalSubdirectoriesLabel.Size = New System.Drawing.Size(111, 13)
        Me.IncludeLocalSubdirectoriesLabel.TabIndex = 17
        Me.IncludeLocalSubdirectoriesLabel.Text = "Include Subdirectories?"
        '
        'LocalPathVariableCheckBox
        '
        Me.LocalPathVariableCheckBox.Location = New System.Drawing.Point(170, 24)
        Me.LocalPathVariableCheckBox.Name = "LocalPathVariableCheckBox"
        Me.LocalPathVariableCheckBox.Properties.Caption = ""
        Me.LocalPathVariableCheckBox.Size = New System.Drawing.Size(75, 18)
        Me.LocalPathVariableCheckBox.TabIndex = 1
        Me.LocalPathVariableCheckBox.Tag = "Select this option if the path to the local file or directory is stored in a vari" & _
            "able."
        Me.LocalPathVariableCheckBox.ToolTip = "Select this option if the path to the local file or directory is stored in a vari" & _
            "able."
        Me.LocalPathVariableCheckBox.ToolTipController = Me.ToolTipController1
        '
        'LocalVariableNameComboBox
        '
        Me.LocalVariableNameComboBox.Location = New System.Drawing.Point(172, 49)
        Me.LocalVariableNameComboBox.Name = "LocalVariableNameComboBox"
        Me.LocalVariableNameComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LocalVariableNameComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.LocalVariableNameComboBox.Size = New System.Drawing.Size(285, 20)
        Me.LocalVariableNameComboBox.TabIndex = 3
        Me.LocalVariableNameComboBox.Visible = False
        '
        'OverwriteLocalCheckbox
        '
        Me.OverwriteLocalCheckbox.Location = New System.Drawing.Point(325, 98)
        Me.OverwriteLocalCheckbox.Name = "OverwriteLocalCheckbox"
        Me.OverwriteLocalCheckbox.Properties.Caption = ""
        Me.OverwriteLocalCheckbox.Size = New System.Drawing.Size(75, 18)
        ToolTipItem4.Text = "Select this option if you want this task to overwrite the local files if they exi" & _
            "st."
        SuperToolTip4.Items.Add(ToolTipItem4)
        Me.OverwriteLocalCheckbox.SuperTip = SuperToolTip4
        Me.OverwriteLocalCheckbox.TabIndex = 5
        Me.OverwriteLocalCheckbox.Tag = "Select this option if you want this task to overwrite the local files if they exi" & _
            "st."
        '
        'OverwriteLabel
        '
        Me.OverwriteLabel.Location = New System.Drawing.Point(199, 100)
        Me.OverwriteLabel.Name = "OverwriteLabel"
        Me.OverwriteLabel.Size = New System.Drawing.Size(107, 13)
        Me.OverwriteLabel.TabIndex = 4
        Me.OverwriteLabel.Tag = "Select this option if you want this task to overwrite the local files if they exi" & _
            "st."
        Me.OverwriteLabel.Text = "Overwrite local file(s)?"
        '
        'LocalConnectionManagerComboBox
        '
        Me.LocalConnectionManagerComboBox.Location = New System.Drawing.Point(172, 49)
        Me.LocalConnectionManagerComboBox.Name = "LocalConnectionManagerComboBox"
        Me.LocalConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.LocalConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.LocalConnectionManagerComboBox.Size = New System.Drawing.Size(285, 20)
        Me.LocalConnectionManagerComboBox.TabIndex = 3
        '
        'LocalConnectionLabel
        '
        Me.LocalConnectionLabel.Location = New System.Drawing.Point(6, 52)
        Me.LocalConnectionLabel.Name = "LocalConnectionLabel"
        Me.LocalConnectionLabel.Size = New System.Drawing.Size(128, 13)
        Me.LocalConnectionLabel.TabIndex = 2
        Me.LocalConnectionLabel.Tag = "Select the connection manager / variable that points to the local directory or fi" & _
            "le that will be used in this task."
        Me.LocalConnectionLabel.Text = "Local connection manager:"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(6, 26)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(149, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Tag = "Select this option if the path to the local file or directory is stored in a vari" & _
            "able."
        Me.LabelControl3.Text = "Local path stored in a variable?"
        '
        'GroupControl3
        '
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.Controls.Add(Me.RenameFileLeaveBlankLabel)
        Me.GroupControl3.Controls.Add(Me.IncludeRemoteSubdirectoriesCheckbox)
        Me.GroupControl3.Controls.Add(Me.IncludeRemoteSubDirectoriesLabel)
        Me.GroupControl3.Controls.Add(Me.SelectVariableLabel)
        Me.GroupControl3.Controls.Add(Me.FilterLabel)
        Me.GroupControl3.Controls.Add(Me.RemotePathStoredInVariableCheckbox)
        Me.GroupControl3.Controls.Add(Me.LeaveBlankLabel)
        Me.GroupControl3.Controls.Add(Me.RemoteDirectoryVariableComboBox)
        Me.GroupControl3.Controls.Add(Me.RemoteDirectoryTextbox)
        Me.GroupControl3.Controls.Add(Me.RemoteDirectoryLabel)
        Me.GroupControl3.Controls.Add(Me.OverwriteRemoteFileCheckbox)
        Me.GroupControl3.Controls.Add(Me.OverwriteRemoteLabel)
        Me.GroupControl3.Controls.Add(Me.RemoteConnectionManagerComboBox)
        Me.GroupControl3.Controls.Add(Me.LabelControl6)
        Me.GroupControl3.Controls.Add(Me.LabelControl7)
        Me.GroupControl3.Controls.Add(Me.OpenFTPBrowserButton)
        Me.GroupControl3.Controls.Add(Me.FileExistsVariableCombobox)
        Me.GroupControl3.Controls.Add(Me.FileFilterTextbox)
        Me.GroupControl3.Location = New System.Drawing.Point(12, 273)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(462, 181)
        Me.GroupControl3.TabIndex = 2
        Me.GroupControl3.Text = "Remote Connection and Directory or File settings"
        '
        'RenameFileLeaveBlankLabel
        '
        Me.RenameFileLeaveBlankLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RenameFileLeaveBlankLabel.Appearance.ForeColor = System.Drawing.Color.Red
        Me.RenameFileLeaveBlankLabel.Appearance.Options.UseFont = True
        Me.RenameFileLeaveBlankLabel.Appearance.Options.UseForeColor = True
        Me.RenameFileLeaveBlankLabel.Location = New System.Drawing.Point(20, 121)
        Me.RenameFileLeaveBlankLabel.Name = "RenameFileLeaveBlankLabel"
        Me.RenameFileLeaveBlankLabel.Size = New System.Drawing.Size(140, 11)
        Me.RenameFileLeaveBlankLabel.TabIndex = 17
        Me.RenameFileLeaveBlankLabel.Text = "Leave blank to use local file name"
        Me.RenameFileLeaveBlankLabel.Visible = False
        '
        'IncludeRemoteSubdirectoriesCheckbox
        '
        Me.IncludeRemoteSubdirectoriesCheckbox.Enabled = False
        Me.IncludeRemoteSubdirectoriesCheckbox.Location = New System.Drawing.Point(172, 156)
        Me.IncludeRemoteSubdirectoriesCheckbox.Name = "IncludeRemoteSubdirectoriesCheckbox"
        Me.IncludeRemoteSubdirectoriesCheckbox.Properties.Caption = ""
        Me.IncludeRemoteSubdirectoriesCheckbox.Size = New System.Drawing.Size(21, 18)
        ToolTipItem5.Text = "Check this option if you want the subdirectories of the remote directory chosen t" & _
            "o be included in the download"
        SuperToolTip5.Items.Add(ToolTipItem5)
        Me.IncludeRemoteSubdirectoriesCheckbox.SuperTip = SuperToolTip5
        Me.IncludeRemoteSubdirectoriesCheckbox.TabIndex = 16
        '
        'IncludeRemoteSubDirectoriesLabel
        '
        Me.IncludeRemoteSubDirectoriesLabel.Enabled = False
        Me.IncludeRemoteSubDirectoriesLabel.Location = New System.Drawing.Point(5, 159)
        Me.IncludeRemoteSubDirectoriesLabel.Name = "IncludeRemoteSubDirectoriesLabel"
        Me.IncludeRemoteSubDirectoriesLabel.Size = New System.Drawing.Size(111, 13)
        Me.IncludeRemoteSubDirectoriesLabel.TabIndex = 15
        Me.IncludeRemoteSubDirectoriesLabel.Text = "Include Subdirectories?"
        '
        'SelectVariableLabel
        '
        Me.SelectVariableLabel.Enabled = False
        Me.SelectVariableLabel.Location = New System.Drawing.Point(5, 133)
        Me.SelectVariableLabel.Name = "SelectVariableLabel"
        Me.SelectVariableLabel.Size = New System.Drawing.Size(74, 13)
        Me.SelectVariableLabel.TabIndex = 14
        Me.SelectVariableLabel.Text = "Select Variable:"
        '
        'FilterLabel
        '
        Me.FilterLabel.Enabled = False
        Me.FilterLabel.Location = New System.Drawing.Point(5, 107)
        Me.FilterLabel.Name = "FilterLabel"
        Me.FilterLabel.Size = New System.Drawing.Size(47, 13)
        Me.FilterLabel.TabIndex = 11
        Me.FilterLabel.Text = "File Filter:"
        '
        'RemotePathStoredInVariableCheckbox
        '
        Me.RemotePathStoredInVariableCheckbox.Location = New System.Drawing.Point(172, 51)
        Me.RemotePathStoredInVariableCheckbox.Name = "RemotePathStoredInVariableCheckbox"
        Me.RemotePathStoredInVariableCheckbox.Properties.Caption = ""
        Me.RemotePathStoredInVariableCheckbox.Size = New System.Drawing.Size(75, 18)
        ToolTipItem6.Text = "Select this option if the path to the local file or directory is stored in a vari" & _
            "able."
        SuperToolTip6.Items.Add(ToolTipItem6)
        Me.RemotePathStoredInVariableCheckbox.SuperTip = SuperToolTip6
        Me.RemotePathStoredInVariableCheckbox.TabIndex = 3
        Me.RemotePathStoredInVariableCheckbox.Tag = "Select this option if the path to the local file or directory is stored in a vari" & _
            "able."
        '
        'LeaveBlankLabel
        '
        Me.LeaveBlankLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeaveBlankLabel.Appearance.ForeColor = System.Drawing.Color.Red
        Me.LeaveBlankLabel.Appearance.Options.UseFont = True
        Me.LeaveBlankLabel.Appearance.Options.UseForeColor = True
        Me.LeaveBlankLabel.Location = New System.Drawing.Point(20, 95)
        Me.LeaveBlankLabel.Name = "LeaveBlankLabel"
        Me.LeaveBlankLabel.Size = New System.Drawing.Size(148, 11)
        Me.LeaveBlankLabel.TabIndex = 9
        Me.LeaveBlankLabel.Text = "Leave blank to use default directory"
        Me.LeaveBlankLabel.Visible = False
        '
        'RemoteDirectoryVariableComboBox
        '
        Me.RemoteDirectoryVariableComboBox.Location = New System.Drawing.Point(174, 78)
        Me.RemoteDirectoryVariableComboBox.Name = "RemoteDirectoryVariableComboBox"
        Me.RemoteDirectoryVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RemoteDirectoryVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.RemoteDirectoryVariableComboBox.Size = New System.Drawing.Size(283, 20)
        Me.RemoteDirectoryVariableComboBox.TabIndex = 5
        Me.RemoteDirectoryVariableComboBox.Visible = False
        '
        'RemoteDirectoryTextbox
        '
        Me.RemoteDirectoryTextbox.Location = New System.Drawing.Point(174, 78)
        Me.RemoteDirectoryTextbox.Name = "RemoteDirectoryTextbox"
        Me.RemoteDirectoryTextbox.Size = New System.Drawing.Size(253, 20)
        Me.RemoteDirectoryTextbox.TabIndex = 7
        '
        'RemoteDirectoryLabel
        '
        Me.RemoteDirectoryLabel.Location = New System.Drawing.Point(6, 81)
        Me.RemoteDirectoryLabel.Name = "RemoteDirectoryLabel"
        Me.RemoteDirectoryLabel.Size = New System.Drawing.Size(87, 13)
        Me.RemoteDirectoryLabel.TabIndex = 4
        Me.RemoteDirectoryLabel.Text = "Remote directory:"
        '
        'OverwriteRemoteFileCheckbox
        '
        Me.OverwriteRemoteFileCheckbox.Enabled = False
        Me.OverwriteRemoteFileCheckbox.Location = New System.Drawing.Point(325, 157)
        Me.OverwriteRemoteFileCheckbox.Name = "OverwriteRemoteFileCheckbox"
        Me.OverwriteRemoteFileCheckbox.Properties.Caption = ""
        Me.OverwriteRemoteFileCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.OverwriteRemoteFileCheckbox.TabIndex = 7
        '
        'OverwriteRemoteLabel
        '
        Me.OverwriteRemoteLabel.Enabled = False
        Me.OverwriteRemoteLabel.Location = New System.Drawing.Point(199, 158)
        Me.OverwriteRemoteLabel.Name = "OverwriteRemoteLabel"
        Me.OverwriteRemoteLabel.Size = New System.Drawing.Size(120, 13)
        Me.OverwriteRemoteLabel.TabIndex = 6
        Me.OverwriteRemoteLabel.Text = "Overwrite remote file(s)?"
        '
        'RemoteConnectionManagerComboBox
        '
        Me.RemoteConnectionManagerComboBox.Location = New System.Drawing.Point(174, 25)
        Me.RemoteConnectionManagerComboBox.Name = "RemoteConnectionManagerComboBox"
        Me.RemoteConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RemoteConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.RemoteConnectionManagerComboBox.Size = New System.Drawing.Size(283, 20)
        Me.RemoteConnectionManagerComboBox.TabIndex = 1
        Me.RemoteConnectionManagerComboBox.Tag = "Select the SFTP connection manager that will be used to interact with a remote SF" & _
            "TP server."
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(6, 54)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(162, 13)
        Me.LabelControl6.TabIndex = 2
        Me.LabelControl6.Tag = "Select this option if the path to the local file or directory is stored in a vari" & _
            "able."
        Me.LabelControl6.Text = "Remote path stored in a variable?"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(6, 28)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(130, 13)
        Me.LabelControl7.TabIndex = 0
        Me.LabelControl7.Tag = "Select the SFTP connection manager that will be used to interact with a remote SF" & _
            "TP server."
        Me.LabelControl7.Text = "SFTP Connection manager:"
        '
        'OpenFTPBrowserButton
        '
        Me.OpenFTPBrowserButton.Location = New System.Drawing.Point(433, 78)
        Me.OpenFTPBrowserButton.Name = "OpenFTPBrowserButton"
        Me.OpenFTPBrowserButton.Size = New System.Drawing.Size(24, 19)
        Me.OpenFTPBrowserButton.TabIndex = 10
        Me.OpenFTPBrowserButton.Text = "..."
        '
        'FileExistsVariableCombobox
        '
        Me.FileExistsVariableCombobox.Enabled = False
        Me.FileExistsVariableCombobox.Location = New System.Drawing.Point(174, 130)
        Me.FileExistsVariableCombobox.Name = "FileExistsVariableCombobox"
        Me.FileExistsVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FileExistsVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.FileExistsVariableCombobox.Size = New System.Drawing.Size(283, 20)
        Me.FileExistsVariableCombobox.TabIndex = 13
        Me.FileExistsVariableCombobox.Tag = "The File Exists Variable is the variable used to store the whether the file exis" & _
            "ts or not. A boolean Variable is the only valid variable type for this property."
        '
        'FileFilterTextbox
        '
        Me.FileFilterTextbox.Enabled = False
        Me.FileFilterTextbox.Location = New System.Drawing.Point(174, 104)
        Me.FileFilterTextbox.Name = "FileFilterTextbox"
        Me.FileFilterTextbox.Size = New System.Drawing.Size(283, 20)
        Me.FileFilterTextbox.TabIndex = 12
        Me.FileFilterTextbox.Tag = ResourceManager1.GetString("FileFilterTextbox.Tag")
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(318, 460)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 4
        Me.SaveButton.Text = "&OK"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(399, 460)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 5
        Me.btnCancelButton.Text = "&Cancel"
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 460)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 3
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'SFTPTaskForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(486, 565)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.GroupControl3)
        Me.Controls.Add(Me.LocalGroupControl)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(ResourceManager1.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(390, 290)
        Me.Name = "SFTPTaskForm"
        Me.Text = "TF - Secure FTP Task"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.LocalGroupControl, 0)
        Me.Controls.SetChildIndex(Me.GroupControl3, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.TaskActionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StopPackageOnFailureCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LocalGroupControl.ResumeLayout(False)
        Me.LocalGroupControl.PerformLayout()
        CType(Me.LocalFileFilterTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncludeLocalSubdirectoriesCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalPathVariableCheckBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalVariableNameComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OverwriteLocalCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LocalConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.IncludeRemoteSubdirectoriesCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RemotePathStoredInVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RemoteDirectoryVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RemoteDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OverwriteRemoteFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RemoteConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileExistsVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileFilterTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StopPackageOnFailureCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LocalConnectionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents OverwriteLocalCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents OverwriteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OverwriteRemoteFileCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents OverwriteRemoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RemoteConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalVariableNameComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RemoteDirectoryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RemoteDirectoryTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RemoteDirectoryVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TaskActionComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LeaveBlankLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalPathVariableCheckBox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents RemotePathStoredInVariableCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OpenFTPBrowserButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FilterLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FileFilterTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FileExistsVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SelectVariableLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IncludeLocalSubdirectoriesCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents IncludeLocalSubdirectoriesLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IncludeRemoteSubdirectoriesCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents IncludeRemoteSubDirectoriesLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalFileFilterLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LocalFileFilterTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    Friend WithEvents RenameFileLeaveBlankLabel As DevExpress.XtraEditors.LabelControl
End Class
End Namespace
