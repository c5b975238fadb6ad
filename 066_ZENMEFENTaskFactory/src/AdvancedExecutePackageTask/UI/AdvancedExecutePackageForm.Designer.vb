Imports DevExpress.XtraEditors

Namespace AdvancedExecutePackageTask.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvancedExecutePackageForm
#Region "Windows Form Designer generated code"

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private components As System.ComponentModel.IContainer = Nothing
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdvancedExecutePackageForm))
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.PackagePathTextbox = New DevExpress.XtraEditors.ButtonEdit()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.MappingDirectionLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.DeleteMappingButton = New DevExpress.XtraEditors.SimpleButton()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TargetVariableColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SourceVariableColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MappingDirectionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.AddMappingButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SourcePackageVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TargetPackageVariableCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.DeleteConnectionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AddConnectionButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SourceConnectionCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TargetConnectionCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl2 = New DevExpress.XtraGrid.GridControl()
        Me.GridView2 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SimpleButton2 = New DevExpress.XtraEditors.SimpleButton()
        Me.OkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ConnectionManagerCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ConnectionManagerLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PackageLocationComboBox = New DevExpress.XtraEditors.LookUpEdit()
        Me.ExpressionsButton = New DevExpress.XtraEditors.SimpleButton()
        Me.PasswordLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PasswordTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.CatalogEnvironmentLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CatalogEnvironmentCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CatalogExecutionModeLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.ExecutionModeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.RunIn32BitCheckbox = New DevExpress.XtraEditors.CheckEdit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PackagePathTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.MappingDirectionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SourcePackageVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TargetPackageVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.SourceConnectionCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TargetConnectionCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PackageLocationComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CatalogEnvironmentCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CatalogExecutionModeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RunIn32BitCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(761, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 527)
        Me.HelpPanel.Size = New System.Drawing.Size(761, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(3399, 5)
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(12, 65)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(113, 13)
        Me.LabelControl1.TabIndex = 21
        Me.LabelControl1.Text = "Child Package Location:"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(12, 91)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl2.TabIndex = 22
        Me.LabelControl2.Text = "Child Package Path:"
        '
        'PackagePathTextbox
        '
        Me.PackagePathTextbox.Location = New System.Drawing.Point(131, 88)
        Me.PackagePathTextbox.Name = "PackagePathTextbox"
        Me.PackagePathTextbox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.PackagePathTextbox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.PackagePathTextbox.Size = New System.Drawing.Size(239, 20)
        Me.PackagePathTextbox.TabIndex = 24
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 142)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(739, 333)
        Me.XtraTabControl1.TabIndex = 25
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.MappingDirectionLookupEdit)
        Me.XtraTabPage1.Controls.Add(Me.DeleteMappingButton)
        Me.XtraTabPage1.Controls.Add(Me.GridControl1)
        Me.XtraTabPage1.Controls.Add(Me.AddMappingButton)
        Me.XtraTabPage1.Controls.Add(Me.SourcePackageVariableCombobox)
        Me.XtraTabPage1.Controls.Add(Me.TargetPackageVariableCombobox)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl5)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl4)
        Me.XtraTabPage1.Controls.Add(Me.LabelControl3)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(732, 305)
        Me.XtraTabPage1.Text = "Variable Mappings"
        '
        'MappingDirectionLookupEdit
        '
        Me.MappingDirectionLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MappingDirectionLookupEdit.Enabled = False
        Me.MappingDirectionLookupEdit.Location = New System.Drawing.Point(117, 9)
        Me.MappingDirectionLookupEdit.Name = "MappingDirectionLookupEdit"
        Me.MappingDirectionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MappingDirectionLookupEdit.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.MappingDirectionLookupEdit.Properties.NullText = ""
        Me.MappingDirectionLookupEdit.Size = New System.Drawing.Size(499, 20)
        Me.MappingDirectionLookupEdit.TabIndex = 32
        '
        'DeleteMappingButton
        '
        Me.DeleteMappingButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteMappingButton.Location = New System.Drawing.Point(673, 279)
        Me.DeleteMappingButton.Name = "DeleteMappingButton"
        Me.DeleteMappingButton.Size = New System.Drawing.Size(56, 23)
        Me.DeleteMappingButton.TabIndex = 29
        Me.DeleteMappingButton.Text = "Delete"
        '
        'GridControl1
        '
        Me.GridControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl1.Location = New System.Drawing.Point(3, 61)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Size = New System.Drawing.Size(726, 212)
        Me.GridControl1.TabIndex = 28
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TargetVariableColumn, Me.SourceVariableColumn, Me.MappingDirectionColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsView.ShowGroupPanel = False
        '
        'TargetVariableColumn
        '
        Me.TargetVariableColumn.Caption = "Child Variable"
        Me.TargetVariableColumn.FieldName = "TargetObject"
        Me.TargetVariableColumn.Name = "TargetVariableColumn"
        Me.TargetVariableColumn.OptionsColumn.AllowEdit = False
        Me.TargetVariableColumn.Visible = True
        Me.TargetVariableColumn.VisibleIndex = 0
        '
        'SourceVariableColumn
        '
        Me.SourceVariableColumn.Caption = "Parent Variable"
        Me.SourceVariableColumn.FieldName = "SourceObject"
        Me.SourceVariableColumn.Name = "SourceVariableColumn"
        Me.SourceVariableColumn.OptionsColumn.AllowEdit = False
        Me.SourceVariableColumn.Visible = True
        Me.SourceVariableColumn.VisibleIndex = 1
        '
        'MappingDirectionColumn
        '
        Me.MappingDirectionColumn.AppearanceCell.Options.UseTextOptions = True
        Me.MappingDirectionColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.MappingDirectionColumn.Caption = "Assignment Direction"
        Me.MappingDirectionColumn.FieldName = "MappingDirectionText"
        Me.MappingDirectionColumn.Name = "MappingDirectionColumn"
        Me.MappingDirectionColumn.OptionsColumn.AllowEdit = False
        Me.MappingDirectionColumn.Visible = True
        Me.MappingDirectionColumn.VisibleIndex = 2
        '
        'AddMappingButton
        '
        Me.AddMappingButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddMappingButton.Location = New System.Drawing.Point(622, 8)
        Me.AddMappingButton.Name = "AddMappingButton"
        Me.AddMappingButton.Size = New System.Drawing.Size(97, 47)
        Me.AddMappingButton.TabIndex = 27
        Me.AddMappingButton.Text = "Add Mapping"
        '
        'SourcePackageVariableCombobox
        '
        Me.SourcePackageVariableCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SourcePackageVariableCombobox.Enabled = False
        Me.SourcePackageVariableCombobox.Location = New System.Drawing.Point(413, 35)
        Me.SourcePackageVariableCombobox.Name = "SourcePackageVariableCombobox"
        Me.SourcePackageVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SourcePackageVariableCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.SourcePackageVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SourcePackageVariableCombobox.Size = New System.Drawing.Size(203, 20)
        Me.SourcePackageVariableCombobox.TabIndex = 25
        '
        'TargetPackageVariableCombobox
        '
        Me.TargetPackageVariableCombobox.Enabled = False
        Me.TargetPackageVariableCombobox.Location = New System.Drawing.Point(117, 35)
        Me.TargetPackageVariableCombobox.Name = "TargetPackageVariableCombobox"
        Me.TargetPackageVariableCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TargetPackageVariableCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.TargetPackageVariableCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TargetPackageVariableCombobox.Size = New System.Drawing.Size(169, 20)
        Me.TargetPackageVariableCombobox.TabIndex = 24
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(3, 12)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(104, 13)
        Me.LabelControl5.TabIndex = 2
        Me.LabelControl5.Text = "Assignment Direction:"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(292, 38)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(120, 13)
        Me.LabelControl4.TabIndex = 1
        Me.LabelControl4.Text = "Parent Package Variable:"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(3, 38)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(111, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "Child Package Variable:"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.DeleteConnectionButton)
        Me.XtraTabPage2.Controls.Add(Me.AddConnectionButton)
        Me.XtraTabPage2.Controls.Add(Me.SourceConnectionCombobox)
        Me.XtraTabPage2.Controls.Add(Me.TargetConnectionCombobox)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl6)
        Me.XtraTabPage2.Controls.Add(Me.LabelControl7)
        Me.XtraTabPage2.Controls.Add(Me.GridControl2)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.PageVisible = False
        Me.XtraTabPage2.Size = New System.Drawing.Size(732, 305)
        Me.XtraTabPage2.Text = "Connection Manager Mappings"
        '
        'DeleteConnectionButton
        '
        Me.DeleteConnectionButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteConnectionButton.Location = New System.Drawing.Point(636, 298)
        Me.DeleteConnectionButton.Name = "DeleteConnectionButton"
        Me.DeleteConnectionButton.Size = New System.Drawing.Size(56, 23)
        Me.DeleteConnectionButton.TabIndex = 35
        Me.DeleteConnectionButton.Text = "Delete"
        '
        'AddConnectionButton
        '
        Me.AddConnectionButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AddConnectionButton.Location = New System.Drawing.Point(631, 19)
        Me.AddConnectionButton.Name = "AddConnectionButton"
        Me.AddConnectionButton.Size = New System.Drawing.Size(56, 23)
        Me.AddConnectionButton.TabIndex = 34
        Me.AddConnectionButton.Text = "Add"
        '
        'SourceConnectionCombobox
        '
        Me.SourceConnectionCombobox.Location = New System.Drawing.Point(3, 22)
        Me.SourceConnectionCombobox.Name = "SourceConnectionCombobox"
        Me.SourceConnectionCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SourceConnectionCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.SourceConnectionCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.SourceConnectionCombobox.Size = New System.Drawing.Size(310, 20)
        Me.SourceConnectionCombobox.TabIndex = 33
        '
        'TargetConnectionCombobox
        '
        Me.TargetConnectionCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TargetConnectionCombobox.Enabled = False
        Me.TargetConnectionCombobox.Location = New System.Drawing.Point(319, 22)
        Me.TargetConnectionCombobox.Name = "TargetConnectionCombobox"
        Me.TargetConnectionCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TargetConnectionCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.TargetConnectionCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.TargetConnectionCombobox.Size = New System.Drawing.Size(306, 20)
        Me.TargetConnectionCombobox.TabIndex = 32
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(3, 3)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(136, 13)
        Me.LabelControl6.TabIndex = 31
        Me.LabelControl6.Text = "Parent Package Connection:"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(319, 3)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(127, 13)
        Me.LabelControl7.TabIndex = 30
        Me.LabelControl7.Text = "Child Package Connection:"
        '
        'GridControl2
        '
        Me.GridControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl2.Location = New System.Drawing.Point(3, 53)
        Me.GridControl2.MainView = Me.GridView2
        Me.GridControl2.Name = "GridControl2"
        Me.GridControl2.Size = New System.Drawing.Size(689, 239)
        Me.GridControl2.TabIndex = 29
        Me.GridControl2.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView2})
        '
        'GridView2
        '
        Me.GridView2.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.GridColumn2})
        Me.GridView2.GridControl = Me.GridControl2
        Me.GridView2.Name = "GridView2"
        Me.GridView2.OptionsView.ShowGroupPanel = False
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "Child Package Connection"
        Me.GridColumn1.FieldName = "TargetObject"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "Parent Package Connection"
        Me.GridColumn2.FieldName = "SourceObject"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'SimpleButton2
        '
        Me.SimpleButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SimpleButton2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.SimpleButton2.Location = New System.Drawing.Point(676, 481)
        Me.SimpleButton2.Name = "SimpleButton2"
        Me.SimpleButton2.Size = New System.Drawing.Size(75, 23)
        Me.SimpleButton2.TabIndex = 26
        Me.SimpleButton2.Text = "&Cancel"
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(595, 481)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 27
        Me.OkButton.Text = "&OK"
        '
        'ConnectionManagerCombobox
        '
        Me.ConnectionManagerCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConnectionManagerCombobox.Enabled = False
        Me.ConnectionManagerCombobox.Location = New System.Drawing.Point(485, 62)
        Me.ConnectionManagerCombobox.Name = "ConnectionManagerCombobox"
        Me.ConnectionManagerCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionManagerCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.ConnectionManagerCombobox.Properties.Items.AddRange(New Object() {"Server", "File System"})
        Me.ConnectionManagerCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ConnectionManagerCombobox.Size = New System.Drawing.Size(266, 20)
        Me.ConnectionManagerCombobox.TabIndex = 29
        '
        'ConnectionManagerLabel
        '
        Me.ConnectionManagerLabel.Enabled = False
        Me.ConnectionManagerLabel.Location = New System.Drawing.Point(376, 65)
        Me.ConnectionManagerLabel.Name = "ConnectionManagerLabel"
        Me.ConnectionManagerLabel.Size = New System.Drawing.Size(103, 13)
        Me.ConnectionManagerLabel.TabIndex = 28
        Me.ConnectionManagerLabel.Text = "Connection Manager:"
        '
        'PackageLocationComboBox
        '
        Me.PackageLocationComboBox.Location = New System.Drawing.Point(131, 62)
        Me.PackageLocationComboBox.Name = "PackageLocationComboBox"
        Me.PackageLocationComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.PackageLocationComboBox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.PackageLocationComboBox.Properties.NullText = ""
        Me.PackageLocationComboBox.Size = New System.Drawing.Size(239, 20)
        Me.PackageLocationComboBox.TabIndex = 30
        '
        'ExpressionsButton
        '
        Me.ExpressionsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ExpressionsButton.Location = New System.Drawing.Point(12, 481)
        Me.ExpressionsButton.Name = "ExpressionsButton"
        Me.ExpressionsButton.Size = New System.Drawing.Size(75, 23)
        Me.ExpressionsButton.TabIndex = 31
        Me.ExpressionsButton.Text = "&Expressions"
        '
        'PasswordLabel
        '
        Me.PasswordLabel.Location = New System.Drawing.Point(376, 91)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(50, 13)
        Me.PasswordLabel.TabIndex = 32
        Me.PasswordLabel.Text = "Password:"
        '
        'PasswordTextbox
        '
        Me.PasswordTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PasswordTextbox.Location = New System.Drawing.Point(485, 88)
        Me.PasswordTextbox.Name = "PasswordTextbox"
        Me.PasswordTextbox.Properties.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextbox.Size = New System.Drawing.Size(266, 20)
        Me.PasswordTextbox.TabIndex = 33
        '
        'CatalogEnvironmentLabel
        '
        Me.CatalogEnvironmentLabel.Enabled = False
        Me.CatalogEnvironmentLabel.Location = New System.Drawing.Point(12, 117)
        Me.CatalogEnvironmentLabel.Name = "CatalogEnvironmentLabel"
        Me.CatalogEnvironmentLabel.Size = New System.Drawing.Size(104, 13)
        Me.CatalogEnvironmentLabel.TabIndex = 34
        Me.CatalogEnvironmentLabel.Text = "Catalog Environment:"
        '
        'CatalogEnvironmentCombobox
        '
        Me.CatalogEnvironmentCombobox.Enabled = False
        Me.CatalogEnvironmentCombobox.Location = New System.Drawing.Point(131, 114)
        Me.CatalogEnvironmentCombobox.Name = "CatalogEnvironmentCombobox"
        Me.CatalogEnvironmentCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CatalogEnvironmentCombobox.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.CatalogEnvironmentCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.CatalogEnvironmentCombobox.Size = New System.Drawing.Size(239, 20)
        Me.CatalogEnvironmentCombobox.TabIndex = 35
        '
        'CatalogExecutionModeLookupEdit
        '
        Me.CatalogExecutionModeLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CatalogExecutionModeLookupEdit.Enabled = False
        Me.CatalogExecutionModeLookupEdit.Location = New System.Drawing.Point(485, 114)
        Me.CatalogExecutionModeLookupEdit.Name = "CatalogExecutionModeLookupEdit"
        Me.CatalogExecutionModeLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.CatalogExecutionModeLookupEdit.Properties.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.CatalogExecutionModeLookupEdit.Properties.NullText = ""
        Me.CatalogExecutionModeLookupEdit.Size = New System.Drawing.Size(173, 20)
        Me.CatalogExecutionModeLookupEdit.TabIndex = 37
        '
        'ExecutionModeLabel
        '
        Me.ExecutionModeLabel.Enabled = False
        Me.ExecutionModeLabel.Location = New System.Drawing.Point(376, 117)
        Me.ExecutionModeLabel.Name = "ExecutionModeLabel"
        Me.ExecutionModeLabel.Size = New System.Drawing.Size(80, 13)
        Me.ExecutionModeLabel.TabIndex = 36
        Me.ExecutionModeLabel.Text = "Execution Mode:"
        '
        'RunIn32BitCheckbox
        '
        Me.RunIn32BitCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RunIn32BitCheckbox.Location = New System.Drawing.Point(664, 114)
        Me.RunIn32BitCheckbox.Name = "RunIn32BitCheckbox"
        Me.RunIn32BitCheckbox.Properties.Caption = "Run In 32 Bit"
        Me.RunIn32BitCheckbox.Size = New System.Drawing.Size(87, 18)
        Me.RunIn32BitCheckbox.TabIndex = 38
        Me.RunIn32BitCheckbox.Visible = False
        '
        'AdvancedExecutePackageForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(761, 601)
        Me.Controls.Add(Me.RunIn32BitCheckbox)
        Me.Controls.Add(Me.ExpressionsButton)
        Me.Controls.Add(Me.CatalogExecutionModeLookupEdit)
        Me.Controls.Add(Me.ExecutionModeLabel)
        Me.Controls.Add(Me.CatalogEnvironmentCombobox)
        Me.Controls.Add(Me.CatalogEnvironmentLabel)
        Me.Controls.Add(Me.PasswordTextbox)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.PackageLocationComboBox)
        Me.Controls.Add(Me.ConnectionManagerCombobox)
        Me.Controls.Add(Me.ConnectionManagerLabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SimpleButton2)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.PackagePathTextbox)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.LabelControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(730, 600)
        Me.Name = "AdvancedExecutePackageForm"
        Me.Text = "Advanced Execute Package"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.LabelControl2, 0)
        Me.Controls.SetChildIndex(Me.PackagePathTextbox, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        Me.Controls.SetChildIndex(Me.SimpleButton2, 0)
        Me.Controls.SetChildIndex(Me.OkButton, 0)
        Me.Controls.SetChildIndex(Me.ConnectionManagerLabel, 0)
        Me.Controls.SetChildIndex(Me.ConnectionManagerCombobox, 0)
        Me.Controls.SetChildIndex(Me.PackageLocationComboBox, 0)
        Me.Controls.SetChildIndex(Me.PasswordLabel, 0)
        Me.Controls.SetChildIndex(Me.PasswordTextbox, 0)
        Me.Controls.SetChildIndex(Me.CatalogEnvironmentLabel, 0)
        Me.Controls.SetChildIndex(Me.CatalogEnvironmentCombobox, 0)
        Me.Controls.SetChildIndex(Me.ExecutionModeLabel, 0)
        Me.Controls.SetChildIndex(Me.CatalogExecutionModeLookupEdit, 0)
        Me.Controls.SetChildIndex(Me.ExpressionsButton, 0)
        Me.Controls.SetChildIndex(Me.RunIn32BitCheckbox, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PackagePathTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage1.PerformLayout()
        CType(Me.MappingDirectionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SourcePackageVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TargetPackageVariableCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage2.ResumeLayout(False)
        Me.XtraTabPage2.PerformLayout()
        CType(Me.SourceConnectionCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TargetConnectionCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionManagerCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PackageLocationComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PasswordTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CatalogEnvironmentCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CatalogExecutionModeLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RunIn32BitCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PackagePathTextbox As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SourcePackageVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TargetPackageVariableCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents AddMappingButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TargetVariableColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SourceVariableColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MappingDirectionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DeleteMappingButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SimpleButton2 As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SourceConnectionCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TargetConnectionCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeleteConnectionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents AddConnectionButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ConnectionManagerCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ConnectionManagerLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PackageLocationComboBox As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ExpressionsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MappingDirectionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents PasswordLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasswordTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CatalogEnvironmentLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CatalogEnvironmentCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CatalogExecutionModeLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents ExecutionModeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RunIn32BitCheckbox As DevExpress.XtraEditors.CheckEdit
#End Region
End Class
End Namespace
