Namespace CompressionTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CompressionTaskForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CompressionTaskForm))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.CompressionTypeComboBox = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.CompressionLevelComboBox = New DevExpress.XtraEditors.LookUpEdit
        Me.CompressionLevelLabel = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.PasswordText = New DevExpress.XtraEditors.TextEdit
        Me.SourceGroupBox = New DevExpress.XtraEditors.GroupControl
        Me.IncludeSubDirectoriesCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.IncludeSubdirectoriesLabel = New DevExpress.XtraEditors.LabelControl
        Me.SourceVariablesComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.SourceConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.SourceLabel = New DevExpress.XtraEditors.LabelControl
        Me.SourceVariableCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.DestinationGroupControl = New DevExpress.XtraEditors.GroupControl
        Me.OverwriteDestinationFileCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.DestinationVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DestinationConnectionManagerComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DestinationLabel = New DevExpress.XtraEditors.LabelControl
        Me.DestinationVariableCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl
        Me.CreateSelfExtractingCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.SelfExtractingZipLabel = New DevExpress.XtraEditors.LabelControl
        Me.ZipSettingsGroupBox = New DevExpress.XtraEditors.GroupControl
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.CharacterEncodingComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.TemporaryDirectoryTextbox = New DevExpress.XtraEditors.TextEdit
        Me.TestCompressionButton = New DevExpress.XtraEditors.SimpleButton
        Me.TestDecompressionButton = New DevExpress.XtraEditors.SimpleButton
        Me.SimpleButton1 = New DevExpress.XtraEditors.SimpleButton
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.ZipActionComboBox = New DevExpress.XtraEditors.LookUpEdit
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.CompressionTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CompressionLevelComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SourceGroupBox.SuspendLayout()
        CType(Me.IncludeSubDirectoriesCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceVariablesComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourceVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DestinationGroupControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DestinationGroupControl.SuspendLayout()
        CType(Me.OverwriteDestinationFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DestinationVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DestinationConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DestinationVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CreateSelfExtractingCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ZipSettingsGroupBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ZipSettingsGroupBox.SuspendLayout()
        CType(Me.CharacterEncodingComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TemporaryDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.ZipActionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(476, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 391)
        Me.HelpPanel.Size = New System.Drawing.Size(476, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(86, 5)
        '
        'GroupControl1
        '
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.CompressionTypeComboBox)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(440, 52)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "Compression Settings"
        '
        'CompressionTypeComboBox
        '
        Me.CompressionTypeComboBox.Location = New System.Drawing.Point(167, 23)
        Me.CompressionTypeComboBox.Name = "CompressionTypeComboBox"
        Me.CompressionTypeComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CompressionTypeComboBox.Properties.NullText = ""
        Me.CompressionTypeComboBox.Size = New System.Drawing.Size(268, 20)
        Me.CompressionTypeComboBox.TabIndex = 3
        Me.CompressionTypeComboBox.Tag = "Choose the compression algorithm that will be used to compress the files / direct" & _
            "ories"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(6, 26)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(92, 13)
        Me.LabelControl2.TabIndex = 2
        Me.LabelControl2.Tag = "Choose the compression algorithm that will be used to compress the files / direct" & _
            "ories"
        Me.LabelControl2.Text = "Compression Type:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(5, 150)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Tag = "Choose what action this task will perform."
        Me.LabelControl1.Text = "Task Action:"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(313, 362)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 5
        Me.SaveButton.Text = "&OK"
        '
        'CompressionLevelComboBox
        '
        Me.CompressionLevelComboBox.Location = New System.Drawing.Point(167, 23)
        Me.CompressionLevelComboBox.Name = "CompressionLevelComboBox"
        Me.CompressionLevelComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CompressionLevelComboBox.Properties.NullText = ""
        Me.CompressionLevelComboBox.Size = New System.Drawing.Size(268, 20)
        Me.CompressionLevelComboBox.TabIndex = 3
        Me.CompressionLevelComboBox.Tag = "Choose the level of compression that will be used to compress the files / direct" & _
            "ories"
        '
        'CompressionLevelLabel
        '
        Me.CompressionLevelLabel.Location = New System.Drawing.Point(5, 26)
        Me.CompressionLevelLabel.Name = "CompressionLevelLabel"
        Me.CompressionLevelLabel.Size = New System.Drawing.Size(93, 13)
        Me.CompressionLevelLabel.TabIndex = 2
        Me.CompressionLevelLabel.Tag = "Choose the level of compression that will be used to compress the files / direct" & _
            "ories"
        Me.CompressionLevelLabel.Text = "Compression Level:"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(5, 52)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(50, 13)
        Me.LabelControl3.TabIndex = 4
        Me.LabelControl3.Tag = "Enter the password that will be used to compress / decompress the zip file"
        Me.LabelControl3.Text = "Password:"
        '
        'PasswordText
        '
        Me.PasswordText.Location = New System.Drawing.Point(167, 49)
        Me.PasswordText.Name = "PasswordText"
        Me.PasswordText.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordText.Size = New System.Drawing.Size(268, 20)
        Me.PasswordText.TabIndex = 5
        Me.PasswordText.Tag = "Enter the password that will be used to compress / decompress the zip file"
        '
        'SourceGroupBox
        '
        Me.SourceGroupBox.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.SourceGroupBox.AppearanceCaption.Options.UseFont = True
        Me.SourceGroupBox.Controls.Add(Me.IncludeSubDirectoriesCheckbox)
        Me.SourceGroupBox.Controls.Add(Me.IncludeSubdirectoriesLabel)
        Me.SourceGroupBox.Controls.Add(Me.SourceVariablesComboBox)
        Me.SourceGroupBox.Controls.Add(Me.SourceConnectionManagerComboBox)
        Me.SourceGroupBox.Controls.Add(Me.SourceLabel)
        Me.SourceGroupBox.Controls.Add(Me.SourceVariableCheckbox)
        Me.SourceGroupBox.Controls.Add(Me.LabelControl4)
        Me.SourceGroupBox.Location = New System.Drawing.Point(3, 59)
        Me.SourceGroupBox.Name = "SourceGroupBox"
        Me.SourceGroupBox.Size = New System.Drawing.Size(440, 96)
        Me.SourceGroupBox.TabIndex = 2
        Me.SourceGroupBox.Text = "Source Files or Directory"
        '
        'IncludeSubDirectoriesCheckbox
        '
        Me.IncludeSubDirectoriesCheckbox.Location = New System.Drawing.Point(166, 71)
        Me.IncludeSubDirectoriesCheckbox.Name = "IncludeSubDirectoriesCheckbox"
        Me.IncludeSubDirectoriesCheckbox.Properties.Caption = ""
        Me.IncludeSubDirectoriesCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.IncludeSubDirectoriesCheckbox.TabIndex = 6
        '
        'IncludeSubdirectoriesLabel
        '
        Me.IncludeSubdirectoriesLabel.Location = New System.Drawing.Point(6, 74)
        Me.IncludeSubdirectoriesLabel.Name = "IncludeSubdirectoriesLabel"
        Me.IncludeSubdirectoriesLabel.Size = New System.Drawing.Size(113, 13)
        Me.IncludeSubdirectoriesLabel.TabIndex = 5
        Me.IncludeSubdirectoriesLabel.Text = "Include sub directories?"
        '
        'SourceVariablesComboBox
        '
        Me.SourceVariablesComboBox.Location = New System.Drawing.Point(169, 45)
        Me.SourceVariablesComboBox.Name = "SourceVariablesComboBox"
        Me.SourceVariablesComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SourceVariablesComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SourceVariablesComboBox.Size = New System.Drawing.Size(266, 20)
        Me.SourceVariablesComboBox.TabIndex = 4
        Me.SourceVariablesComboBox.Visible = False
        '
        'SourceConnectionManagerComboBox
        '
        Me.SourceConnectionManagerComboBox.Location = New System.Drawing.Point(168, 45)
        Me.SourceConnectionManagerComboBox.Name = "SourceConnectionManagerComboBox"
        Me.SourceConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SourceConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SourceConnectionManagerComboBox.Size = New System.Drawing.Size(267, 20)
        Me.SourceConnectionManagerComboBox.TabIndex = 3
        '
        'SourceLabel
        '
        Me.SourceLabel.Location = New System.Drawing.Point(6, 48)
        Me.SourceLabel.Name = "SourceLabel"
        Me.SourceLabel.Size = New System.Drawing.Size(137, 13)
        Me.SourceLabel.TabIndex = 2
        Me.SourceLabel.Text = "Source connection manager:"
        '
        'SourceVariableCheckbox
        '
        Me.SourceVariableCheckbox.Location = New System.Drawing.Point(166, 21)
        Me.SourceVariableCheckbox.Name = "SourceVariableCheckbox"
        Me.SourceVariableCheckbox.Properties.Caption = ""
        Me.SourceVariableCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.SourceVariableCheckbox.TabIndex = 1
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(6, 23)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(133, 13)
        Me.LabelControl4.TabIndex = 0
        Me.LabelControl4.Text = "Source stored in a variable?"
        '
        'DestinationGroupControl
        '
        Me.DestinationGroupControl.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.DestinationGroupControl.AppearanceCaption.Options.UseFont = True
        Me.DestinationGroupControl.Controls.Add(Me.OverwriteDestinationFileCheckbox)
        Me.DestinationGroupControl.Controls.Add(Me.LabelControl5)
        Me.DestinationGroupControl.Controls.Add(Me.DestinationVariableComboBox)
        Me.DestinationGroupControl.Controls.Add(Me.DestinationConnectionManagerComboBox)
        Me.DestinationGroupControl.Controls.Add(Me.DestinationLabel)
        Me.DestinationGroupControl.Controls.Add(Me.DestinationVariableCheckbox)
        Me.DestinationGroupControl.Controls.Add(Me.LabelControl10)
        Me.DestinationGroupControl.Location = New System.Drawing.Point(4, 161)
        Me.DestinationGroupControl.Name = "DestinationGroupControl"
        Me.DestinationGroupControl.Size = New System.Drawing.Size(440, 96)
        Me.DestinationGroupControl.TabIndex = 3
        Me.DestinationGroupControl.Text = "Destination File or Directory"
        '
        'OverwriteDestinationFileCheckbox
        '
        Me.OverwriteDestinationFileCheckbox.Location = New System.Drawing.Point(165, 71)
        Me.OverwriteDestinationFileCheckbox.Name = "OverwriteDestinationFileCheckbox"
        Me.OverwriteDestinationFileCheckbox.Properties.Caption = ""
        Me.OverwriteDestinationFileCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.OverwriteDestinationFileCheckbox.TabIndex = 6
        Me.OverwriteDestinationFileCheckbox.Tag = "If the destination file already exists do you want the task to overwrite the file" & _
            "?"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(5, 73)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(126, 13)
        Me.LabelControl5.TabIndex = 5
        Me.LabelControl5.Tag = "If the destination file already exists do you want the task to overwrite the file" & _
            "?"
        Me.LabelControl5.Text = "Overwrite destination file?"
        '
        'DestinationVariableComboBox
        '
        Me.DestinationVariableComboBox.Location = New System.Drawing.Point(167, 45)
        Me.DestinationVariableComboBox.Name = "DestinationVariableComboBox"
        Me.DestinationVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DestinationVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DestinationVariableComboBox.Size = New System.Drawing.Size(268, 20)
        Me.DestinationVariableComboBox.TabIndex = 4
        '
        'DestinationConnectionManagerComboBox
        '
        Me.DestinationConnectionManagerComboBox.Location = New System.Drawing.Point(167, 45)
        Me.DestinationConnectionManagerComboBox.Name = "DestinationConnectionManagerComboBox"
        Me.DestinationConnectionManagerComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DestinationConnectionManagerComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DestinationConnectionManagerComboBox.Size = New System.Drawing.Size(268, 20)
        Me.DestinationConnectionManagerComboBox.TabIndex = 3
        '
        'DestinationLabel
        '
        Me.DestinationLabel.Location = New System.Drawing.Point(5, 48)
        Me.DestinationLabel.Name = "DestinationLabel"
        Me.DestinationLabel.Size = New System.Drawing.Size(158, 13)
        Me.DestinationLabel.TabIndex = 2
        Me.DestinationLabel.Text = "Destination connection manager:"
        '
        'DestinationVariableCheckbox
        '
        Me.DestinationVariableCheckbox.Location = New System.Drawing.Point(165, 20)
        Me.DestinationVariableCheckbox.Name = "DestinationVariableCheckbox"
        Me.DestinationVariableCheckbox.Properties.Caption = ""
        Me.DestinationVariableCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.DestinationVariableCheckbox.TabIndex = 1
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(5, 23)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(154, 13)
        Me.LabelControl10.TabIndex = 0
        Me.LabelControl10.Text = "Destination stored in a variable?"
        '
        'CreateSelfExtractingCheckbox
        '
        Me.CreateSelfExtractingCheckbox.Location = New System.Drawing.Point(165, 75)
        Me.CreateSelfExtractingCheckbox.Name = "CreateSelfExtractingCheckbox"
        Me.CreateSelfExtractingCheckbox.Properties.Caption = ""
        Me.CreateSelfExtractingCheckbox.Size = New System.Drawing.Size(145, 18)
        Me.CreateSelfExtractingCheckbox.TabIndex = 7
        Me.CreateSelfExtractingCheckbox.Tag = "Selecting this option will create a self-extracting exe instead of a zip file."
        '
        'SelfExtractingZipLabel
        '
        Me.SelfExtractingZipLabel.Location = New System.Drawing.Point(5, 77)
        Me.SelfExtractingZipLabel.Name = "SelfExtractingZipLabel"
        Me.SelfExtractingZipLabel.Size = New System.Drawing.Size(133, 13)
        Me.SelfExtractingZipLabel.TabIndex = 6
        Me.SelfExtractingZipLabel.Tag = "Selecting this option will create a self-extracting exe instead of a zip file."
        Me.SelfExtractingZipLabel.Text = "Create Self-Extracting EXE?"
        '
        'ZipSettingsGroupBox
        '
        Me.ZipSettingsGroupBox.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ZipSettingsGroupBox.AppearanceCaption.Options.UseFont = True
        Me.ZipSettingsGroupBox.Controls.Add(Me.LabelControl8)
        Me.ZipSettingsGroupBox.Controls.Add(Me.CharacterEncodingComboBox)
        Me.ZipSettingsGroupBox.Controls.Add(Me.LabelControl7)
        Me.ZipSettingsGroupBox.Controls.Add(Me.TemporaryDirectoryTextbox)
        Me.ZipSettingsGroupBox.Controls.Add(Me.CompressionLevelLabel)
        Me.ZipSettingsGroupBox.Controls.Add(Me.CompressionLevelComboBox)
        Me.ZipSettingsGroupBox.Controls.Add(Me.CreateSelfExtractingCheckbox)
        Me.ZipSettingsGroupBox.Controls.Add(Me.LabelControl3)
        Me.ZipSettingsGroupBox.Controls.Add(Me.SelfExtractingZipLabel)
        Me.ZipSettingsGroupBox.Controls.Add(Me.PasswordText)
        Me.ZipSettingsGroupBox.Enabled = False
        Me.ZipSettingsGroupBox.Location = New System.Drawing.Point(4, 61)
        Me.ZipSettingsGroupBox.Name = "ZipSettingsGroupBox"
        Me.ZipSettingsGroupBox.Size = New System.Drawing.Size(440, 150)
        Me.ZipSettingsGroupBox.TabIndex = 1
        Me.ZipSettingsGroupBox.Text = "Zip Settings (Available only for Zip Type)"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(5, 128)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(98, 13)
        Me.LabelControl8.TabIndex = 11
        Me.LabelControl8.Tag = "Character encoding for the archive"
        Me.LabelControl8.Text = "Character Encoding:"
        '
        'CharacterEncodingComboBox
        '
        Me.CharacterEncodingComboBox.Location = New System.Drawing.Point(167, 125)
        Me.CharacterEncodingComboBox.Name = "CharacterEncodingComboBox"
        Me.CharacterEncodingComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CharacterEncodingComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CharacterEncodingComboBox.Size = New System.Drawing.Size(268, 20)
        Me.CharacterEncodingComboBox.TabIndex = 10
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(5, 102)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(103, 13)
        Me.LabelControl7.TabIndex = 8
        Me.LabelControl7.Tag = "Enter the directory where the temporary files will be created during compression." & _
            " Leave blank for the default of ""%USERPROFILE%\Documents"
        Me.LabelControl7.Text = "Temporary Directory:"
        '
        'TemporaryDirectoryTextbox
        '
        Me.TemporaryDirectoryTextbox.Location = New System.Drawing.Point(167, 99)
        Me.TemporaryDirectoryTextbox.Name = "TemporaryDirectoryTextbox"
        Me.TemporaryDirectoryTextbox.Size = New System.Drawing.Size(268, 20)
        Me.TemporaryDirectoryTextbox.TabIndex = 9
        Me.TemporaryDirectoryTextbox.Tag = "Enter the directory where the temporary files will be created during compression." & _
            " Leave blank for the default of ""%USERPROFILE%\Documents"
        '
        'TestCompressionButton
        '
        Me.TestCompressionButton.Location = New System.Drawing.Point(12, 448)
        Me.TestCompressionButton.Name = "TestCompressionButton"
        Me.TestCompressionButton.Size = New System.Drawing.Size(75, 23)
        Me.TestCompressionButton.TabIndex = 11
        Me.TestCompressionButton.Text = "Compress"
        Me.TestCompressionButton.Visible = False
        '
        'TestDecompressionButton
        '
        Me.TestDecompressionButton.Location = New System.Drawing.Point(93, 448)
        Me.TestDecompressionButton.Name = "TestDecompressionButton"
        Me.TestDecompressionButton.Size = New System.Drawing.Size(75, 23)
        Me.TestDecompressionButton.TabIndex = 12
        Me.TestDecompressionButton.Text = "Decompress"
        Me.TestDecompressionButton.Visible = False
        '
        'SimpleButton1
        '
        Me.SimpleButton1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SimpleButton1.Location = New System.Drawing.Point(394, 362)
        Me.SimpleButton1.Name = "SimpleButton1"
        Me.SimpleButton1.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton1.TabIndex = 6
        Me.SimpleButton1.Text = "&Cancel"
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 362)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 4
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 65)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(455, 291)
        Me.XtraTabControl1.TabIndex = 19
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.GroupControl2)
        Me.XtraTabPage1.Controls.Add(Me.SourceGroupBox)
        Me.XtraTabPage1.Controls.Add(Me.DestinationGroupControl)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(448, 263)
        Me.XtraTabPage1.Text = "General"
        '
        'GroupControl2
        '
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Controls.Add(Me.ZipActionComboBox)
        Me.GroupControl2.Location = New System.Drawing.Point(3, 3)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(440, 50)
        Me.GroupControl2.TabIndex = 4
        Me.GroupControl2.Text = "Task Action"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(5, 25)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl6.TabIndex = 6
        Me.LabelControl6.Tag = "Choose what action this task will perform."
        Me.LabelControl6.Text = "Task Action:"
        '
        'ZipActionComboBox
        '
        Me.ZipActionComboBox.Location = New System.Drawing.Point(167, 22)
        Me.ZipActionComboBox.Name = "ZipActionComboBox"
        Me.ZipActionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ZipActionComboBox.Properties.NullText = ""
        Me.ZipActionComboBox.Size = New System.Drawing.Size(268, 20)
        Me.ZipActionComboBox.TabIndex = 5
        Me.ZipActionComboBox.Tag = "Choose what action this task will perform."
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.GroupControl1)
        Me.XtraTabPage2.Controls.Add(Me.ZipSettingsGroupBox)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(448, 263)
        Me.XtraTabPage2.Text = "Advanced"
        '
        'CompressionTaskForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 465)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.TestDecompressionButton)
        Me.Controls.Add(Me.SimpleButton1)
        Me.Controls.Add(Me.TestCompressionButton)
        Me.Controls.Add(Me.SaveButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(398, 298)
        Me.Name = "CompressionTaskForm"
        Me.Text = "TF - Compression Task"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.TestCompressionButton, 0)
        Me.Controls.SetChildIndex(Me.SimpleButton1, 0)
        Me.Controls.SetChildIndex(Me.TestDecompressionButton, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.CompressionTypeComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CompressionLevelComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SourceGroupBox.ResumeLayout(False)
        Me.SourceGroupBox.PerformLayout()
        CType(Me.IncludeSubDirectoriesCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceVariablesComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourceVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DestinationGroupControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DestinationGroupControl.ResumeLayout(False)
        Me.DestinationGroupControl.PerformLayout()
        CType(Me.OverwriteDestinationFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DestinationVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DestinationConnectionManagerComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DestinationVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CreateSelfExtractingCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ZipSettingsGroupBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ZipSettingsGroupBox.ResumeLayout(False)
        Me.ZipSettingsGroupBox.PerformLayout()
        CType(Me.CharacterEncodingComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TemporaryDirectoryTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.ZipActionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CompressionLevelComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents CompressionLevelLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SourceGroupBox As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SourceConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SourceLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SourceVariableCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SourceVariablesComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents IncludeSubDirectoriesCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents IncludeSubdirectoriesLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DestinationGroupControl As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DestinationVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DestinationConnectionManagerComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DestinationLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DestinationVariableCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CreateSelfExtractingCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents SelfExtractingZipLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CompressionTypeComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ZipSettingsGroupBox As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TestCompressionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TestDecompressionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton1 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OverwriteDestinationFileCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ZipActionComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TemporaryDirectoryTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CharacterEncodingComboBox As DevExpress.XtraEditors.ComboBoxEdit

End Class
End Namespace
