Namespace SurrogateKeyTransform.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SurrogateKeyTransformForm
    Inherits ZENMEFEN.TaskFactory.UI.BaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SurrogateKeyTransformForm))
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.OutputColumnName = New DevExpress.XtraEditors.TextEdit
        Me.SeedLabel = New DevExpress.XtraEditors.LabelControl
        Me.SeedPopupContainerEdit = New DevExpress.XtraEditors.PopupContainerEdit
        Me.SeedPopupContainer = New DevExpress.XtraEditors.PopupContainerControl
        Me.SeedVariableComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.SeedPopupCancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.SeedPopupOkButton = New DevExpress.XtraEditors.SimpleButton
        Me.SeedTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.SeedRadioGroup = New DevExpress.XtraEditors.RadioGroup
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.IncrementPopupContainerEdit = New DevExpress.XtraEditors.PopupContainerEdit
        Me.IncrementPopupContainer = New DevExpress.XtraEditors.PopupContainerControl
        Me.IncrementVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.IncrementPopupCancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.IncrementPopupOKButton = New DevExpress.XtraEditors.SimpleButton
        Me.IncrementTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.IncrementRadioGroup = New DevExpress.XtraEditors.RadioGroup
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.CounterOptionRadioGroup = New DevExpress.XtraEditors.RadioGroup
        Me.CycleValueCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.MaxValueEdit = New DevExpress.XtraEditors.SpinEdit
        Me.CreateTableButton = New DevExpress.XtraEditors.SimpleButton
        Me.TableTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl
        Me.ConnectionManagerCombobox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl
        Me.ResetSeedValueCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.DatabaseOptionsGroupbox = New DevExpress.XtraEditors.GroupControl
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OutputColumnName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeedPopupContainerEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeedPopupContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SeedPopupContainer.SuspendLayout()
        CType(Me.SeedVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeedTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SeedRadioGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncrementPopupContainerEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncrementPopupContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.IncrementPopupContainer.SuspendLayout()
        CType(Me.IncrementVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncrementTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncrementRadioGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.CounterOptionRadioGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CycleValueCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MaxValueEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TableTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResetSeedValueCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DatabaseOptionsGroupbox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DatabaseOptionsGroupbox.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(472, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.Location = New System.Drawing.Point(0, 379)
        Me.HelpPanel.Size = New System.Drawing.Size(472, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(-451, 539)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 68)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(106, 13)
        Me.LabelControl1.TabIndex = 21
        Me.LabelControl1.Text = "Output Column Name:"
        '
        'OutputColumnName
        '
        Me.OutputColumnName.Location = New System.Drawing.Point(124, 65)
        Me.OutputColumnName.Name = "OutputColumnName"
        Me.OutputColumnName.Size = New System.Drawing.Size(336, 20)
        Me.OutputColumnName.TabIndex = 22
        Me.OutputColumnName.Tag = "Enter the name of the column that will contain the surrogate key value"
        '
        'SeedLabel
        '
        Me.SeedLabel.Location = New System.Drawing.Point(12, 84)
        Me.SeedLabel.Name = "SeedLabel"
        Me.SeedLabel.Size = New System.Drawing.Size(28, 13)
        Me.SeedLabel.TabIndex = 23
        Me.SeedLabel.Text = "Seed:"
        '
        'SeedPopupContainerEdit
        '
        Me.SeedPopupContainerEdit.Location = New System.Drawing.Point(124, 81)
        Me.SeedPopupContainerEdit.Name = "SeedPopupContainerEdit"
        Me.SeedPopupContainerEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SeedPopupContainerEdit.Properties.CloseOnOuterMouseClick = False
        Me.SeedPopupContainerEdit.Properties.PopupControl = Me.SeedPopupContainer
        Me.SeedPopupContainerEdit.Properties.ShowPopupCloseButton = False
        Me.SeedPopupContainerEdit.Size = New System.Drawing.Size(319, 20)
        Me.SeedPopupContainerEdit.TabIndex = 24
        Me.SeedPopupContainerEdit.Tag = "Enter the seed value (starting point) of the surrogate key value"
        '
        'SeedPopupContainer
        '
        Me.SeedPopupContainer.Controls.Add(Me.SeedVariableComboBox)
        Me.SeedPopupContainer.Controls.Add(Me.SeedPopupCancelButton)
        Me.SeedPopupContainer.Controls.Add(Me.SeedPopupOkButton)
        Me.SeedPopupContainer.Controls.Add(Me.SeedTextbox)
        Me.SeedPopupContainer.Controls.Add(Me.LabelControl5)
        Me.SeedPopupContainer.Controls.Add(Me.SeedRadioGroup)
        Me.SeedPopupContainer.Controls.Add(Me.LabelControl4)
        Me.SeedPopupContainer.Location = New System.Drawing.Point(26, 3)
        Me.SeedPopupContainer.Name = "SeedPopupContainer"
        Me.SeedPopupContainer.Size = New System.Drawing.Size(255, 86)
        Me.SeedPopupContainer.TabIndex = 29
        '
        'SeedVariableComboBox
        '
        Me.SeedVariableComboBox.Location = New System.Drawing.Point(60, 29)
        Me.SeedVariableComboBox.Name = "SeedVariableComboBox"
        Me.SeedVariableComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SeedVariableComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SeedVariableComboBox.Size = New System.Drawing.Size(183, 20)
        Me.SeedVariableComboBox.TabIndex = 31
        '
        'SeedPopupCancelButton
        '
        Me.SeedPopupCancelButton.CausesValidation = False
        Me.SeedPopupCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SeedPopupCancelButton.Location = New System.Drawing.Point(168, 55)
        Me.SeedPopupCancelButton.Name = "SeedPopupCancelButton"
        Me.SeedPopupCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.SeedPopupCancelButton.TabIndex = 30
        Me.SeedPopupCancelButton.Text = "&Cancel"
        '
        'SeedPopupOkButton
        '
        Me.SeedPopupOkButton.Location = New System.Drawing.Point(87, 55)
        Me.SeedPopupOkButton.Name = "SeedPopupOkButton"
        Me.SeedPopupOkButton.Size = New System.Drawing.Size(75, 23)
        Me.SeedPopupOkButton.TabIndex = 29
        Me.SeedPopupOkButton.Text = "&OK"
        '
        'SeedTextbox
        '
        Me.SeedTextbox.Location = New System.Drawing.Point(59, 29)
        Me.SeedTextbox.Name = "SeedTextbox"
        Me.SeedTextbox.Size = New System.Drawing.Size(184, 20)
        Me.SeedTextbox.TabIndex = 3
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(25, 32)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(28, 13)
        Me.LabelControl5.TabIndex = 2
        Me.LabelControl5.Text = "Seed:"
        '
        'SeedRadioGroup
        '
        Me.SeedRadioGroup.CausesValidation = False
        Me.SeedRadioGroup.Location = New System.Drawing.Point(120, 4)
        Me.SeedRadioGroup.Name = "SeedRadioGroup"
        Me.SeedRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.SeedRadioGroup.Properties.Appearance.Options.UseBackColor = True
        Me.SeedRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.SeedRadioGroup.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Text", "Text"), New DevExpress.XtraEditors.Controls.RadioGroupItem("Variable", "Variable")})
        Me.SeedRadioGroup.Size = New System.Drawing.Size(125, 26)
        Me.SeedRadioGroup.TabIndex = 1
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(3, 10)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(86, 13)
        Me.LabelControl4.TabIndex = 0
        Me.LabelControl4.Text = "Seed comes from:"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(12, 110)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl3.TabIndex = 25
        Me.LabelControl3.Text = "Increment:"
        '
        'IncrementPopupContainerEdit
        '
        Me.IncrementPopupContainerEdit.Location = New System.Drawing.Point(124, 107)
        Me.IncrementPopupContainerEdit.Name = "IncrementPopupContainerEdit"
        Me.IncrementPopupContainerEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.IncrementPopupContainerEdit.Properties.CloseOnLostFocus = False
        Me.IncrementPopupContainerEdit.Properties.CloseOnOuterMouseClick = False
        Me.IncrementPopupContainerEdit.Properties.PopupControl = Me.IncrementPopupContainer
        Me.IncrementPopupContainerEdit.Properties.ShowPopupCloseButton = False
        Me.IncrementPopupContainerEdit.Size = New System.Drawing.Size(319, 20)
        Me.IncrementPopupContainerEdit.TabIndex = 26
        Me.IncrementPopupContainerEdit.Tag = "Enter the increment value of the surrogate key"
        '
        'IncrementPopupContainer
        '
        Me.IncrementPopupContainer.Controls.Add(Me.IncrementVariableCombobox)
        Me.IncrementPopupContainer.Controls.Add(Me.IncrementPopupCancelButton)
        Me.IncrementPopupContainer.Controls.Add(Me.IncrementPopupOKButton)
        Me.IncrementPopupContainer.Controls.Add(Me.SeedPopupContainer)
        Me.IncrementPopupContainer.Controls.Add(Me.IncrementTextbox)
        Me.IncrementPopupContainer.Controls.Add(Me.LabelControl6)
        Me.IncrementPopupContainer.Controls.Add(Me.IncrementRadioGroup)
        Me.IncrementPopupContainer.Controls.Add(Me.LabelControl7)
        Me.IncrementPopupContainer.Location = New System.Drawing.Point(110, 71)
        Me.IncrementPopupContainer.Name = "IncrementPopupContainer"
        Me.IncrementPopupContainer.Size = New System.Drawing.Size(255, 86)
        Me.IncrementPopupContainer.TabIndex = 30
        '
        'IncrementVariableCombobox
        '
        Me.IncrementVariableCombobox.Location = New System.Drawing.Point(60, 29)
        Me.IncrementVariableCombobox.Name = "IncrementVariableCombobox"
        Me.IncrementVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.IncrementVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.IncrementVariableCombobox.Size = New System.Drawing.Size(185, 20)
        Me.IncrementVariableCombobox.TabIndex = 31
        '
        'IncrementPopupCancelButton
        '
        Me.IncrementPopupCancelButton.CausesValidation = False
        Me.IncrementPopupCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.IncrementPopupCancelButton.Location = New System.Drawing.Point(176, 55)
        Me.IncrementPopupCancelButton.Name = "IncrementPopupCancelButton"
        Me.IncrementPopupCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.IncrementPopupCancelButton.TabIndex = 30
        Me.IncrementPopupCancelButton.Text = "&Cancel"
        '
        'IncrementPopupOKButton
        '
        Me.IncrementPopupOKButton.Location = New System.Drawing.Point(95, 55)
        Me.IncrementPopupOKButton.Name = "IncrementPopupOKButton"
        Me.IncrementPopupOKButton.Size = New System.Drawing.Size(75, 23)
        Me.IncrementPopupOKButton.TabIndex = 29
        Me.IncrementPopupOKButton.Text = "&OK"
        '
        'IncrementTextbox
        '
        Me.IncrementTextbox.Location = New System.Drawing.Point(59, 29)
        Me.IncrementTextbox.Name = "IncrementTextbox"
        Me.IncrementTextbox.Size = New System.Drawing.Size(186, 20)
        Me.IncrementTextbox.TabIndex = 3
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(3, 32)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl6.TabIndex = 2
        Me.LabelControl6.Text = "Increment:"
        '
        'IncrementRadioGroup
        '
        Me.IncrementRadioGroup.CausesValidation = False
        Me.IncrementRadioGroup.Location = New System.Drawing.Point(120, 3)
        Me.IncrementRadioGroup.Name = "IncrementRadioGroup"
        Me.IncrementRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.IncrementRadioGroup.Properties.Appearance.Options.UseBackColor = True
        Me.IncrementRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.IncrementRadioGroup.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem("Text", "Text"), New DevExpress.XtraEditors.Controls.RadioGroupItem("Variable", "Variable")})
        Me.IncrementRadioGroup.Size = New System.Drawing.Size(125, 26)
        Me.IncrementRadioGroup.TabIndex = 1
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(3, 10)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(111, 13)
        Me.LabelControl7.TabIndex = 0
        Me.LabelControl7.Text = "Increment comes from:"
        '
        'btnCancelButton
        '
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(385, 347)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 28
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Location = New System.Drawing.Point(304, 347)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 27
        Me.SaveButton.Text = "&OK"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.CounterOptionRadioGroup)
        Me.GroupControl1.Controls.Add(Me.CycleValueCheckbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.MaxValueEdit)
        Me.GroupControl1.Controls.Add(Me.SeedPopupContainerEdit)
        Me.GroupControl1.Controls.Add(Me.SeedLabel)
        Me.GroupControl1.Controls.Add(Me.IncrementPopupContainerEdit)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 91)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(448, 162)
        Me.GroupControl1.TabIndex = 31
        Me.GroupControl1.Text = "Counter Options"
        '
        'CounterOptionRadioGroup
        '
        Me.CounterOptionRadioGroup.Location = New System.Drawing.Point(6, 25)
        Me.CounterOptionRadioGroup.Name = "CounterOptionRadioGroup"
        Me.CounterOptionRadioGroup.Properties.Appearance.BackColor = System.Drawing.Color.Transparent
        Me.CounterOptionRadioGroup.Properties.Appearance.Options.UseBackColor = True
        Me.CounterOptionRadioGroup.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.CounterOptionRadioGroup.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "Reset counter after each run"), New DevExpress.XtraEditors.Controls.RadioGroupItem(2, "Save counter to database after each run")})
        Me.CounterOptionRadioGroup.Size = New System.Drawing.Size(437, 50)
        Me.CounterOptionRadioGroup.TabIndex = 0
        '
        'CycleValueCheckbox
        '
        Me.CycleValueCheckbox.Location = New System.Drawing.Point(334, 133)
        Me.CycleValueCheckbox.Name = "CycleValueCheckbox"
        Me.CycleValueCheckbox.Properties.Caption = "Recycle Max Value"
        Me.CycleValueCheckbox.Size = New System.Drawing.Size(109, 18)
        Me.CycleValueCheckbox.TabIndex = 34
        Me.CycleValueCheckbox.Tag = "Check this option if you want the sequence value to be reset to the Seed value wh" & _
            "en the sequence value reaches the Max Value"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 136)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl2.TabIndex = 32
        Me.LabelControl2.Text = "Max Value:"
        '
        'MaxValueEdit
        '
        Me.MaxValueEdit.EditValue = New Decimal(New Integer() {-2147483648, 0, 0, 0})
        Me.MaxValueEdit.Location = New System.Drawing.Point(124, 133)
        Me.MaxValueEdit.Name = "MaxValueEdit"
        Me.MaxValueEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.MaxValueEdit.Size = New System.Drawing.Size(204, 20)
        Me.MaxValueEdit.TabIndex = 33
        Me.MaxValueEdit.Tag = resources.GetString("MaxValueEdit.Tag")
        '
        'CreateTableButton
        '
        Me.CreateTableButton.Enabled = False
        Me.CreateTableButton.Location = New System.Drawing.Point(368, 48)
        Me.CreateTableButton.Name = "CreateTableButton"
        Me.CreateTableButton.Size = New System.Drawing.Size(75, 23)
        Me.CreateTableButton.TabIndex = 28
        Me.CreateTableButton.Text = "Create Table"
        '
        'TableTextbox
        '
        Me.TableTextbox.Enabled = False
        Me.TableTextbox.Location = New System.Drawing.Point(141, 51)
        Me.TableTextbox.Name = "TableTextbox"
        Me.TableTextbox.Size = New System.Drawing.Size(221, 20)
        Me.TableTextbox.TabIndex = 4
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(10, 54)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(127, 13)
        Me.LabelControl9.TabIndex = 3
        Me.LabelControl9.Text = "Table for counter storage:"
        '
        'ConnectionManagerCombobox
        '
        Me.ConnectionManagerCombobox.Enabled = False
        Me.ConnectionManagerCombobox.Location = New System.Drawing.Point(141, 25)
        Me.ConnectionManagerCombobox.Name = "ConnectionManagerCombobox"
        Me.ConnectionManagerCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionManagerCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ConnectionManagerCombobox.Size = New System.Drawing.Size(302, 20)
        Me.ConnectionManagerCombobox.TabIndex = 2
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(10, 28)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(103, 13)
        Me.LabelControl8.TabIndex = 1
        Me.LabelControl8.Text = "Connection Manager:"
        '
        'ResetSeedValueCheckbox
        '
        Me.ResetSeedValueCheckbox.Location = New System.Drawing.Point(10, 353)
        Me.ResetSeedValueCheckbox.Name = "ResetSeedValueCheckbox"
        Me.ResetSeedValueCheckbox.Properties.Caption = "Reset Value To Seed Value After Each Run"
        Me.ResetSeedValueCheckbox.Size = New System.Drawing.Size(285, 18)
        Me.ResetSeedValueCheckbox.TabIndex = 35
        Me.ResetSeedValueCheckbox.Tag = "Check this option if you want to reset the value of surrogate key to the seed val" & _
            "ue below after each run."
        Me.ResetSeedValueCheckbox.Visible = False
        '
        'DatabaseOptionsGroupbox
        '
        Me.DatabaseOptionsGroupbox.Controls.Add(Me.ConnectionManagerCombobox)
        Me.DatabaseOptionsGroupbox.Controls.Add(Me.CreateTableButton)
        Me.DatabaseOptionsGroupbox.Controls.Add(Me.LabelControl8)
        Me.DatabaseOptionsGroupbox.Controls.Add(Me.TableTextbox)
        Me.DatabaseOptionsGroupbox.Controls.Add(Me.LabelControl9)
        Me.DatabaseOptionsGroupbox.Location = New System.Drawing.Point(12, 259)
        Me.DatabaseOptionsGroupbox.Name = "DatabaseOptionsGroupbox"
        Me.DatabaseOptionsGroupbox.Size = New System.Drawing.Size(448, 82)
        Me.DatabaseOptionsGroupbox.TabIndex = 35
        Me.DatabaseOptionsGroupbox.Text = "Database Options"
        '
        'SurrogateKeyTransformForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(472, 453)
        Me.Controls.Add(Me.ResetSeedValueCheckbox)
        Me.Controls.Add(Me.DatabaseOptionsGroupbox)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.IncrementPopupContainer)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.OutputColumnName)
        Me.Controls.Add(Me.LabelControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "SurrogateKeyTransformForm"
        Me.Text = "TF - Surrogate Key Transform"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.OutputColumnName, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.IncrementPopupContainer, 0)
        Me.Controls.SetChildIndex(Me.GroupControl1, 0)
        Me.Controls.SetChildIndex(Me.DatabaseOptionsGroupbox, 0)
        Me.Controls.SetChildIndex(Me.ResetSeedValueCheckbox, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OutputColumnName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeedPopupContainerEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeedPopupContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SeedPopupContainer.ResumeLayout(False)
        Me.SeedPopupContainer.PerformLayout()
        CType(Me.SeedVariableComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeedTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SeedRadioGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncrementPopupContainerEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncrementPopupContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.IncrementPopupContainer.ResumeLayout(False)
        Me.IncrementPopupContainer.PerformLayout()
        CType(Me.IncrementVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncrementTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncrementRadioGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.CounterOptionRadioGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CycleValueCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MaxValueEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TableTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResetSeedValueCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DatabaseOptionsGroupbox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DatabaseOptionsGroupbox.ResumeLayout(False)
        Me.DatabaseOptionsGroupbox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OutputColumnName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SeedLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SeedPopupContainerEdit As DevExpress.XtraEditors.PopupContainerEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IncrementPopupContainerEdit As DevExpress.XtraEditors.PopupContainerEdit
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SeedPopupContainer As DevExpress.XtraEditors.PopupContainerControl
    Friend WithEvents SeedTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SeedRadioGroup As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SeedPopupCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SeedPopupOkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SeedVariableComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents IncrementPopupContainer As DevExpress.XtraEditors.PopupContainerControl
    Friend WithEvents IncrementVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents IncrementPopupCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents IncrementPopupOKButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents IncrementTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IncrementRadioGroup As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CounterOptionRadioGroup As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ConnectionManagerCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CreateTableButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TableTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MaxValueEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents CycleValueCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ResetSeedValueCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DatabaseOptionsGroupbox As DevExpress.XtraEditors.GroupControl
End Class
End Namespace
