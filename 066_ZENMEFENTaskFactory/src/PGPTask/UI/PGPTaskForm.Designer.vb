Namespace PGPTask.UI
Partial Class PGPTaskForm

    Inherits ZENMEFEN.TaskFactory.BaseForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem8 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem
        Dim ToolTipItem10 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PGPTaskForm))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.EncryptionKeyCheckedListbox = New DevExpress.XtraEditors.CheckedListBoxControl
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.ActionLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.EncryptionPanel = New DevExpress.XtraEditors.PanelControl
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.EncryptionRemoveSourceFileCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.EncryptionSourceFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.EncryptionSourceStoredInVariableCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.EncryptionSourceFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.EncryptionSourceFileSignedCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl
        Me.GenerateKeyButton = New DevExpress.XtraEditors.SimpleButton
        Me.EncryptionPublicKeyFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.EncryptionPublicKeyStoredInVariable = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.EncryptionPublicKeyFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl
        Me.EncryptionUseOldFormatCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.EncryptionDestinationFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.EncryptionDestinationStoredInVariable = New DevExpress.XtraEditors.CheckEdit
        Me.EncryptionDestinationFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.EncryptionOverwriteDestination = New DevExpress.XtraEditors.CheckEdit
        Me.EncryptionOutputAsAsciiCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.DefaultToolTipController1 = New DevExpress.Utils.DefaultToolTipController(Me.components)
        Me.DecryptionPanel = New DevExpress.XtraEditors.PanelControl
        Me.GroupControl14 = New DevExpress.XtraEditors.GroupControl
        Me.DecryptionVerifySignatureCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.DecryptionVerifySignatureFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.DecryptionVerifySignatureIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.DecryptionVerifySignatureCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl
        Me.DecryptionSourceFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.DecryptionSourceFileIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.DecryptionSourceFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl6 = New DevExpress.XtraEditors.GroupControl
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.DecryptionPrivateRingFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.DecryptionPrivateRingIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.DecryptionPrivateKeyFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DecryptionPasswordTextbox = New DevExpress.XtraEditors.TextEdit
        Me.GroupControl5 = New DevExpress.XtraEditors.GroupControl
        Me.DecryptionDestinationFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.DecryptionDestinationIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.DecryptionDestinationFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.DecryptionOverwriteDestinationFile = New DevExpress.XtraEditors.CheckEdit
        Me.CreateSignaturePanel = New DevExpress.XtraEditors.PanelControl
        Me.GroupControl9 = New DevExpress.XtraEditors.GroupControl
        Me.SignaturePrivateKeyLookupEdit = New DevExpress.XtraEditors.LookUpEdit
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.SignaturePrivateKeyFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.SignaturePrivateKeyRingIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.SignaturePrivateKeyFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.SignaturePrivateKeyPassword = New DevExpress.XtraEditors.TextEdit
        Me.GroupControl8 = New DevExpress.XtraEditors.GroupControl
        Me.SignatureDestinationIncludeFileData = New DevExpress.XtraEditors.CheckEdit
        Me.SignatureDestinationOutputAsAscii = New DevExpress.XtraEditors.CheckEdit
        Me.SignatureDestinationFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.SignatureDestinationFileIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.SignatureDestinationFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.SignatureDestinationOverwriteFile = New DevExpress.XtraEditors.CheckEdit
        Me.GroupControl7 = New DevExpress.XtraEditors.GroupControl
        Me.SignatureSourceFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.SignatureSourceFileIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.SignatureSourceFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.VerifySignaturePanel = New DevExpress.XtraEditors.PanelControl
        Me.GroupControl13 = New DevExpress.XtraEditors.GroupControl
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.VerifyResultsVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl11 = New DevExpress.XtraEditors.GroupControl
        Me.VerifySignatureFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.VerifySignatureFileIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.VerifySignatureFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl10 = New DevExpress.XtraEditors.GroupControl
        Me.VerifyPublicKeyRingFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.VerifyPublicKeyRingIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.VerifyPublicKeyRingFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.GroupControl12 = New DevExpress.XtraEditors.GroupControl
        Me.VerifySourceFileLabel = New DevExpress.XtraEditors.LabelControl
        Me.VerifySourceFileIsVariable = New DevExpress.XtraEditors.CheckEdit
        Me.VerifySourceFileCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl21 = New DevExpress.XtraEditors.LabelControl
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.CancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionKeyCheckedListbox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EncryptionPanel.SuspendLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.EncryptionRemoveSourceFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionSourceStoredInVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionSourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionSourceFileSignedCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.EncryptionPublicKeyStoredInVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionPublicKeyFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.EncryptionUseOldFormatCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionDestinationStoredInVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionDestinationFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionOverwriteDestination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EncryptionOutputAsAsciiCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DecryptionPanel.SuspendLayout()
        CType(Me.GroupControl14, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl14.SuspendLayout()
        CType(Me.DecryptionVerifySignatureCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionVerifySignatureIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionVerifySignatureCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.DecryptionSourceFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionSourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl6.SuspendLayout()
        CType(Me.DecryptionPrivateRingIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionPrivateKeyFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl5.SuspendLayout()
        CType(Me.DecryptionDestinationIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionDestinationFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DecryptionOverwriteDestinationFile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CreateSignaturePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CreateSignaturePanel.SuspendLayout()
        CType(Me.GroupControl9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl9.SuspendLayout()
        CType(Me.SignaturePrivateKeyLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignaturePrivateKeyRingIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignaturePrivateKeyFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignaturePrivateKeyPassword.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl8.SuspendLayout()
        CType(Me.SignatureDestinationIncludeFileData.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureDestinationOutputAsAscii.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureDestinationFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureDestinationFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureDestinationOverwriteFile.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl7.SuspendLayout()
        CType(Me.SignatureSourceFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SignatureSourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VerifySignaturePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.VerifySignaturePanel.SuspendLayout()
        CType(Me.GroupControl13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl13.SuspendLayout()
        CType(Me.VerifyResultsVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl11, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl11.SuspendLayout()
        CType(Me.VerifySignatureFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VerifySignatureFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl10.SuspendLayout()
        CType(Me.VerifyPublicKeyRingIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VerifyPublicKeyRingFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl12.SuspendLayout()
        CType(Me.VerifySourceFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VerifySourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'IconPictureBox
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.IconPictureBox, DevExpress.Utils.DefaultBoolean.[Default])
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'EncryptionKeyCheckedListbox
        '
        Me.EncryptionKeyCheckedListbox.Location = New System.Drawing.Point(11, 99)
        Me.EncryptionKeyCheckedListbox.Name = "EncryptionKeyCheckedListbox"
        Me.EncryptionKeyCheckedListbox.Size = New System.Drawing.Size(495, 58)
        ToolTipTitleItem7.Text = "Select public key(s)"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Key rings can contain more than one public key that you can use to encrypt a file" & _
            ". Select one or more public keys that will be used to encrypt the file."
        SuperToolTip7.Items.Add(ToolTipTitleItem7)
        SuperToolTip7.Items.Add(ToolTipItem7)
        Me.EncryptionKeyCheckedListbox.SuperTip = SuperToolTip7
        Me.EncryptionKeyCheckedListbox.TabIndex = 14
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(342, 230)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(0, 13)
        Me.LabelControl5.TabIndex = 15
        '
        'LabelControl7
        '
        Me.LabelControl7.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl7.Appearance.Options.UseFont = True
        Me.LabelControl7.Location = New System.Drawing.Point(12, 68)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(196, 13)
        Me.LabelControl7.TabIndex = 19
        Me.LabelControl7.Text = "What action will this task perform?"
        '
        'ActionLookupEdit
        '
        Me.ActionLookupEdit.Location = New System.Drawing.Point(214, 65)
        Me.ActionLookupEdit.Name = "ActionLookupEdit"
        Me.ActionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ActionLookupEdit.Properties.NullText = ""
        Me.ActionLookupEdit.Size = New System.Drawing.Size(307, 20)
        Me.ActionLookupEdit.TabIndex = 20
        '
        'EncryptionPanel
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.EncryptionPanel, DevExpress.Utils.DefaultBoolean.[Default])
        Me.EncryptionPanel.Controls.Add(Me.GroupControl1)
        Me.EncryptionPanel.Controls.Add(Me.GroupControl3)
        Me.EncryptionPanel.Controls.Add(Me.GroupControl2)
        Me.EncryptionPanel.Controls.Add(Me.LabelControl21)
        Me.EncryptionPanel.Location = New System.Drawing.Point(10, 96)
        Me.EncryptionPanel.Name = "EncryptionPanel"
        Me.EncryptionPanel.Size = New System.Drawing.Size(511, 418)
        Me.EncryptionPanel.TabIndex = 21
        Me.EncryptionPanel.Visible = False
        '
        'GroupControl1
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl1, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.EncryptionRemoveSourceFileCheckbox)
        Me.GroupControl1.Controls.Add(Me.EncryptionSourceFileLabel)
        Me.GroupControl1.Controls.Add(Me.EncryptionSourceStoredInVariableCheckbox)
        Me.GroupControl1.Controls.Add(Me.EncryptionSourceFileCombobox)
        Me.GroupControl1.Controls.Add(Me.EncryptionSourceFileSignedCheckbox)
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(511, 105)
        Me.GroupControl1.TabIndex = 45
        Me.GroupControl1.Text = "1) Select the source file to be encrypted:"
        '
        'EncryptionRemoveSourceFileCheckbox
        '
        Me.EncryptionRemoveSourceFileCheckbox.Location = New System.Drawing.Point(191, 79)
        Me.EncryptionRemoveSourceFileCheckbox.Name = "EncryptionRemoveSourceFileCheckbox"
        Me.EncryptionRemoveSourceFileCheckbox.Properties.Caption = "Remove source file after encryption"
        Me.EncryptionRemoveSourceFileCheckbox.Size = New System.Drawing.Size(201, 18)
        Me.EncryptionRemoveSourceFileCheckbox.TabIndex = 43
        '
        'EncryptionSourceFileLabel
        '
        Me.EncryptionSourceFileLabel.Location = New System.Drawing.Point(11, 55)
        Me.EncryptionSourceFileLabel.Name = "EncryptionSourceFileLabel"
        Me.EncryptionSourceFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.EncryptionSourceFileLabel.TabIndex = 42
        Me.EncryptionSourceFileLabel.Text = "Select connection manager:"
        '
        'EncryptionSourceStoredInVariableCheckbox
        '
        Me.EncryptionSourceStoredInVariableCheckbox.Location = New System.Drawing.Point(9, 30)
        Me.EncryptionSourceStoredInVariableCheckbox.Name = "EncryptionSourceStoredInVariableCheckbox"
        Me.EncryptionSourceStoredInVariableCheckbox.Properties.Caption = "File location is stored in a variable"
        Me.EncryptionSourceStoredInVariableCheckbox.Size = New System.Drawing.Size(190, 18)
        Me.EncryptionSourceStoredInVariableCheckbox.TabIndex = 40
        '
        'EncryptionSourceFileCombobox
        '
        Me.EncryptionSourceFileCombobox.Location = New System.Drawing.Point(170, 52)
        Me.EncryptionSourceFileCombobox.Name = "EncryptionSourceFileCombobox"
        Me.EncryptionSourceFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EncryptionSourceFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EncryptionSourceFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.EncryptionSourceFileCombobox.TabIndex = 41
        '
        'EncryptionSourceFileSignedCheckbox
        '
        Me.EncryptionSourceFileSignedCheckbox.Location = New System.Drawing.Point(9, 79)
        Me.EncryptionSourceFileSignedCheckbox.Name = "EncryptionSourceFileSignedCheckbox"
        Me.EncryptionSourceFileSignedCheckbox.Properties.Caption = "Source file contains a signature"
        Me.EncryptionSourceFileSignedCheckbox.Size = New System.Drawing.Size(176, 18)
        ToolTipTitleItem8.Text = "Does your file contain a signature?"
        ToolTipItem8.LeftIndent = 6
        ToolTipItem8.Text = "PGP supports adding adding a signature to a file (See Create File Signature optio" & _
            "n above). If you're file contains a file signature, check this box. "
        SuperToolTip8.Items.Add(ToolTipTitleItem8)
        SuperToolTip8.Items.Add(ToolTipItem8)
        Me.EncryptionSourceFileSignedCheckbox.SuperTip = SuperToolTip8
        Me.EncryptionSourceFileSignedCheckbox.TabIndex = 36
        '
        'GroupControl3
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl3, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.Controls.Add(Me.GenerateKeyButton)
        Me.GroupControl3.Controls.Add(Me.EncryptionPublicKeyFileLabel)
        Me.GroupControl3.Controls.Add(Me.EncryptionPublicKeyStoredInVariable)
        Me.GroupControl3.Controls.Add(Me.LabelControl8)
        Me.GroupControl3.Controls.Add(Me.EncryptionPublicKeyFileCombobox)
        Me.GroupControl3.Controls.Add(Me.EncryptionKeyCheckedListbox)
        Me.GroupControl3.Location = New System.Drawing.Point(0, 254)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(511, 164)
        Me.GroupControl3.TabIndex = 46
        Me.GroupControl3.Text = "3) Select public key ring to encrypt file:"
        '
        'GenerateKeyButton
        '
        Me.GenerateKeyButton.Appearance.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.icon_key
        Me.GenerateKeyButton.Appearance.Options.UseImage = True
        Me.GenerateKeyButton.Image = Global.ZENMEFEN.TaskFactory.My.Resources.Resources.icon_key
        Me.GenerateKeyButton.Location = New System.Drawing.Point(408, 26)
        Me.GenerateKeyButton.Name = "GenerateKeyButton"
        Me.GenerateKeyButton.Size = New System.Drawing.Size(96, 23)
        Me.GenerateKeyButton.TabIndex = 48
        Me.GenerateKeyButton.Text = "Generate Key"
        '
        'EncryptionPublicKeyFileLabel
        '
        Me.EncryptionPublicKeyFileLabel.Location = New System.Drawing.Point(11, 56)
        Me.EncryptionPublicKeyFileLabel.Name = "EncryptionPublicKeyFileLabel"
        Me.EncryptionPublicKeyFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.EncryptionPublicKeyFileLabel.TabIndex = 47
        Me.EncryptionPublicKeyFileLabel.Text = "Select connection manager:"
        '
        'EncryptionPublicKeyStoredInVariable
        '
        Me.EncryptionPublicKeyStoredInVariable.Location = New System.Drawing.Point(9, 28)
        Me.EncryptionPublicKeyStoredInVariable.Name = "EncryptionPublicKeyStoredInVariable"
        Me.EncryptionPublicKeyStoredInVariable.Properties.Caption = "Public key ring location is stored in variable"
        Me.EncryptionPublicKeyStoredInVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.EncryptionPublicKeyStoredInVariable.Size = New System.Drawing.Size(227, 18)
        Me.EncryptionPublicKeyStoredInVariable.TabIndex = 46
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(11, 80)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(278, 13)
        Me.LabelControl8.TabIndex = 15
        Me.LabelControl8.Text = "Select the public keys you want to use to encrypt this file:"
        '
        'EncryptionPublicKeyFileCombobox
        '
        Me.EncryptionPublicKeyFileCombobox.Location = New System.Drawing.Point(170, 54)
        Me.EncryptionPublicKeyFileCombobox.Name = "EncryptionPublicKeyFileCombobox"
        Me.EncryptionPublicKeyFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EncryptionPublicKeyFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EncryptionPublicKeyFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.EncryptionPublicKeyFileCombobox.TabIndex = 43
        '
        'GroupControl2
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl2, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.EncryptionUseOldFormatCheckbox)
        Me.GroupControl2.Controls.Add(Me.EncryptionDestinationFileLabel)
        Me.GroupControl2.Controls.Add(Me.EncryptionDestinationStoredInVariable)
        Me.GroupControl2.Controls.Add(Me.EncryptionDestinationFileCombobox)
        Me.GroupControl2.Controls.Add(Me.EncryptionOverwriteDestination)
        Me.GroupControl2.Controls.Add(Me.EncryptionOutputAsAsciiCheckbox)
        Me.GroupControl2.Location = New System.Drawing.Point(0, 104)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(511, 151)
        Me.GroupControl2.TabIndex = 45
        Me.GroupControl2.Text = "2) Select the destination of the encrypted file:"
        '
        'EncryptionUseOldFormatCheckbox
        '
        Me.EncryptionUseOldFormatCheckbox.Location = New System.Drawing.Point(9, 121)
        Me.EncryptionUseOldFormatCheckbox.Name = "EncryptionUseOldFormatCheckbox"
        Me.EncryptionUseOldFormatCheckbox.Properties.Caption = "Encrypt using PGP Version 2 (Old Format)"
        Me.EncryptionUseOldFormatCheckbox.Size = New System.Drawing.Size(394, 18)
        Me.EncryptionUseOldFormatCheckbox.TabIndex = 46
        '
        'EncryptionDestinationFileLabel
        '
        Me.EncryptionDestinationFileLabel.Location = New System.Drawing.Point(11, 53)
        Me.EncryptionDestinationFileLabel.Name = "EncryptionDestinationFileLabel"
        Me.EncryptionDestinationFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.EncryptionDestinationFileLabel.TabIndex = 45
        Me.EncryptionDestinationFileLabel.Text = "Select connection manager:"
        '
        'EncryptionDestinationStoredInVariable
        '
        Me.EncryptionDestinationStoredInVariable.Location = New System.Drawing.Point(9, 25)
        Me.EncryptionDestinationStoredInVariable.Name = "EncryptionDestinationStoredInVariable"
        Me.EncryptionDestinationStoredInVariable.Properties.Caption = "Destination location is stored in variable"
        Me.EncryptionDestinationStoredInVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.EncryptionDestinationStoredInVariable.Size = New System.Drawing.Size(323, 18)
        Me.EncryptionDestinationStoredInVariable.TabIndex = 44
        '
        'EncryptionDestinationFileCombobox
        '
        Me.EncryptionDestinationFileCombobox.Location = New System.Drawing.Point(170, 50)
        Me.EncryptionDestinationFileCombobox.Name = "EncryptionDestinationFileCombobox"
        Me.EncryptionDestinationFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.EncryptionDestinationFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.EncryptionDestinationFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.EncryptionDestinationFileCombobox.TabIndex = 42
        '
        'EncryptionOverwriteDestination
        '
        Me.EncryptionOverwriteDestination.Location = New System.Drawing.Point(9, 76)
        Me.EncryptionOverwriteDestination.Name = "EncryptionOverwriteDestination"
        Me.EncryptionOverwriteDestination.Properties.Caption = "Overwrite the destination file if it already exists"
        Me.EncryptionOverwriteDestination.Size = New System.Drawing.Size(347, 18)
        Me.EncryptionOverwriteDestination.TabIndex = 34
        '
        'EncryptionOutputAsAsciiCheckbox
        '
        Me.EncryptionOutputAsAsciiCheckbox.Location = New System.Drawing.Point(9, 98)
        Me.EncryptionOutputAsAsciiCheckbox.Name = "EncryptionOutputAsAsciiCheckbox"
        Me.EncryptionOutputAsAsciiCheckbox.Properties.Caption = "Save the destination file as ascii / text"
        Me.EncryptionOutputAsAsciiCheckbox.Size = New System.Drawing.Size(418, 18)
        ToolTipTitleItem9.Text = "Save the file as ascii / text?"
        ToolTipItem9.LeftIndent = 6
        SuperToolTip9.Items.Add(ToolTipTitleItem9)
        SuperToolTip9.Items.Add(ToolTipItem9)
        Me.EncryptionOutputAsAsciiCheckbox.SuperTip = SuperToolTip9
        Me.EncryptionOutputAsAsciiCheckbox.TabIndex = 32
        Me.EncryptionOutputAsAsciiCheckbox.ToolTipController = Me.DefaultToolTipController1.DefaultController
        '
        'DefaultToolTipController1
        '
        Me.DefaultToolTipController1.DefaultController.AutoPopDelay = 10000
        '
        'DecryptionPanel
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.DecryptionPanel, DevExpress.Utils.DefaultBoolean.[Default])
        Me.DecryptionPanel.Controls.Add(Me.GroupControl14)
        Me.DecryptionPanel.Controls.Add(Me.GroupControl4)
        Me.DecryptionPanel.Controls.Add(Me.GroupControl6)
        Me.DecryptionPanel.Controls.Add(Me.GroupControl5)
        Me.DecryptionPanel.Location = New System.Drawing.Point(9, 95)
        Me.DecryptionPanel.Name = "DecryptionPanel"
        Me.DecryptionPanel.Size = New System.Drawing.Size(512, 417)
        Me.DecryptionPanel.TabIndex = 22
        Me.DecryptionPanel.Visible = False
        '
        'GroupControl14
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl14, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl14.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl14.AppearanceCaption.Options.UseFont = True
        Me.GroupControl14.Controls.Add(Me.DecryptionVerifySignatureCheckbox)
        Me.GroupControl14.Controls.Add(Me.DecryptionVerifySignatureFileLabel)
        Me.GroupControl14.Controls.Add(Me.DecryptionVerifySignatureIsVariable)
        Me.GroupControl14.Controls.Add(Me.DecryptionVerifySignatureCombobox)
        Me.GroupControl14.Location = New System.Drawing.Point(1, 285)
        Me.GroupControl14.Name = "GroupControl14"
        Me.GroupControl14.Size = New System.Drawing.Size(510, 132)
        Me.GroupControl14.TabIndex = 49
        Me.GroupControl14.Text = "4) Verify file signature?"
        '
        'DecryptionVerifySignatureCheckbox
        '
        Me.DecryptionVerifySignatureCheckbox.Location = New System.Drawing.Point(9, 29)
        Me.DecryptionVerifySignatureCheckbox.Name = "DecryptionVerifySignatureCheckbox"
        Me.DecryptionVerifySignatureCheckbox.Properties.Caption = "Verify file signature"
        Me.DecryptionVerifySignatureCheckbox.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.DecryptionVerifySignatureCheckbox.Size = New System.Drawing.Size(323, 18)
        ToolTipTitleItem10.Text = "Verify file signature?"
        ToolTipItem10.LeftIndent = 6
        ToolTipItem10.Text = "If you file contains a file signature, you must verify the signature. Select a pu" & _
            "blic key to be used to verify the validity of the file."
        SuperToolTip10.Items.Add(ToolTipTitleItem10)
        SuperToolTip10.Items.Add(ToolTipItem10)
        Me.DecryptionVerifySignatureCheckbox.SuperTip = SuperToolTip10
        Me.DecryptionVerifySignatureCheckbox.TabIndex = 46
        '
        'DecryptionVerifySignatureFileLabel
        '
        Me.DecryptionVerifySignatureFileLabel.Location = New System.Drawing.Point(10, 83)
        Me.DecryptionVerifySignatureFileLabel.Name = "DecryptionVerifySignatureFileLabel"
        Me.DecryptionVerifySignatureFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.DecryptionVerifySignatureFileLabel.TabIndex = 45
        Me.DecryptionVerifySignatureFileLabel.Text = "Select connection manager:"
        '
        'DecryptionVerifySignatureIsVariable
        '
        Me.DecryptionVerifySignatureIsVariable.Enabled = False
        Me.DecryptionVerifySignatureIsVariable.Location = New System.Drawing.Point(8, 55)
        Me.DecryptionVerifySignatureIsVariable.Name = "DecryptionVerifySignatureIsVariable"
        Me.DecryptionVerifySignatureIsVariable.Properties.Caption = "Is the public key ring file location stored in a variable?"
        Me.DecryptionVerifySignatureIsVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.DecryptionVerifySignatureIsVariable.Size = New System.Drawing.Size(323, 18)
        Me.DecryptionVerifySignatureIsVariable.TabIndex = 44
        '
        'DecryptionVerifySignatureCombobox
        '
        Me.DecryptionVerifySignatureCombobox.Enabled = False
        Me.DecryptionVerifySignatureCombobox.Location = New System.Drawing.Point(169, 80)
        Me.DecryptionVerifySignatureCombobox.Name = "DecryptionVerifySignatureCombobox"
        Me.DecryptionVerifySignatureCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DecryptionVerifySignatureCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DecryptionVerifySignatureCombobox.Size = New System.Drawing.Size(334, 20)
        Me.DecryptionVerifySignatureCombobox.TabIndex = 42
        '
        'GroupControl4
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl4, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl4.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl4.AppearanceCaption.Options.UseFont = True
        Me.GroupControl4.Controls.Add(Me.DecryptionSourceFileLabel)
        Me.GroupControl4.Controls.Add(Me.DecryptionSourceFileIsVariable)
        Me.GroupControl4.Controls.Add(Me.DecryptionSourceFileCombobox)
        Me.GroupControl4.Location = New System.Drawing.Point(1, 0)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(511, 84)
        Me.GroupControl4.TabIndex = 46
        Me.GroupControl4.Text = "1) Select the source file to be decrypted:"
        '
        'DecryptionSourceFileLabel
        '
        Me.DecryptionSourceFileLabel.Location = New System.Drawing.Point(11, 55)
        Me.DecryptionSourceFileLabel.Name = "DecryptionSourceFileLabel"
        Me.DecryptionSourceFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.DecryptionSourceFileLabel.TabIndex = 42
        Me.DecryptionSourceFileLabel.Text = "Select connection manager:"
        '
        'DecryptionSourceFileIsVariable
        '
        Me.DecryptionSourceFileIsVariable.Location = New System.Drawing.Point(9, 30)
        Me.DecryptionSourceFileIsVariable.Name = "DecryptionSourceFileIsVariable"
        Me.DecryptionSourceFileIsVariable.Properties.Caption = "Is the source file location stored in a variable?"
        Me.DecryptionSourceFileIsVariable.Size = New System.Drawing.Size(496, 18)
        Me.DecryptionSourceFileIsVariable.TabIndex = 40
        '
        'DecryptionSourceFileCombobox
        '
        Me.DecryptionSourceFileCombobox.Location = New System.Drawing.Point(170, 52)
        Me.DecryptionSourceFileCombobox.Name = "DecryptionSourceFileCombobox"
        Me.DecryptionSourceFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DecryptionSourceFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DecryptionSourceFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.DecryptionSourceFileCombobox.TabIndex = 41
        '
        'GroupControl6
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl6, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl6.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl6.AppearanceCaption.Options.UseFont = True
        Me.GroupControl6.Controls.Add(Me.LabelControl1)
        Me.GroupControl6.Controls.Add(Me.DecryptionPrivateRingFileLabel)
        Me.GroupControl6.Controls.Add(Me.DecryptionPrivateRingIsVariable)
        Me.GroupControl6.Controls.Add(Me.DecryptionPrivateKeyFileCombobox)
        Me.GroupControl6.Controls.Add(Me.DecryptionPasswordTextbox)
        Me.GroupControl6.Location = New System.Drawing.Point(1, 182)
        Me.GroupControl6.Name = "GroupControl6"
        Me.GroupControl6.Size = New System.Drawing.Size(511, 104)
        Me.GroupControl6.TabIndex = 47
        Me.GroupControl6.Text = "3) Select private key to decrypt file:"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(11, 78)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(107, 13)
        Me.LabelControl1.TabIndex = 46
        Me.LabelControl1.Text = "Private key password:"
        '
        'DecryptionPrivateRingFileLabel
        '
        Me.DecryptionPrivateRingFileLabel.Location = New System.Drawing.Point(11, 53)
        Me.DecryptionPrivateRingFileLabel.Name = "DecryptionPrivateRingFileLabel"
        Me.DecryptionPrivateRingFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.DecryptionPrivateRingFileLabel.TabIndex = 45
        Me.DecryptionPrivateRingFileLabel.Text = "Select connection manager:"
        '
        'DecryptionPrivateRingIsVariable
        '
        Me.DecryptionPrivateRingIsVariable.Location = New System.Drawing.Point(9, 25)
        Me.DecryptionPrivateRingIsVariable.Name = "DecryptionPrivateRingIsVariable"
        Me.DecryptionPrivateRingIsVariable.Properties.Caption = "Is the private key ring file location stored in a variable?"
        Me.DecryptionPrivateRingIsVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.DecryptionPrivateRingIsVariable.Size = New System.Drawing.Size(323, 18)
        Me.DecryptionPrivateRingIsVariable.TabIndex = 44
        '
        'DecryptionPrivateKeyFileCombobox
        '
        Me.DecryptionPrivateKeyFileCombobox.Location = New System.Drawing.Point(170, 50)
        Me.DecryptionPrivateKeyFileCombobox.Name = "DecryptionPrivateKeyFileCombobox"
        Me.DecryptionPrivateKeyFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DecryptionPrivateKeyFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DecryptionPrivateKeyFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.DecryptionPrivateKeyFileCombobox.TabIndex = 42
        '
        'DecryptionPasswordTextbox
        '
        Me.DecryptionPasswordTextbox.Location = New System.Drawing.Point(170, 75)
        Me.DecryptionPasswordTextbox.Name = "DecryptionPasswordTextbox"
        Me.DecryptionPasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.DecryptionPasswordTextbox.Size = New System.Drawing.Size(336, 20)
        Me.DecryptionPasswordTextbox.TabIndex = 21
        '
        'GroupControl5
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl5, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl5.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl5.AppearanceCaption.Options.UseFont = True
        Me.GroupControl5.Controls.Add(Me.DecryptionDestinationFileLabel)
        Me.GroupControl5.Controls.Add(Me.DecryptionDestinationIsVariable)
        Me.GroupControl5.Controls.Add(Me.DecryptionDestinationFileCombobox)
        Me.GroupControl5.Controls.Add(Me.DecryptionOverwriteDestinationFile)
        Me.GroupControl5.Location = New System.Drawing.Point(1, 81)
        Me.GroupControl5.Name = "GroupControl5"
        Me.GroupControl5.Size = New System.Drawing.Size(511, 101)
        Me.GroupControl5.TabIndex = 46
        Me.GroupControl5.Text = "2) Select the destination of the decrypted file:"
        '
        'DecryptionDestinationFileLabel
        '
        Me.DecryptionDestinationFileLabel.Location = New System.Drawing.Point(11, 53)
        Me.DecryptionDestinationFileLabel.Name = "DecryptionDestinationFileLabel"
        Me.DecryptionDestinationFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.DecryptionDestinationFileLabel.TabIndex = 45
        Me.DecryptionDestinationFileLabel.Text = "Select connection manager:"
        '
        'DecryptionDestinationIsVariable
        '
        Me.DecryptionDestinationIsVariable.Location = New System.Drawing.Point(9, 25)
        Me.DecryptionDestinationIsVariable.Name = "DecryptionDestinationIsVariable"
        Me.DecryptionDestinationIsVariable.Properties.Caption = "Is the destination file location stored in a variable"
        Me.DecryptionDestinationIsVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.DecryptionDestinationIsVariable.Size = New System.Drawing.Size(323, 18)
        Me.DecryptionDestinationIsVariable.TabIndex = 44
        '
        'DecryptionDestinationFileCombobox
        '
        Me.DecryptionDestinationFileCombobox.Location = New System.Drawing.Point(170, 50)
        Me.DecryptionDestinationFileCombobox.Name = "DecryptionDestinationFileCombobox"
        Me.DecryptionDestinationFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.DecryptionDestinationFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.DecryptionDestinationFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.DecryptionDestinationFileCombobox.TabIndex = 42
        '
        'DecryptionOverwriteDestinationFile
        '
        Me.DecryptionOverwriteDestinationFile.Location = New System.Drawing.Point(9, 76)
        Me.DecryptionOverwriteDestinationFile.Name = "DecryptionOverwriteDestinationFile"
        Me.DecryptionOverwriteDestinationFile.Properties.Caption = "Do you want to overwrite the destination file if it already exists?"
        Me.DecryptionOverwriteDestinationFile.Size = New System.Drawing.Size(347, 18)
        Me.DecryptionOverwriteDestinationFile.TabIndex = 34
        '
        'CreateSignaturePanel
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.CreateSignaturePanel, DevExpress.Utils.DefaultBoolean.[Default])
        Me.CreateSignaturePanel.Controls.Add(Me.GroupControl9)
        Me.CreateSignaturePanel.Controls.Add(Me.GroupControl8)
        Me.CreateSignaturePanel.Controls.Add(Me.GroupControl7)
        Me.CreateSignaturePanel.Location = New System.Drawing.Point(10, 94)
        Me.CreateSignaturePanel.Name = "CreateSignaturePanel"
        Me.CreateSignaturePanel.Size = New System.Drawing.Size(511, 420)
        Me.CreateSignaturePanel.TabIndex = 26
        Me.CreateSignaturePanel.Visible = False
        '
        'GroupControl9
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl9, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl9.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl9.AppearanceCaption.Options.UseFont = True
        Me.GroupControl9.Controls.Add(Me.SignaturePrivateKeyLookupEdit)
        Me.GroupControl9.Controls.Add(Me.LabelControl3)
        Me.GroupControl9.Controls.Add(Me.LabelControl2)
        Me.GroupControl9.Controls.Add(Me.SignaturePrivateKeyFileLabel)
        Me.GroupControl9.Controls.Add(Me.SignaturePrivateKeyRingIsVariable)
        Me.GroupControl9.Controls.Add(Me.SignaturePrivateKeyFileCombobox)
        Me.GroupControl9.Controls.Add(Me.SignaturePrivateKeyPassword)
        Me.GroupControl9.Location = New System.Drawing.Point(0, 243)
        Me.GroupControl9.Name = "GroupControl9"
        Me.GroupControl9.Size = New System.Drawing.Size(510, 177)
        Me.GroupControl9.TabIndex = 48
        Me.GroupControl9.Text = "3) Select private key to decrypt file:"
        '
        'SignaturePrivateKeyLookupEdit
        '
        Me.SignaturePrivateKeyLookupEdit.Location = New System.Drawing.Point(170, 76)
        Me.SignaturePrivateKeyLookupEdit.Name = "SignaturePrivateKeyLookupEdit"
        Me.SignaturePrivateKeyLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SignaturePrivateKeyLookupEdit.Properties.NullText = ""
        Me.SignaturePrivateKeyLookupEdit.Size = New System.Drawing.Size(335, 20)
        Me.SignaturePrivateKeyLookupEdit.TabIndex = 29
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(10, 79)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(90, 13)
        Me.LabelControl3.TabIndex = 48
        Me.LabelControl3.Text = "Select private key:"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(11, 105)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(107, 13)
        Me.LabelControl2.TabIndex = 46
        Me.LabelControl2.Text = "Private key password:"
        '
        'SignaturePrivateKeyFileLabel
        '
        Me.SignaturePrivateKeyFileLabel.Location = New System.Drawing.Point(11, 53)
        Me.SignaturePrivateKeyFileLabel.Name = "SignaturePrivateKeyFileLabel"
        Me.SignaturePrivateKeyFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.SignaturePrivateKeyFileLabel.TabIndex = 45
        Me.SignaturePrivateKeyFileLabel.Text = "Select connection manager:"
        '
        'SignaturePrivateKeyRingIsVariable
        '
        Me.SignaturePrivateKeyRingIsVariable.Location = New System.Drawing.Point(9, 25)
        Me.SignaturePrivateKeyRingIsVariable.Name = "SignaturePrivateKeyRingIsVariable"
        Me.SignaturePrivateKeyRingIsVariable.Properties.Caption = "Is the private key ring file location stored in a variable?"
        Me.SignaturePrivateKeyRingIsVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.SignaturePrivateKeyRingIsVariable.Size = New System.Drawing.Size(323, 18)
        Me.SignaturePrivateKeyRingIsVariable.TabIndex = 44
        '
        'SignaturePrivateKeyFileCombobox
        '
        Me.SignaturePrivateKeyFileCombobox.Location = New System.Drawing.Point(170, 50)
        Me.SignaturePrivateKeyFileCombobox.Name = "SignaturePrivateKeyFileCombobox"
        Me.SignaturePrivateKeyFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SignaturePrivateKeyFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SignaturePrivateKeyFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.SignaturePrivateKeyFileCombobox.TabIndex = 42
        '
        'SignaturePrivateKeyPassword
        '
        Me.SignaturePrivateKeyPassword.Location = New System.Drawing.Point(169, 102)
        Me.SignaturePrivateKeyPassword.Name = "SignaturePrivateKeyPassword"
        Me.SignaturePrivateKeyPassword.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SignaturePrivateKeyPassword.Size = New System.Drawing.Size(336, 20)
        Me.SignaturePrivateKeyPassword.TabIndex = 21
        '
        'GroupControl8
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl8, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl8.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl8.AppearanceCaption.Options.UseFont = True
        Me.GroupControl8.Controls.Add(Me.SignatureDestinationIncludeFileData)
        Me.GroupControl8.Controls.Add(Me.SignatureDestinationOutputAsAscii)
        Me.GroupControl8.Controls.Add(Me.SignatureDestinationFileLabel)
        Me.GroupControl8.Controls.Add(Me.SignatureDestinationFileIsVariable)
        Me.GroupControl8.Controls.Add(Me.SignatureDestinationFileCombobox)
        Me.GroupControl8.Controls.Add(Me.SignatureDestinationOverwriteFile)
        Me.GroupControl8.Location = New System.Drawing.Point(0, 83)
        Me.GroupControl8.Name = "GroupControl8"
        Me.GroupControl8.Size = New System.Drawing.Size(510, 161)
        Me.GroupControl8.TabIndex = 47
        Me.GroupControl8.Text = "2) Select the destination of the signed file:"
        '
        'SignatureDestinationIncludeFileData
        '
        Me.SignatureDestinationIncludeFileData.Location = New System.Drawing.Point(9, 101)
        Me.SignatureDestinationIncludeFileData.Name = "SignatureDestinationIncludeFileData"
        Me.SignatureDestinationIncludeFileData.Properties.Caption = "Include file contents from the source in the signature file?"
        Me.SignatureDestinationIncludeFileData.Size = New System.Drawing.Size(401, 18)
        Me.SignatureDestinationIncludeFileData.TabIndex = 47
        '
        'SignatureDestinationOutputAsAscii
        '
        Me.SignatureDestinationOutputAsAscii.Enabled = False
        Me.SignatureDestinationOutputAsAscii.Location = New System.Drawing.Point(26, 124)
        Me.SignatureDestinationOutputAsAscii.Name = "SignatureDestinationOutputAsAscii"
        Me.SignatureDestinationOutputAsAscii.Properties.Caption = "Do you want the destination file saved as ascii / text"
        Me.SignatureDestinationOutputAsAscii.Size = New System.Drawing.Size(401, 18)
        Me.SignatureDestinationOutputAsAscii.TabIndex = 46
        '
        'SignatureDestinationFileLabel
        '
        Me.SignatureDestinationFileLabel.Location = New System.Drawing.Point(11, 53)
        Me.SignatureDestinationFileLabel.Name = "SignatureDestinationFileLabel"
        Me.SignatureDestinationFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.SignatureDestinationFileLabel.TabIndex = 45
        Me.SignatureDestinationFileLabel.Text = "Select connection manager:"
        '
        'SignatureDestinationFileIsVariable
        '
        Me.SignatureDestinationFileIsVariable.Location = New System.Drawing.Point(9, 25)
        Me.SignatureDestinationFileIsVariable.Name = "SignatureDestinationFileIsVariable"
        Me.SignatureDestinationFileIsVariable.Properties.Caption = "Is the destination file location stored in a variable"
        Me.SignatureDestinationFileIsVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.SignatureDestinationFileIsVariable.Size = New System.Drawing.Size(323, 18)
        Me.SignatureDestinationFileIsVariable.TabIndex = 44
        '
        'SignatureDestinationFileCombobox
        '
        Me.SignatureDestinationFileCombobox.Location = New System.Drawing.Point(170, 50)
        Me.SignatureDestinationFileCombobox.Name = "SignatureDestinationFileCombobox"
        Me.SignatureDestinationFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SignatureDestinationFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SignatureDestinationFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.SignatureDestinationFileCombobox.TabIndex = 42
        '
        'SignatureDestinationOverwriteFile
        '
        Me.SignatureDestinationOverwriteFile.Location = New System.Drawing.Point(9, 76)
        Me.SignatureDestinationOverwriteFile.Name = "SignatureDestinationOverwriteFile"
        Me.SignatureDestinationOverwriteFile.Properties.Caption = "Do you want to overwrite the destination file if it already exists?"
        Me.SignatureDestinationOverwriteFile.Size = New System.Drawing.Size(347, 18)
        Me.SignatureDestinationOverwriteFile.TabIndex = 34
        '
        'GroupControl7
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl7, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl7.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl7.AppearanceCaption.Options.UseFont = True
        Me.GroupControl7.Controls.Add(Me.SignatureSourceFileLabel)
        Me.GroupControl7.Controls.Add(Me.SignatureSourceFileIsVariable)
        Me.GroupControl7.Controls.Add(Me.SignatureSourceFileCombobox)
        Me.GroupControl7.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl7.Name = "GroupControl7"
        Me.GroupControl7.Size = New System.Drawing.Size(511, 84)
        Me.GroupControl7.TabIndex = 47
        Me.GroupControl7.Text = "1) Select the source file to be signed:"
        '
        'SignatureSourceFileLabel
        '
        Me.SignatureSourceFileLabel.Location = New System.Drawing.Point(11, 55)
        Me.SignatureSourceFileLabel.Name = "SignatureSourceFileLabel"
        Me.SignatureSourceFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.SignatureSourceFileLabel.TabIndex = 42
        Me.SignatureSourceFileLabel.Text = "Select connection manager:"
        '
        'SignatureSourceFileIsVariable
        '
        Me.SignatureSourceFileIsVariable.Location = New System.Drawing.Point(9, 30)
        Me.SignatureSourceFileIsVariable.Name = "SignatureSourceFileIsVariable"
        Me.SignatureSourceFileIsVariable.Properties.Caption = "Is the source file location stored in a variable?"
        Me.SignatureSourceFileIsVariable.Size = New System.Drawing.Size(496, 18)
        Me.SignatureSourceFileIsVariable.TabIndex = 40
        '
        'SignatureSourceFileCombobox
        '
        Me.SignatureSourceFileCombobox.Location = New System.Drawing.Point(170, 52)
        Me.SignatureSourceFileCombobox.Name = "SignatureSourceFileCombobox"
        Me.SignatureSourceFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SignatureSourceFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SignatureSourceFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.SignatureSourceFileCombobox.TabIndex = 41
        '
        'VerifySignaturePanel
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.VerifySignaturePanel, DevExpress.Utils.DefaultBoolean.[Default])
        Me.VerifySignaturePanel.Controls.Add(Me.GroupControl13)
        Me.VerifySignaturePanel.Controls.Add(Me.GroupControl11)
        Me.VerifySignaturePanel.Controls.Add(Me.GroupControl10)
        Me.VerifySignaturePanel.Controls.Add(Me.GroupControl12)
        Me.VerifySignaturePanel.Location = New System.Drawing.Point(9, 96)
        Me.VerifySignaturePanel.Name = "VerifySignaturePanel"
        Me.VerifySignaturePanel.Size = New System.Drawing.Size(511, 418)
        Me.VerifySignaturePanel.TabIndex = 29
        Me.VerifySignaturePanel.Visible = False
        '
        'GroupControl13
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl13, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl13.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl13.AppearanceCaption.Options.UseFont = True
        Me.GroupControl13.Controls.Add(Me.LabelControl4)
        Me.GroupControl13.Controls.Add(Me.VerifyResultsVariableCombobox)
        Me.GroupControl13.Location = New System.Drawing.Point(1, 244)
        Me.GroupControl13.Name = "GroupControl13"
        Me.GroupControl13.Size = New System.Drawing.Size(510, 174)
        Me.GroupControl13.TabIndex = 50
        Me.GroupControl13.Text = "4) Select a variable to hold the result of the verification:"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(11, 30)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(74, 13)
        Me.LabelControl4.TabIndex = 45
        Me.LabelControl4.Text = "Select variable:"
        '
        'VerifyResultsVariableCombobox
        '
        Me.VerifyResultsVariableCombobox.Location = New System.Drawing.Point(168, 27)
        Me.VerifyResultsVariableCombobox.Name = "VerifyResultsVariableCombobox"
        Me.VerifyResultsVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.VerifyResultsVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.VerifyResultsVariableCombobox.Size = New System.Drawing.Size(336, 20)
        Me.VerifyResultsVariableCombobox.TabIndex = 42
        '
        'GroupControl11
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl11, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl11.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl11.AppearanceCaption.Options.UseFont = True
        Me.GroupControl11.Controls.Add(Me.VerifySignatureFileLabel)
        Me.GroupControl11.Controls.Add(Me.VerifySignatureFileIsVariable)
        Me.GroupControl11.Controls.Add(Me.VerifySignatureFileCombobox)
        Me.GroupControl11.Location = New System.Drawing.Point(0, 82)
        Me.GroupControl11.Name = "GroupControl11"
        Me.GroupControl11.Size = New System.Drawing.Size(511, 84)
        Me.GroupControl11.TabIndex = 49
        Me.GroupControl11.Text = "2) Select the signature file:"
        '
        'VerifySignatureFileLabel
        '
        Me.VerifySignatureFileLabel.Location = New System.Drawing.Point(11, 55)
        Me.VerifySignatureFileLabel.Name = "VerifySignatureFileLabel"
        Me.VerifySignatureFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.VerifySignatureFileLabel.TabIndex = 42
        Me.VerifySignatureFileLabel.Text = "Select connection manager:"
        '
        'VerifySignatureFileIsVariable
        '
        Me.VerifySignatureFileIsVariable.Location = New System.Drawing.Point(9, 30)
        Me.VerifySignatureFileIsVariable.Name = "VerifySignatureFileIsVariable"
        Me.VerifySignatureFileIsVariable.Properties.Caption = "Is the signature file location stored in a variable?"
        Me.VerifySignatureFileIsVariable.Size = New System.Drawing.Size(496, 18)
        Me.VerifySignatureFileIsVariable.TabIndex = 40
        '
        'VerifySignatureFileCombobox
        '
        Me.VerifySignatureFileCombobox.Location = New System.Drawing.Point(170, 52)
        Me.VerifySignatureFileCombobox.Name = "VerifySignatureFileCombobox"
        Me.VerifySignatureFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.VerifySignatureFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.VerifySignatureFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.VerifySignatureFileCombobox.TabIndex = 41
        '
        'GroupControl10
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl10, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl10.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl10.AppearanceCaption.Options.UseFont = True
        Me.GroupControl10.Controls.Add(Me.VerifyPublicKeyRingFileLabel)
        Me.GroupControl10.Controls.Add(Me.VerifyPublicKeyRingIsVariable)
        Me.GroupControl10.Controls.Add(Me.VerifyPublicKeyRingFileCombobox)
        Me.GroupControl10.Location = New System.Drawing.Point(1, 165)
        Me.GroupControl10.Name = "GroupControl10"
        Me.GroupControl10.Size = New System.Drawing.Size(510, 80)
        Me.GroupControl10.TabIndex = 48
        Me.GroupControl10.Text = "3) Select public key ring to verify signature:"
        '
        'VerifyPublicKeyRingFileLabel
        '
        Me.VerifyPublicKeyRingFileLabel.Location = New System.Drawing.Point(11, 53)
        Me.VerifyPublicKeyRingFileLabel.Name = "VerifyPublicKeyRingFileLabel"
        Me.VerifyPublicKeyRingFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.VerifyPublicKeyRingFileLabel.TabIndex = 45
        Me.VerifyPublicKeyRingFileLabel.Text = "Select connection manager:"
        '
        'VerifyPublicKeyRingIsVariable
        '
        Me.VerifyPublicKeyRingIsVariable.Location = New System.Drawing.Point(9, 25)
        Me.VerifyPublicKeyRingIsVariable.Name = "VerifyPublicKeyRingIsVariable"
        Me.VerifyPublicKeyRingIsVariable.Properties.Caption = "Is the public key ring file location stored in a variable?"
        Me.VerifyPublicKeyRingIsVariable.Properties.GlyphAlignment = DevExpress.Utils.HorzAlignment.[Default]
        Me.VerifyPublicKeyRingIsVariable.Size = New System.Drawing.Size(323, 18)
        Me.VerifyPublicKeyRingIsVariable.TabIndex = 44
        '
        'VerifyPublicKeyRingFileCombobox
        '
        Me.VerifyPublicKeyRingFileCombobox.Location = New System.Drawing.Point(170, 50)
        Me.VerifyPublicKeyRingFileCombobox.Name = "VerifyPublicKeyRingFileCombobox"
        Me.VerifyPublicKeyRingFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.VerifyPublicKeyRingFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.VerifyPublicKeyRingFileCombobox.Size = New System.Drawing.Size(334, 20)
        Me.VerifyPublicKeyRingFileCombobox.TabIndex = 42
        '
        'GroupControl12
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me.GroupControl12, DevExpress.Utils.DefaultBoolean.[Default])
        Me.GroupControl12.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl12.AppearanceCaption.Options.UseFont = True
        Me.GroupControl12.Controls.Add(Me.VerifySourceFileLabel)
        Me.GroupControl12.Controls.Add(Me.VerifySourceFileIsVariable)
        Me.GroupControl12.Controls.Add(Me.VerifySourceFileCombobox)
        Me.GroupControl12.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl12.Name = "GroupControl12"
        Me.GroupControl12.Size = New System.Drawing.Size(511, 84)
        Me.GroupControl12.TabIndex = 47
        Me.GroupControl12.Text = "1) Select the source file to be verified:"
        '
        'VerifySourceFileLabel
        '
        Me.VerifySourceFileLabel.Location = New System.Drawing.Point(11, 55)
        Me.VerifySourceFileLabel.Name = "VerifySourceFileLabel"
        Me.VerifySourceFileLabel.Size = New System.Drawing.Size(133, 13)
        Me.VerifySourceFileLabel.TabIndex = 42
        Me.VerifySourceFileLabel.Text = "Select connection manager:"
        '
        'VerifySourceFileIsVariable
        '
        Me.VerifySourceFileIsVariable.Location = New System.Drawing.Point(9, 30)
        Me.VerifySourceFileIsVariable.Name = "VerifySourceFileIsVariable"
        Me.VerifySourceFileIsVariable.Properties.Caption = "Is the source file location stored in a variable?"
        Me.VerifySourceFileIsVariable.Size = New System.Drawing.Size(496, 18)
        Me.VerifySourceFileIsVariable.TabIndex = 40
        '
        'VerifySourceFileCombobox
        '
        Me.VerifySourceFileCombobox.Location = New System.Drawing.Point(170, 52)
        Me.VerifySourceFileCombobox.Name = "VerifySourceFileCombobox"
        Me.VerifySourceFileCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.VerifySourceFileCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.VerifySourceFileCombobox.Size = New System.Drawing.Size(336, 20)
        Me.VerifySourceFileCombobox.TabIndex = 41
        '
        'LabelControl21
        '
        Me.LabelControl21.Location = New System.Drawing.Point(41, 246)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(0, 13)
        Me.LabelControl21.TabIndex = 33
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(366, 518)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 27
        Me.SaveButton.Text = "Save"
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(447, 518)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 28
        Me.CancelButton.Text = "Cancel"
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(10, 518)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 30
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'PGPTaskForm
        '
        Me.DefaultToolTipController1.SetAllowHtmlText(Me, DevExpress.Utils.DefaultBoolean.[Default])
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 624)
        Me.Controls.Add(Me.EncryptionPanel)
        Me.Controls.Add(Me.VerifySignaturePanel)
        Me.Controls.Add(Me.CreateSignaturePanel)
        Me.Controls.Add(Me.DecryptionPanel)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ActionLookupEdit)
        Me.Controls.Add(Me.LabelControl5)
        Me.Controls.Add(Me.LabelControl7)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(390, 290)
        Me.Name = "PGPTaskForm"
        Me.Text = "TF - PGP Task"
        Me.Controls.SetChildIndex(Me.LabelControl7, 0)
        Me.Controls.SetChildIndex(Me.LabelControl5, 0)
        Me.Controls.SetChildIndex(Me.ActionLookupEdit, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.CancelButton, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        Me.Controls.SetChildIndex(Me.DecryptionPanel, 0)
        Me.Controls.SetChildIndex(Me.CreateSignaturePanel, 0)
        Me.Controls.SetChildIndex(Me.VerifySignaturePanel, 0)
        Me.Controls.SetChildIndex(Me.EncryptionPanel, 0)
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionKeyCheckedListbox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EncryptionPanel.ResumeLayout(False)
        Me.EncryptionPanel.PerformLayout()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.EncryptionRemoveSourceFileCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionSourceStoredInVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionSourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionSourceFileSignedCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.EncryptionPublicKeyStoredInVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionPublicKeyFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        Me.GroupControl2.PerformLayout()
        CType(Me.EncryptionUseOldFormatCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionDestinationStoredInVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionDestinationFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionOverwriteDestination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EncryptionOutputAsAsciiCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DecryptionPanel.ResumeLayout(False)
        CType(Me.GroupControl14, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl14.ResumeLayout(False)
        Me.GroupControl14.PerformLayout()
        CType(Me.DecryptionVerifySignatureCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionVerifySignatureIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionVerifySignatureCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        Me.GroupControl4.PerformLayout()
        CType(Me.DecryptionSourceFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionSourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl6.ResumeLayout(False)
        Me.GroupControl6.PerformLayout()
        CType(Me.DecryptionPrivateRingIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionPrivateKeyFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionPasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl5.ResumeLayout(False)
        Me.GroupControl5.PerformLayout()
        CType(Me.DecryptionDestinationIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionDestinationFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DecryptionOverwriteDestinationFile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CreateSignaturePanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CreateSignaturePanel.ResumeLayout(False)
        CType(Me.GroupControl9, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl9.ResumeLayout(False)
        Me.GroupControl9.PerformLayout()
        CType(Me.SignaturePrivateKeyLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignaturePrivateKeyRingIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignaturePrivateKeyFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignaturePrivateKeyPassword.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl8.ResumeLayout(False)
        Me.GroupControl8.PerformLayout()
        CType(Me.SignatureDestinationIncludeFileData.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignatureDestinationOutputAsAscii.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignatureDestinationFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignatureDestinationFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignatureDestinationOverwriteFile.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl7.ResumeLayout(False)
        Me.GroupControl7.PerformLayout()
        CType(Me.SignatureSourceFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SignatureSourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VerifySignaturePanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.VerifySignaturePanel.ResumeLayout(False)
        CType(Me.GroupControl13, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl13.ResumeLayout(False)
        Me.GroupControl13.PerformLayout()
        CType(Me.VerifyResultsVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl11, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl11.ResumeLayout(False)
        Me.GroupControl11.PerformLayout()
        CType(Me.VerifySignatureFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VerifySignatureFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl10, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl10.ResumeLayout(False)
        Me.GroupControl10.PerformLayout()
        CType(Me.VerifyPublicKeyRingIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VerifyPublicKeyRingFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl12, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl12.ResumeLayout(False)
        Me.GroupControl12.PerformLayout()
        CType(Me.VerifySourceFileIsVariable.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VerifySourceFileCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
