Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DynamicData.UI

    Partial Class DynamicDataForm
        Inherits BaseForm

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DynamicDataForm))
            Me.StepsListBox = New DevExpress.XtraEditors.ListBoxControl()
            Me.FlowletPanel = New DevExpress.XtraEditors.PanelControl()
            Me.PackageLocationComboBox = New DevExpress.XtraEditors.LookUpEdit()
            Me.ConnectionManagerCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
            Me.ConnectionManagerLabel = New DevExpress.XtraEditors.LabelControl()
            Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
            Me.ChooseDataFlowTaskLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
            Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
            Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit()
            Me.PasswordLabel = New DevExpress.XtraEditors.LabelControl()
            Me.PackagePathTextbox = New DevExpress.XtraEditors.ButtonEdit()
            Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
            Me.ConnectionManagersPanel = New DevExpress.XtraEditors.PanelControl()
            Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
            Me.ConnectionManagersGridControl = New DevExpress.XtraGrid.GridControl()
            Me.ConnectionManagersGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.GridColumn5 = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.GridColumn6 = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.ConnectionManagerRepositoryCombobox = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
            Me.GridView5 = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.PanelControl3 = New DevExpress.XtraEditors.PanelControl()
            Me.TextEdit1 = New DevExpress.XtraEditors.TextEdit()
            Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
            Me.ButtonEdit1 = New DevExpress.XtraEditors.ButtonEdit()
            Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
            Me.OKButton = New DevExpress.XtraEditors.SimpleButton()
            Me.CancelButton1 = New DevExpress.XtraEditors.SimpleButton()
            Me.MapInputsPanel = New DevExpress.XtraEditors.PanelControl()
            Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
            Me.InputsGridControl = New DevExpress.XtraGrid.GridControl()
            Me.InputsGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.InputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.InputDataTypeColumn = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.InputLength = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.InputPrecision = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.DestinationColumn = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.InputColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
            Me.DestinationColumnsLookupEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
            Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.VariablesPanel = New DevExpress.XtraEditors.PanelControl()
            Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
            Me.VariablesGridControl = New DevExpress.XtraGrid.GridControl()
            Me.VariablesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.FlowletsVariableCombobox = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
            Me.GridView4 = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.MapOutletPanel = New DevExpress.XtraEditors.PanelControl()
            Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
            Me.OutputGridControl = New DevExpress.XtraGrid.GridControl()
            Me.OutputGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
            Me.RepositoryItemLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
            Me.RepositoryItemLookUpEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
            Me.GridView3 = New DevExpress.XtraGrid.Views.Grid.GridView()
            Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
            CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.PanelControl1.SuspendLayout()
            CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.StepsListBox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FlowletPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.FlowletPanel.SuspendLayout()
            CType(Me.PackageLocationComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ChooseDataFlowTaskLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.PackagePathTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ConnectionManagersPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.ConnectionManagersPanel.SuspendLayout()
            CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupControl4.SuspendLayout()
            CType(Me.ConnectionManagersGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ConnectionManagersGridView, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ConnectionManagerRepositoryCombobox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.GridView5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.PanelControl3.SuspendLayout()
            CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ButtonEdit1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.MapInputsPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.MapInputsPanel.SuspendLayout()
            CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupControl1.SuspendLayout()
            CType(Me.InputsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.InputsGridView, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.DestinationColumnsLookupEdit, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.VariablesPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.VariablesPanel.SuspendLayout()
            CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupControl3.SuspendLayout()
            CType(Me.VariablesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.VariablesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FlowletsVariableCombobox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.GridView4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.MapOutletPanel, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.MapOutletPanel.SuspendLayout()
            CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupControl2.SuspendLayout()
            CType(Me.OutputGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.OutputGridView, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.RepositoryItemLookUpEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.GridView3, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'PanelControl1
            '
            Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
            Me.PanelControl1.Appearance.Options.UseBackColor = True
            Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
            Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
            Me.PanelControl1.Size = New System.Drawing.Size(763, 59)
            '
            'TaskNameLabel
            '
            Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
            Me.TaskNameLabel.Appearance.Options.UseFont = True
            '
            'HelpPanel
            '
            Me.HelpPanel.EditionLinkUrl = ""
            Me.HelpPanel.Location = New System.Drawing.Point(0, 489)
            Me.HelpPanel.Size = New System.Drawing.Size(763, 74)
            '
            'IconPictureBox
            '
            Me.IconPictureBox.Location = New System.Drawing.Point(703, 5)
            '
            'StepsListBox
            '
            Me.StepsListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.StepsListBox.Items.AddRange(New Object() {"Choose Package", "Input Columns", "Output Columns", "Variables", "Connection Managers"})
            Me.StepsListBox.Location = New System.Drawing.Point(12, 65)
            Me.StepsListBox.Name = "StepsListBox"
            Me.StepsListBox.Size = New System.Drawing.Size(120, 389)
            Me.StepsListBox.TabIndex = 1
            '
            'FlowletPanel
            '
            Me.FlowletPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.FlowletPanel.Appearance.BackColor = System.Drawing.Color.Transparent
            Me.FlowletPanel.Appearance.Options.UseBackColor = True
            Me.FlowletPanel.Controls.Add(Me.PackageLocationComboBox)
            Me.FlowletPanel.Controls.Add(Me.ConnectionManagerCombobox)
            Me.FlowletPanel.Controls.Add(Me.ConnectionManagerLabel)
            Me.FlowletPanel.Controls.Add(Me.LabelControl5)
            Me.FlowletPanel.Controls.Add(Me.ChooseDataFlowTaskLookupEdit)
            Me.FlowletPanel.Controls.Add(Me.LabelControl4)
            Me.FlowletPanel.Controls.Add(Me.PasswordTextbox)
            Me.FlowletPanel.Controls.Add(Me.PasswordLabel)
            Me.FlowletPanel.Controls.Add(Me.PackagePathTextbox)
            Me.FlowletPanel.Controls.Add(Me.LabelControl1)
            Me.FlowletPanel.Location = New System.Drawing.Point(138, 66)
            Me.FlowletPanel.Name = "FlowletPanel"
            Me.FlowletPanel.Size = New System.Drawing.Size(615, 328)
            Me.FlowletPanel.TabIndex = 2
            '
            'PackageLocationComboBox
            '
            Me.PackageLocationComboBox.Location = New System.Drawing.Point(131, 5)
            Me.PackageLocationComboBox.Name = "PackageLocationComboBox"
            Me.PackageLocationComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.PackageLocationComboBox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
            Me.PackageLocationComboBox.Properties.NullText = ""
            Me.PackageLocationComboBox.Size = New System.Drawing.Size(115, 20)
            Me.PackageLocationComboBox.TabIndex = 41
            '
            'ConnectionManagerCombobox
            '
            Me.ConnectionManagerCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ConnectionManagerCombobox.Enabled = False
            Me.ConnectionManagerCombobox.Location = New System.Drawing.Point(361, 5)
            Me.ConnectionManagerCombobox.Name = "ConnectionManagerCombobox"
            Me.ConnectionManagerCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ConnectionManagerCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
            Me.ConnectionManagerCombobox.Properties.Items.AddRange(New Object() {"Server", "File System"})
            Me.ConnectionManagerCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            Me.ConnectionManagerCombobox.Size = New System.Drawing.Size(249, 20)
            Me.ConnectionManagerCombobox.TabIndex = 40
            '
            'ConnectionManagerLabel
            '
            Me.ConnectionManagerLabel.Enabled = False
            Me.ConnectionManagerLabel.Location = New System.Drawing.Point(252, 8)
            Me.ConnectionManagerLabel.Name = "ConnectionManagerLabel"
            Me.ConnectionManagerLabel.Size = New System.Drawing.Size(103, 13)
            Me.ConnectionManagerLabel.TabIndex = 39
            Me.ConnectionManagerLabel.Text = "Connection Manager:"
            '
            'LabelControl5
            '
            Me.LabelControl5.Location = New System.Drawing.Point(12, 8)
            Me.LabelControl5.Name = "LabelControl5"
            Me.LabelControl5.Size = New System.Drawing.Size(113, 13)
            Me.LabelControl5.TabIndex = 38
            Me.LabelControl5.Text = "Child Package Location:"
            '
            'ChooseDataFlowTaskLookupEdit
            '
            Me.ChooseDataFlowTaskLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ChooseDataFlowTaskLookupEdit.Enabled = False
            Me.ChooseDataFlowTaskLookupEdit.Location = New System.Drawing.Point(131, 83)
            Me.ChooseDataFlowTaskLookupEdit.Name = "ChooseDataFlowTaskLookupEdit"
            Me.ChooseDataFlowTaskLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ChooseDataFlowTaskLookupEdit.Properties.NullText = "<Choose Data Flow Task>"
            Me.ChooseDataFlowTaskLookupEdit.Size = New System.Drawing.Size(480, 20)
            Me.ChooseDataFlowTaskLookupEdit.TabIndex = 37
            '
            'LabelControl4
            '
            Me.LabelControl4.Location = New System.Drawing.Point(9, 86)
            Me.LabelControl4.Name = "LabelControl4"
            Me.LabelControl4.Size = New System.Drawing.Size(116, 13)
            Me.LabelControl4.TabIndex = 36
            Me.LabelControl4.Text = "Choose Data Flow Task:"
            '
            'PasswordTextbox
            '
            Me.PasswordTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PasswordTextbox.Location = New System.Drawing.Point(131, 57)
            Me.PasswordTextbox.Name = "PasswordTextbox"
            Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
            Me.PasswordTextbox.Size = New System.Drawing.Size(479, 20)
            Me.PasswordTextbox.TabIndex = 35
            '
            'PasswordLabel
            '
            Me.PasswordLabel.Location = New System.Drawing.Point(32, 60)
            Me.PasswordLabel.Name = "PasswordLabel"
            Me.PasswordLabel.Size = New System.Drawing.Size(93, 13)
            Me.PasswordLabel.TabIndex = 34
            Me.PasswordLabel.Text = "Package Password:"
            '
            'PackagePathTextbox
            '
            Me.PackagePathTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PackagePathTextbox.Location = New System.Drawing.Point(131, 31)
            Me.PackagePathTextbox.Name = "PackagePathTextbox"
            Me.PackagePathTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
            Me.PackagePathTextbox.Size = New System.Drawing.Size(479, 20)
            Me.PackagePathTextbox.TabIndex = 1
            '
            'LabelControl1
            '
            Me.LabelControl1.Location = New System.Drawing.Point(5, 31)
            Me.LabelControl1.Name = "LabelControl1"
            Me.LabelControl1.Size = New System.Drawing.Size(121, 13)
            Me.LabelControl1.TabIndex = 0
            Me.LabelControl1.Text = "Choose Nugget Package:"
            '
            'ConnectionManagersPanel
            '
            Me.ConnectionManagersPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ConnectionManagersPanel.Appearance.BackColor = System.Drawing.Color.Transparent
            Me.ConnectionManagersPanel.Appearance.Options.UseBackColor = True
            Me.ConnectionManagersPanel.Controls.Add(Me.GroupControl4)
            Me.ConnectionManagersPanel.Controls.Add(Me.PanelControl3)
            Me.ConnectionManagersPanel.Location = New System.Drawing.Point(138, 66)
            Me.ConnectionManagersPanel.Name = "ConnectionManagersPanel"
            Me.ConnectionManagersPanel.Size = New System.Drawing.Size(615, 328)
            Me.ConnectionManagersPanel.TabIndex = 39
            '
            'GroupControl4
            '
            Me.GroupControl4.Controls.Add(Me.ConnectionManagersGridControl)
            Me.GroupControl4.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupControl4.Location = New System.Drawing.Point(2, 2)
            Me.GroupControl4.Name = "GroupControl4"
            Me.GroupControl4.Size = New System.Drawing.Size(611, 324)
            Me.GroupControl4.TabIndex = 6
            Me.GroupControl4.Text = "Map Connection Managers In Nugget Package"
            '
            'ConnectionManagersGridControl
            '
            Me.ConnectionManagersGridControl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.ConnectionManagersGridControl.Location = New System.Drawing.Point(2, 22)
            Me.ConnectionManagersGridControl.MainView = Me.ConnectionManagersGridView
            Me.ConnectionManagersGridControl.Name = "ConnectionManagersGridControl"
            Me.ConnectionManagersGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ConnectionManagerRepositoryCombobox})
            Me.ConnectionManagersGridControl.Size = New System.Drawing.Size(607, 300)
            Me.ConnectionManagersGridControl.TabIndex = 0
            Me.ConnectionManagersGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ConnectionManagersGridView, Me.GridView5})
            '
            'ConnectionManagersGridView
            '
            Me.ConnectionManagersGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn5, Me.GridColumn6})
            Me.ConnectionManagersGridView.GridControl = Me.ConnectionManagersGridControl
            Me.ConnectionManagersGridView.Name = "ConnectionManagersGridView"
            Me.ConnectionManagersGridView.OptionsCustomization.AllowColumnMoving = False
            Me.ConnectionManagersGridView.OptionsCustomization.AllowFilter = False
            Me.ConnectionManagersGridView.OptionsCustomization.AllowGroup = False
            Me.ConnectionManagersGridView.OptionsView.ShowGroupPanel = False
            Me.ConnectionManagersGridView.OptionsView.ShowIndicator = False
            '
            'GridColumn5
            '
            Me.GridColumn5.Caption = "Source Connection Manager"
            Me.GridColumn5.FieldName = "SourceObject"
            Me.GridColumn5.Name = "GridColumn5"
            Me.GridColumn5.OptionsColumn.ReadOnly = True
            Me.GridColumn5.Visible = True
            Me.GridColumn5.VisibleIndex = 0
            Me.GridColumn5.Width = 278
            '
            'GridColumn6
            '
            Me.GridColumn6.Caption = "Nugget Connection Manager"
            Me.GridColumn6.ColumnEdit = Me.ConnectionManagerRepositoryCombobox
            Me.GridColumn6.FieldName = "TargetObject"
            Me.GridColumn6.Name = "GridColumn6"
            Me.GridColumn6.Visible = True
            Me.GridColumn6.VisibleIndex = 1
            Me.GridColumn6.Width = 313
            '
            'ConnectionManagerRepositoryCombobox
            '
            Me.ConnectionManagerRepositoryCombobox.AutoHeight = False
            Me.ConnectionManagerRepositoryCombobox.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.ConnectionManagerRepositoryCombobox.Name = "ConnectionManagerRepositoryCombobox"
            Me.ConnectionManagerRepositoryCombobox.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            '
            'GridView5
            '
            Me.GridView5.GridControl = Me.ConnectionManagersGridControl
            Me.GridView5.Name = "GridView5"
            '
            'PanelControl3
            '
            Me.PanelControl3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.PanelControl3.Appearance.BackColor = System.Drawing.Color.Transparent
            Me.PanelControl3.Appearance.Options.UseBackColor = True
            Me.PanelControl3.Controls.Add(Me.TextEdit1)
            Me.PanelControl3.Controls.Add(Me.LabelControl2)
            Me.PanelControl3.Controls.Add(Me.ButtonEdit1)
            Me.PanelControl3.Controls.Add(Me.LabelControl3)
            Me.PanelControl3.Location = New System.Drawing.Point(0, 0)
            Me.PanelControl3.Name = "PanelControl3"
            Me.PanelControl3.Size = New System.Drawing.Size(615, 328)
            Me.PanelControl3.TabIndex = 2
            '
            'TextEdit1
            '
            Me.TextEdit1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.TextEdit1.Location = New System.Drawing.Point(131, 31)
            Me.TextEdit1.Name = "TextEdit1"
            Me.TextEdit1.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
            Me.TextEdit1.Size = New System.Drawing.Size(479, 20)
            Me.TextEdit1.TabIndex = 35
            '
            'LabelControl2
            '
            Me.LabelControl2.Location = New System.Drawing.Point(32, 34)
            Me.LabelControl2.Name = "LabelControl2"
            Me.LabelControl2.Size = New System.Drawing.Size(93, 13)
            Me.LabelControl2.TabIndex = 34
            Me.LabelControl2.Text = "Package Password:"
            '
            'ButtonEdit1
            '
            Me.ButtonEdit1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.ButtonEdit1.Location = New System.Drawing.Point(131, 5)
            Me.ButtonEdit1.Name = "ButtonEdit1"
            Me.ButtonEdit1.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
            Me.ButtonEdit1.Size = New System.Drawing.Size(479, 20)
            Me.ButtonEdit1.TabIndex = 1
            '
            'LabelControl3
            '
            Me.LabelControl3.Location = New System.Drawing.Point(5, 5)
            Me.LabelControl3.Name = "LabelControl3"
            Me.LabelControl3.Size = New System.Drawing.Size(121, 13)
            Me.LabelControl3.TabIndex = 0
            Me.LabelControl3.Text = "Choose Nugget Package:"
            '
            'OKButton
            '
            Me.OKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.OKButton.Location = New System.Drawing.Point(597, 460)
            Me.OKButton.Name = "OKButton"
            Me.OKButton.Size = New System.Drawing.Size(75, 23)
            Me.OKButton.TabIndex = 3
            Me.OKButton.Text = "&OK"
            '
            'CancelButton1
            '
            Me.CancelButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.CancelButton1.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.CancelButton1.Location = New System.Drawing.Point(678, 460)
            Me.CancelButton1.Name = "CancelButton1"
            Me.CancelButton1.Size = New System.Drawing.Size(75, 23)
            Me.CancelButton1.TabIndex = 4
            Me.CancelButton1.Text = "&Cancel"
            '
            'MapInputsPanel
            '
            Me.MapInputsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.MapInputsPanel.Appearance.BackColor = System.Drawing.Color.Transparent
            Me.MapInputsPanel.Appearance.Options.UseBackColor = True
            Me.MapInputsPanel.Controls.Add(Me.GroupControl1)
            Me.MapInputsPanel.Location = New System.Drawing.Point(138, 66)
            Me.MapInputsPanel.Name = "MapInputsPanel"
            Me.MapInputsPanel.Size = New System.Drawing.Size(615, 328)
            Me.MapInputsPanel.TabIndex = 36
            '
            'GroupControl1
            '
            Me.GroupControl1.Controls.Add(Me.InputsGridControl)
            Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupControl1.Location = New System.Drawing.Point(2, 2)
            Me.GroupControl1.Name = "GroupControl1"
            Me.GroupControl1.Size = New System.Drawing.Size(611, 324)
            Me.GroupControl1.TabIndex = 6
            Me.GroupControl1.Text = "Map Input Columns To Nugget"
            '
            'InputsGridControl
            '
            Me.InputsGridControl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.InputsGridControl.Location = New System.Drawing.Point(2, 22)
            Me.InputsGridControl.MainView = Me.InputsGridView
            Me.InputsGridControl.Name = "InputsGridControl"
            Me.InputsGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.InputColumnsLookupEdit, Me.DestinationColumnsLookupEdit})
            Me.InputsGridControl.Size = New System.Drawing.Size(607, 300)
            Me.InputsGridControl.TabIndex = 0
            Me.InputsGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.InputsGridView, Me.GridView2})
            '
            'InputsGridView
            '
            Me.InputsGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.InputColumn, Me.InputDataTypeColumn, Me.InputLength, Me.InputPrecision, Me.DestinationColumn})
            Me.InputsGridView.GridControl = Me.InputsGridControl
            Me.InputsGridView.Name = "InputsGridView"
            Me.InputsGridView.OptionsCustomization.AllowColumnMoving = False
            Me.InputsGridView.OptionsCustomization.AllowFilter = False
            Me.InputsGridView.OptionsCustomization.AllowGroup = False
            Me.InputsGridView.OptionsCustomization.AllowQuickHideColumns = False
            Me.InputsGridView.OptionsView.ShowGroupPanel = False
            Me.InputsGridView.OptionsView.ShowIndicator = False
            '
            'InputColumn
            '
            Me.InputColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
            Me.InputColumn.AppearanceHeader.Options.UseFont = True
            Me.InputColumn.Caption = "Input Column"
            Me.InputColumn.FieldName = "InputColumnName"
            Me.InputColumn.Name = "InputColumn"
            Me.InputColumn.Visible = True
            Me.InputColumn.VisibleIndex = 0
            Me.InputColumn.Width = 200
            '
            'InputDataTypeColumn
            '
            Me.InputDataTypeColumn.Caption = "Data Type"
            Me.InputDataTypeColumn.FieldName = "InputDataType"
            Me.InputDataTypeColumn.Name = "InputDataTypeColumn"
            Me.InputDataTypeColumn.Visible = True
            Me.InputDataTypeColumn.VisibleIndex = 1
            Me.InputDataTypeColumn.Width = 80
            '
            'InputLength
            '
            Me.InputLength.Caption = "Length"
            Me.InputLength.FieldName = "InputLength"
            Me.InputLength.Name = "InputLength"
            Me.InputLength.Visible = True
            Me.InputLength.VisibleIndex = 2
            Me.InputLength.Width = 80
            '
            'InputPrecision
            '
            Me.InputPrecision.Caption = "Precision"
            Me.InputPrecision.FieldName = "InputPrecision"
            Me.InputPrecision.Name = "InputPrecision"
            Me.InputPrecision.Visible = True
            Me.InputPrecision.VisibleIndex = 3
            Me.InputPrecision.Width = 80
            '
            'DestinationColumn
            '
            Me.DestinationColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
            Me.DestinationColumn.AppearanceHeader.Options.UseFont = True
            Me.DestinationColumn.Caption = "Nugget Column"
            Me.DestinationColumn.ColumnEdit = Me.InputColumnsLookupEdit
            Me.DestinationColumn.FieldName = "ExternalColumnIdentifer"
            Me.DestinationColumn.Name = "DestinationColumn"
            Me.DestinationColumn.Visible = True
            Me.DestinationColumn.VisibleIndex = 4
            Me.DestinationColumn.Width = 200
            '
            'InputColumnsLookupEdit
            '
            Me.InputColumnsLookupEdit.AutoHeight = False
            Me.InputColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.InputColumnsLookupEdit.Name = "InputColumnsLookupEdit"
            Me.InputColumnsLookupEdit.NullText = "<ignore>"
            '
            'DestinationColumnsLookupEdit
            '
            Me.DestinationColumnsLookupEdit.AutoHeight = False
            Me.DestinationColumnsLookupEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.DestinationColumnsLookupEdit.Name = "DestinationColumnsLookupEdit"
            '
            'GridView2
            '
            Me.GridView2.GridControl = Me.InputsGridControl
            Me.GridView2.Name = "GridView2"
            '
            'VariablesPanel
            '
            Me.VariablesPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.VariablesPanel.Appearance.BackColor = System.Drawing.Color.Transparent
            Me.VariablesPanel.Appearance.Options.UseBackColor = True
            Me.VariablesPanel.Controls.Add(Me.GroupControl3)
            Me.VariablesPanel.Location = New System.Drawing.Point(138, 66)
            Me.VariablesPanel.Name = "VariablesPanel"
            Me.VariablesPanel.Size = New System.Drawing.Size(615, 328)
            Me.VariablesPanel.TabIndex = 38
            '
            'GroupControl3
            '
            Me.GroupControl3.Controls.Add(Me.VariablesGridControl)
            Me.GroupControl3.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupControl3.Location = New System.Drawing.Point(2, 2)
            Me.GroupControl3.Name = "GroupControl3"
            Me.GroupControl3.Size = New System.Drawing.Size(611, 324)
            Me.GroupControl3.TabIndex = 6
            Me.GroupControl3.Text = "Map Variables In Nugget Package"
            '
            'VariablesGridControl
            '
            Me.VariablesGridControl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.VariablesGridControl.Location = New System.Drawing.Point(2, 22)
            Me.VariablesGridControl.MainView = Me.VariablesGridView
            Me.VariablesGridControl.Name = "VariablesGridControl"
            Me.VariablesGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.FlowletsVariableCombobox})
            Me.VariablesGridControl.Size = New System.Drawing.Size(607, 300)
            Me.VariablesGridControl.TabIndex = 0
            Me.VariablesGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.VariablesGridView, Me.GridView4})
            '
            'VariablesGridView
            '
            Me.VariablesGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn3, Me.GridColumn4})
            Me.VariablesGridView.GridControl = Me.VariablesGridControl
            Me.VariablesGridView.Name = "VariablesGridView"
            Me.VariablesGridView.OptionsCustomization.AllowColumnMoving = False
            Me.VariablesGridView.OptionsCustomization.AllowFilter = False
            Me.VariablesGridView.OptionsCustomization.AllowGroup = False
            Me.VariablesGridView.OptionsCustomization.AllowRowSizing = True
            Me.VariablesGridView.OptionsFilter.AllowFilterEditor = False
            Me.VariablesGridView.OptionsView.ShowGroupPanel = False
            Me.VariablesGridView.OptionsView.ShowIndicator = False
            '
            'GridColumn3
            '
            Me.GridColumn3.Caption = "Source Variable"
            Me.GridColumn3.FieldName = "SourceObject"
            Me.GridColumn3.Name = "GridColumn3"
            Me.GridColumn3.OptionsColumn.ReadOnly = True
            Me.GridColumn3.Visible = True
            Me.GridColumn3.VisibleIndex = 0
            Me.GridColumn3.Width = 278
            '
            'GridColumn4
            '
            Me.GridColumn4.Caption = "Nugget Variable"
            Me.GridColumn4.ColumnEdit = Me.FlowletsVariableCombobox
            Me.GridColumn4.FieldName = "TargetObject"
            Me.GridColumn4.Name = "GridColumn4"
            Me.GridColumn4.Visible = True
            Me.GridColumn4.VisibleIndex = 1
            Me.GridColumn4.Width = 313
            '
            'FlowletsVariableCombobox
            '
            Me.FlowletsVariableCombobox.AutoHeight = False
            Me.FlowletsVariableCombobox.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.FlowletsVariableCombobox.Name = "FlowletsVariableCombobox"
            Me.FlowletsVariableCombobox.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
            '
            'GridView4
            '
            Me.GridView4.GridControl = Me.VariablesGridControl
            Me.GridView4.Name = "GridView4"
            '
            'MapOutletPanel
            '
            Me.MapOutletPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.MapOutletPanel.Appearance.BackColor = System.Drawing.Color.Transparent
            Me.MapOutletPanel.Appearance.Options.UseBackColor = True
            Me.MapOutletPanel.Controls.Add(Me.GroupControl2)
            Me.MapOutletPanel.Location = New System.Drawing.Point(138, 66)
            Me.MapOutletPanel.Name = "MapOutletPanel"
            Me.MapOutletPanel.Size = New System.Drawing.Size(615, 328)
            Me.MapOutletPanel.TabIndex = 37
            '
            'GroupControl2
            '
            Me.GroupControl2.Controls.Add(Me.OutputGridControl)
            Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
            Me.GroupControl2.Location = New System.Drawing.Point(2, 2)
            Me.GroupControl2.Name = "GroupControl2"
            Me.GroupControl2.Size = New System.Drawing.Size(611, 324)
            Me.GroupControl2.TabIndex = 6
            Me.GroupControl2.Text = "Output Columns From Nugget"
            '
            'OutputGridControl
            '
            Me.OutputGridControl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.OutputGridControl.Location = New System.Drawing.Point(2, 22)
            Me.OutputGridControl.MainView = Me.OutputGridView
            Me.OutputGridControl.Name = "OutputGridControl"
            Me.OutputGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemLookUpEdit1, Me.RepositoryItemLookUpEdit2})
            Me.OutputGridControl.Size = New System.Drawing.Size(607, 300)
            Me.OutputGridControl.TabIndex = 0
            Me.OutputGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.OutputGridView, Me.GridView3})
            '
            'OutputGridView
            '
            Me.OutputGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2})
            Me.OutputGridView.GridControl = Me.OutputGridControl
            Me.OutputGridView.Name = "OutputGridView"
            Me.OutputGridView.OptionsCustomization.AllowColumnMoving = False
            Me.OutputGridView.OptionsCustomization.AllowFilter = False
            Me.OutputGridView.OptionsCustomization.AllowGroup = False
            Me.OutputGridView.OptionsCustomization.AllowQuickHideColumns = False
            Me.OutputGridView.OptionsView.ShowGroupPanel = False
            Me.OutputGridView.OptionsView.ShowIndicator = False
            '
            'GridColumn1
            '
            Me.GridColumn1.Caption = "Output Column"
            Me.GridColumn1.FieldName = "SourceObject"
            Me.GridColumn1.Name = "GridColumn1"
            Me.GridColumn1.Visible = True
            Me.GridColumn1.VisibleIndex = 0
            Me.GridColumn1.Width = 278
            '
            'GridColumn2
            '
            Me.GridColumn2.Caption = "Column Alias"
            Me.GridColumn2.FieldName = "TargetObject"
            Me.GridColumn2.Name = "GridColumn2"
            Me.GridColumn2.Visible = True
            Me.GridColumn2.VisibleIndex = 1
            Me.GridColumn2.Width = 313
            '
            'RepositoryItemLookUpEdit1
            '
            Me.RepositoryItemLookUpEdit1.AutoHeight = False
            Me.RepositoryItemLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.RepositoryItemLookUpEdit1.Name = "RepositoryItemLookUpEdit1"
            '
            'RepositoryItemLookUpEdit2
            '
            Me.RepositoryItemLookUpEdit2.AutoHeight = False
            Me.RepositoryItemLookUpEdit2.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            Me.RepositoryItemLookUpEdit2.Name = "RepositoryItemLookUpEdit2"
            '
            'GridView3
            '
            Me.GridView3.GridControl = Me.OutputGridControl
            Me.GridView3.Name = "GridView3"
            '
            'DescriptionLabel
            '
            Me.DescriptionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.DescriptionLabel.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.DescriptionLabel.Appearance.Options.UseBackColor = True
            Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
            Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
            Me.DescriptionLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
            Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
            Me.DescriptionLabel.Location = New System.Drawing.Point(139, 400)
            Me.DescriptionLabel.Name = "DescriptionLabel"
            Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(3)
            Me.DescriptionLabel.Size = New System.Drawing.Size(612, 54)
            Me.DescriptionLabel.TabIndex = 40
            Me.DescriptionLabel.Text = resources.GetString("DescriptionLabel.Text")
            '
            'DynamicDataForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(763, 563)
            Me.Controls.Add(Me.DescriptionLabel)
            Me.Controls.Add(Me.FlowletPanel)
            Me.Controls.Add(Me.VariablesPanel)
            Me.Controls.Add(Me.MapOutletPanel)
            Me.Controls.Add(Me.StepsListBox)
            Me.Controls.Add(Me.CancelButton1)
            Me.Controls.Add(Me.OKButton)
            Me.Controls.Add(Me.ConnectionManagersPanel)
            Me.Controls.Add(Me.MapInputsPanel)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Name = "DynamicDataForm"
            Me.Text = "TF Data Flow Nugget Transform"
            Me.Controls.SetChildIndex(Me.MapInputsPanel, 0)
            Me.Controls.SetChildIndex(Me.ConnectionManagersPanel, 0)
            Me.Controls.SetChildIndex(Me.OKButton, 0)
            Me.Controls.SetChildIndex(Me.CancelButton1, 0)
            Me.Controls.SetChildIndex(Me.StepsListBox, 0)
            Me.Controls.SetChildIndex(Me.MapOutletPanel, 0)
            Me.Controls.SetChildIndex(Me.HelpPanel, 0)
            Me.Controls.SetChildIndex(Me.PanelControl1, 0)
            Me.Controls.SetChildIndex(Me.VariablesPanel, 0)
            Me.Controls.SetChildIndex(Me.FlowletPanel, 0)
            Me.Controls.SetChildIndex(Me.DescriptionLabel, 0)
            CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.PanelControl1.ResumeLayout(False)
            Me.PanelControl1.PerformLayout()
            CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.StepsListBox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FlowletPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.FlowletPanel.ResumeLayout(False)
            Me.FlowletPanel.PerformLayout()
            CType(Me.PackageLocationComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ChooseDataFlowTaskLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.PackagePathTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ConnectionManagersPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ConnectionManagersPanel.ResumeLayout(False)
            CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupControl4.ResumeLayout(False)
            CType(Me.ConnectionManagersGridControl, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ConnectionManagersGridView, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ConnectionManagerRepositoryCombobox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.GridView5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.PanelControl3, System.ComponentModel.ISupportInitialize).EndInit()
            Me.PanelControl3.ResumeLayout(False)
            Me.PanelControl3.PerformLayout()
            CType(Me.TextEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ButtonEdit1.Properties, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.MapInputsPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.MapInputsPanel.ResumeLayout(False)
            CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupControl1.ResumeLayout(False)
            CType(Me.InputsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.InputsGridView, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.InputColumnsLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.DestinationColumnsLookupEdit, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.VariablesPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.VariablesPanel.ResumeLayout(False)
            CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupControl3.ResumeLayout(False)
            CType(Me.VariablesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.VariablesGridView, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FlowletsVariableCombobox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.GridView4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.MapOutletPanel, System.ComponentModel.ISupportInitialize).EndInit()
            Me.MapOutletPanel.ResumeLayout(False)
            CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupControl2.ResumeLayout(False)
            CType(Me.OutputGridControl, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.OutputGridView, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.RepositoryItemLookUpEdit2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.GridView3, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
