Imports DevExpress.XtraEditors

Namespace XmlDestination.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XmlDestinationForm
    Inherits ZENMEFEN.TaskFactory.MappedColumnsBaseForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XmlDestinationForm))
        Dim SerializableAppearanceObject5 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject6 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.OutputFileConnectionVariablesComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.OutputStoredInVariableCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.OutputFileConnectionCombobox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.PopupContainerControl1 = New DevExpress.XtraEditors.PopupContainerControl()
        Me.NullOptionLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.NullOkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.NullCancelButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ReplacementValueTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.IncludeInOutput = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.InputColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.XmlName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StyleColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.NullOptionColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemPopupContainerEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.OutputOrderButtons = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemButtonEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.OutputOrder = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.btnCancelNew = New DevExpress.XtraEditors.SimpleButton()
        Me.btnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.InputComboBox = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.GeneralTab = New DevExpress.XtraTab.XtraTabPage()
        Me.AdvancedTag = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl15 = New DevExpress.XtraEditors.LabelControl()
        Me.OutputXmlHeaderCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl11 = New DevExpress.XtraEditors.LabelControl()
        Me.AddNewlineAfterEachRowCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl14 = New DevExpress.XtraEditors.LabelControl()
        Me.IndentElementsCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.OutputFormatEncodingLookupEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.LabelControl13 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl12 = New DevExpress.XtraEditors.LabelControl()
        Me.AddNewNewLineAttributeCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl18 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl17 = New DevExpress.XtraEditors.LabelControl()
        Me.CleanCharactersCheckbox = New DevExpress.XtraEditors.CheckEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.RootDocumentElementNameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.RootDocumentElementNamespaceTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.RowElementNameTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl9 = New DevExpress.XtraEditors.LabelControl()
        Me.RowElementNameSpaceTextbox = New DevExpress.XtraEditors.TextEdit()
        Me.PreviewTab = New DevExpress.XtraTab.XtraTabPage()
        Me.SyntaxBoxControl1 = New Alsing.Windows.Forms.SyntaxBoxControl()
        Me.SyntaxDocument1 = New Alsing.SourceCode.SyntaxDocument()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.OutputFileConnectionVariablesComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OutputStoredInVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OutputFileConnectionCombobox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PopupContainerControl1.SuspendLayout()
        CType(Me.NullOptionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReplacementValueTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InputComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.GeneralTab.SuspendLayout()
        Me.AdvancedTag.SuspendLayout()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.OutputXmlHeaderCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AddNewlineAfterEachRowCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IndentElementsCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OutputFormatEncodingLookupEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AddNewNewLineAttributeCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.CleanCharactersCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RootDocumentElementNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RootDocumentElementNamespaceTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RowElementNameTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RowElementNameSpaceTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviewTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(766, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'TaskDescriptionLabel
        '
        Me.TaskDescriptionLabel.Size = New System.Drawing.Size(0, 13)
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 515)
        Me.HelpPanel.Size = New System.Drawing.Size(766, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(3226, 5)
        '
        'GroupControl1
        '
        Me.GroupControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl1.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl1.AppearanceCaption.Options.UseFont = True
        Me.GroupControl1.Controls.Add(Me.LabelControl16)
        Me.GroupControl1.Controls.Add(Me.OutputFileConnectionVariablesComboBox)
        Me.GroupControl1.Controls.Add(Me.OutputStoredInVariableCheckbox)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.OutputFileConnectionCombobox)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Location = New System.Drawing.Point(10, 3)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(734, 103)
        Me.GroupControl1.TabIndex = 21
        Me.GroupControl1.Text = "Output File Settings"
        '
        'LabelControl16
        '
        Me.LabelControl16.Location = New System.Drawing.Point(4, 79)
        Me.LabelControl16.Name = "LabelControl16"
        Me.LabelControl16.Size = New System.Drawing.Size(123, 13)
        Me.LabelControl16.TabIndex = 9
        Me.LabelControl16.Text = "Output File Path Variable:"
        '
        'OutputFileConnectionVariablesComboBox
        '
        Me.OutputFileConnectionVariablesComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputFileConnectionVariablesComboBox.Enabled = False
        Me.OutputFileConnectionVariablesComboBox.Location = New System.Drawing.Point(189, 76)
        Me.OutputFileConnectionVariablesComboBox.Name = "OutputFileConnectionVariablesComboBox"
        Me.OutputFileConnectionVariablesComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.OutputFileConnectionVariablesComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.OutputFileConnectionVariablesComboBox.Size = New System.Drawing.Size(540, 20)
        Me.OutputFileConnectionVariablesComboBox.TabIndex = 8
        '
        'OutputStoredInVariableCheckbox
        '
        Me.OutputStoredInVariableCheckbox.Location = New System.Drawing.Point(187, 51)
        Me.OutputStoredInVariableCheckbox.Name = "OutputStoredInVariableCheckbox"
        Me.OutputStoredInVariableCheckbox.Properties.Caption = "Selecting this option will ignore the path in the ""Output File Connection"" and us" & _
            "e the variable selected below"
        Me.OutputStoredInVariableCheckbox.Size = New System.Drawing.Size(542, 18)
        Me.OutputStoredInVariableCheckbox.TabIndex = 7
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(5, 54)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(150, 13)
        Me.LabelControl4.TabIndex = 6
        Me.LabelControl4.Text = "Output path stored in variable?"
        '
        'OutputFileConnectionCombobox
        '
        Me.OutputFileConnectionCombobox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputFileConnectionCombobox.Location = New System.Drawing.Point(188, 25)
        Me.OutputFileConnectionCombobox.Name = "OutputFileConnectionCombobox"
        Me.OutputFileConnectionCombobox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.OutputFileConnectionCombobox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.OutputFileConnectionCombobox.Size = New System.Drawing.Size(541, 20)
        Me.OutputFileConnectionCombobox.TabIndex = 1
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(5, 28)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(114, 13)
        Me.LabelControl1.TabIndex = 0
        Me.LabelControl1.Text = "Output File Connection:"
        '
        'GroupControl2
        '
        Me.GroupControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl2.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl2.AppearanceCaption.Options.UseFont = True
        Me.GroupControl2.Controls.Add(Me.PopupContainerControl1)
        Me.GroupControl2.Controls.Add(Me.GridControl1)
        Me.GroupControl2.Location = New System.Drawing.Point(10, 112)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(734, 271)
        Me.GroupControl2.TabIndex = 22
        Me.GroupControl2.Text = "Mappings"
        '
        'PopupContainerControl1
        '
        Me.PopupContainerControl1.Controls.Add(Me.NullOptionLookupEdit)
        Me.PopupContainerControl1.Controls.Add(Me.NullOkButton)
        Me.PopupContainerControl1.Controls.Add(Me.NullCancelButton)
        Me.PopupContainerControl1.Controls.Add(Me.ReplacementValueTextbox)
        Me.PopupContainerControl1.Controls.Add(Me.LabelControl7)
        Me.PopupContainerControl1.Controls.Add(Me.LabelControl6)
        Me.PopupContainerControl1.Controls.Add(Me.LabelControl5)
        Me.PopupContainerControl1.Location = New System.Drawing.Point(151, 57)
        Me.PopupContainerControl1.Name = "PopupContainerControl1"
        Me.PopupContainerControl1.Size = New System.Drawing.Size(287, 104)
        Me.PopupContainerControl1.TabIndex = 1
        '
        'NullOptionLookupEdit
        '
        Me.NullOptionLookupEdit.Location = New System.Drawing.Point(107, 22)
        Me.NullOptionLookupEdit.Name = "NullOptionLookupEdit"
        Me.NullOptionLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.NullOptionLookupEdit.Properties.NullText = ""
        Me.NullOptionLookupEdit.Size = New System.Drawing.Size(173, 20)
        Me.NullOptionLookupEdit.TabIndex = 8
        '
        'NullOkButton
        '
        Me.NullOkButton.Location = New System.Drawing.Point(166, 74)
        Me.NullOkButton.Name = "NullOkButton"
        Me.NullOkButton.Size = New System.Drawing.Size(54, 23)
        Me.NullOkButton.TabIndex = 7
        Me.NullOkButton.Text = "OK"
        '
        'NullCancelButton
        '
        Me.NullCancelButton.Location = New System.Drawing.Point(226, 74)
        Me.NullCancelButton.Name = "NullCancelButton"
        Me.NullCancelButton.Size = New System.Drawing.Size(54, 23)
        Me.NullCancelButton.TabIndex = 6
        Me.NullCancelButton.Text = "Cancel"
        '
        'ReplacementValueTextbox
        '
        Me.ReplacementValueTextbox.Enabled = False
        Me.ReplacementValueTextbox.Location = New System.Drawing.Point(107, 48)
        Me.ReplacementValueTextbox.Name = "ReplacementValueTextbox"
        Me.ReplacementValueTextbox.Size = New System.Drawing.Size(173, 20)
        Me.ReplacementValueTextbox.TabIndex = 4
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(6, 51)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl7.TabIndex = 3
        Me.LabelControl7.Text = "Replacement value:"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(6, 25)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(75, 13)
        Me.LabelControl6.TabIndex = 1
        Me.LabelControl6.Text = "Choose Option:"
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.Location = New System.Drawing.Point(6, 6)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(274, 13)
        Me.LabelControl5.TabIndex = 0
        Me.LabelControl5.Text = "How should null data be handled for this column?"
        '
        'GridControl1
        '
        Me.GridControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridControl1.Location = New System.Drawing.Point(4, 25)
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemLookUpEdit1, Me.RepositoryItemPopupContainerEdit1, Me.RepositoryItemButtonEdit1, Me.RepositoryItemCheckEdit1})
        Me.GridControl1.Size = New System.Drawing.Size(725, 241)
        Me.GridControl1.TabIndex = 0
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.IncludeInOutput, Me.InputColumn, Me.XmlName, Me.StyleColumn, Me.NullOptionColumn, Me.GridColumn1, Me.OutputOrderButtons, Me.OutputOrder})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowFilter = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsCustomization.AllowSort = False
        Me.GridView1.OptionsFilter.AllowColumnMRUFilterList = False
        Me.GridView1.OptionsFilter.AllowFilterEditor = False
        Me.GridView1.OptionsFilter.AllowMRUFilterList = False
        Me.GridView1.OptionsView.ShowGroupExpandCollapseButtons = False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.OutputOrder, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'IncludeInOutput
        '
        Me.IncludeInOutput.Caption = "Include"
        Me.IncludeInOutput.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.IncludeInOutput.FieldName = "IncludeInOutput"
        Me.IncludeInOutput.Name = "IncludeInOutput"
        Me.IncludeInOutput.Visible = True
        Me.IncludeInOutput.VisibleIndex = 0
        Me.IncludeInOutput.Width = 58
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'InputColumn
        '
        Me.InputColumn.Caption = "Input Column"
        Me.InputColumn.FieldName = "InputColumn"
        Me.InputColumn.Name = "InputColumn"
        Me.InputColumn.OptionsColumn.AllowEdit = False
        Me.InputColumn.OptionsColumn.ReadOnly = True
        Me.InputColumn.Visible = True
        Me.InputColumn.VisibleIndex = 1
        Me.InputColumn.Width = 150
        '
        'XmlName
        '
        Me.XmlName.Caption = "Xml Name"
        Me.XmlName.FieldName = "XmlName"
        Me.XmlName.Name = "XmlName"
        Me.XmlName.Visible = True
        Me.XmlName.VisibleIndex = 2
        Me.XmlName.Width = 150
        '
        'StyleColumn
        '
        Me.StyleColumn.Caption = "Style"
        Me.StyleColumn.ColumnEdit = Me.RepositoryItemLookUpEdit1
        Me.StyleColumn.FieldName = "Style"
        Me.StyleColumn.Name = "StyleColumn"
        Me.StyleColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.StyleColumn.Visible = True
        Me.StyleColumn.VisibleIndex = 3
        Me.StyleColumn.Width = 144
        '
        'RepositoryItemLookUpEdit1
        '
        Me.RepositoryItemLookUpEdit1.AutoHeight = False
        Me.RepositoryItemLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemLookUpEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.RepositoryItemLookUpEdit1.Name = "RepositoryItemLookUpEdit1"
        Me.RepositoryItemLookUpEdit1.NullText = ""
        '
        'NullOptionColumn
        '
        Me.NullOptionColumn.Caption = "Null Handling"
        Me.NullOptionColumn.ColumnEdit = Me.RepositoryItemPopupContainerEdit1
        Me.NullOptionColumn.FieldName = "NullOption"
        Me.NullOptionColumn.Name = "NullOptionColumn"
        Me.NullOptionColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.NullOptionColumn.Visible = True
        Me.NullOptionColumn.VisibleIndex = 4
        Me.NullOptionColumn.Width = 161
        '
        'RepositoryItemPopupContainerEdit1
        '
        Me.RepositoryItemPopupContainerEdit1.AutoHeight = False
        Me.RepositoryItemPopupContainerEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemPopupContainerEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.RepositoryItemPopupContainerEdit1.CloseOnLostFocus = False
        Me.RepositoryItemPopupContainerEdit1.CloseOnOuterMouseClick = False
        Me.RepositoryItemPopupContainerEdit1.Name = "RepositoryItemPopupContainerEdit1"
        Me.RepositoryItemPopupContainerEdit1.PopupControl = Me.PopupContainerControl1
        '
        'GridColumn1
        '
        Me.GridColumn1.FieldName = "NullReplacementValue"
        Me.GridColumn1.Name = "GridColumn1"
        '
        'OutputOrderButtons
        '
        Me.OutputOrderButtons.AppearanceCell.Options.UseTextOptions = True
        Me.OutputOrderButtons.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.OutputOrderButtons.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OutputOrderButtons.Caption = "Order"
        Me.OutputOrderButtons.ColumnEdit = Me.RepositoryItemButtonEdit1
        Me.OutputOrderButtons.Name = "OutputOrderButtons"
        Me.OutputOrderButtons.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        Me.OutputOrderButtons.Visible = True
        Me.OutputOrderButtons.VisibleIndex = 5
        Me.OutputOrderButtons.Width = 50
        '
        'RepositoryItemButtonEdit1
        '
        Me.RepositoryItemButtonEdit1.AutoHeight = False
        Me.RepositoryItemButtonEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, CType(resources.GetObject("RepositoryItemButtonEdit1.Buttons"), System.Drawing.Image), New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject5, "Move Up", "Up", Nothing, True), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, DevExpress.XtraEditors.ImageLocation.MiddleCenter, CType(resources.GetObject("RepositoryItemButtonEdit1.Buttons1"), System.Drawing.Image), New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject6, "Move Down", "Down", Nothing, True)})
        Me.RepositoryItemButtonEdit1.ButtonsStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.RepositoryItemButtonEdit1.Name = "RepositoryItemButtonEdit1"
        Me.RepositoryItemButtonEdit1.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'OutputOrder
        '
        Me.OutputOrder.Caption = "GridColumn2"
        Me.OutputOrder.FieldName = "OutputOrder"
        Me.OutputOrder.Name = "OutputOrder"
        '
        'btnCancelNew
        '
        Me.btnCancelNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelNew.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelNew.Location = New System.Drawing.Point(683, 486)
        Me.btnCancelNew.Name = "btnCancelNew"
        Me.btnCancelNew.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelNew.TabIndex = 24
        Me.btnCancelNew.Text = "&Cancel"
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(602, 486)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 23
        Me.btnSave.Text = "&OK"
        '
        'InputComboBox
        '
        Me.InputComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputComboBox.Location = New System.Drawing.Point(398, 489)
        Me.InputComboBox.Name = "InputComboBox"
        Me.InputComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InputComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.InputComboBox.Size = New System.Drawing.Size(198, 20)
        Me.InputComboBox.TabIndex = 34
        Me.InputComboBox.Visible = False
        '
        'LabelControl8
        '
        Me.LabelControl8.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl8.Location = New System.Drawing.Point(302, 492)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl8.TabIndex = 33
        Me.LabelControl8.Text = "Select Input:"
        Me.LabelControl8.Visible = False
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XtraTabControl1.Location = New System.Drawing.Point(12, 65)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.GeneralTab
        Me.XtraTabControl1.Size = New System.Drawing.Size(754, 415)
        Me.XtraTabControl1.TabIndex = 35
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.GeneralTab, Me.AdvancedTag, Me.PreviewTab})
        '
        'GeneralTab
        '
        Me.GeneralTab.Controls.Add(Me.GroupControl1)
        Me.GeneralTab.Controls.Add(Me.GroupControl2)
        Me.GeneralTab.Name = "GeneralTab"
        Me.GeneralTab.Size = New System.Drawing.Size(747, 387)
        Me.GeneralTab.Text = "General"
        '
        'AdvancedTag
        '
        Me.AdvancedTag.Controls.Add(Me.GroupControl4)
        Me.AdvancedTag.Controls.Add(Me.GroupControl3)
        Me.AdvancedTag.Name = "AdvancedTag"
        Me.AdvancedTag.Size = New System.Drawing.Size(747, 387)
        Me.AdvancedTag.Text = "Advanced"
        '
        'GroupControl4
        '
        Me.GroupControl4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl4.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl4.AppearanceCaption.Options.UseFont = True
        Me.GroupControl4.Controls.Add(Me.LabelControl15)
        Me.GroupControl4.Controls.Add(Me.OutputXmlHeaderCheckbox)
        Me.GroupControl4.Controls.Add(Me.LabelControl11)
        Me.GroupControl4.Controls.Add(Me.AddNewlineAfterEachRowCheckbox)
        Me.GroupControl4.Controls.Add(Me.LabelControl14)
        Me.GroupControl4.Controls.Add(Me.IndentElementsCheckbox)
        Me.GroupControl4.Controls.Add(Me.OutputFormatEncodingLookupEdit)
        Me.GroupControl4.Controls.Add(Me.LabelControl13)
        Me.GroupControl4.Controls.Add(Me.LabelControl12)
        Me.GroupControl4.Controls.Add(Me.AddNewNewLineAttributeCheckbox)
        Me.GroupControl4.Location = New System.Drawing.Point(5, 173)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(735, 109)
        Me.GroupControl4.TabIndex = 48
        Me.GroupControl4.Text = "Formatting Settings"
        '
        'LabelControl15
        '
        Me.LabelControl15.Location = New System.Drawing.Point(233, 76)
        Me.LabelControl15.Name = "LabelControl15"
        Me.LabelControl15.Size = New System.Drawing.Size(99, 13)
        Me.LabelControl15.TabIndex = 49
        Me.LabelControl15.Text = "Output XML Header?"
        '
        'OutputXmlHeaderCheckbox
        '
        Me.OutputXmlHeaderCheckbox.Location = New System.Drawing.Point(415, 73)
        Me.OutputXmlHeaderCheckbox.Name = "OutputXmlHeaderCheckbox"
        Me.OutputXmlHeaderCheckbox.Properties.Caption = ""
        Me.OutputXmlHeaderCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.OutputXmlHeaderCheckbox.TabIndex = 50
        '
        'LabelControl11
        '
        Me.LabelControl11.Location = New System.Drawing.Point(233, 56)
        Me.LabelControl11.Name = "LabelControl11"
        Me.LabelControl11.Size = New System.Drawing.Size(137, 13)
        Me.LabelControl11.TabIndex = 41
        Me.LabelControl11.Text = "Add newline after each row?"
        '
        'AddNewlineAfterEachRowCheckbox
        '
        Me.AddNewlineAfterEachRowCheckbox.Location = New System.Drawing.Point(415, 53)
        Me.AddNewlineAfterEachRowCheckbox.Name = "AddNewlineAfterEachRowCheckbox"
        Me.AddNewlineAfterEachRowCheckbox.Properties.Caption = ""
        Me.AddNewlineAfterEachRowCheckbox.Size = New System.Drawing.Size(26, 18)
        Me.AddNewlineAfterEachRowCheckbox.TabIndex = 42
        '
        'LabelControl14
        '
        Me.LabelControl14.Location = New System.Drawing.Point(5, 56)
        Me.LabelControl14.Name = "LabelControl14"
        Me.LabelControl14.Size = New System.Drawing.Size(83, 13)
        Me.LabelControl14.TabIndex = 47
        Me.LabelControl14.Text = "Indent elements?"
        '
        'IndentElementsCheckbox
        '
        Me.IndentElementsCheckbox.Location = New System.Drawing.Point(187, 53)
        Me.IndentElementsCheckbox.Name = "IndentElementsCheckbox"
        Me.IndentElementsCheckbox.Properties.Caption = ""
        Me.IndentElementsCheckbox.Size = New System.Drawing.Size(26, 18)
        Me.IndentElementsCheckbox.TabIndex = 48
        '
        'OutputFormatEncodingLookupEdit
        '
        Me.OutputFormatEncodingLookupEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OutputFormatEncodingLookupEdit.Location = New System.Drawing.Point(189, 25)
        Me.OutputFormatEncodingLookupEdit.Name = "OutputFormatEncodingLookupEdit"
        Me.OutputFormatEncodingLookupEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.OutputFormatEncodingLookupEdit.Properties.NullText = ""
        Me.OutputFormatEncodingLookupEdit.Size = New System.Drawing.Size(541, 20)
        Me.OutputFormatEncodingLookupEdit.TabIndex = 46
        '
        'LabelControl13
        '
        Me.LabelControl13.Location = New System.Drawing.Point(6, 28)
        Me.LabelControl13.Name = "LabelControl13"
        Me.LabelControl13.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl13.TabIndex = 45
        Me.LabelControl13.Text = "Encoding:"
        '
        'LabelControl12
        '
        Me.LabelControl12.Location = New System.Drawing.Point(20, 76)
        Me.LabelControl12.Name = "LabelControl12"
        Me.LabelControl12.Size = New System.Drawing.Size(161, 13)
        Me.LabelControl12.TabIndex = 43
        Me.LabelControl12.Text = "Add newline after each attribute?"
        '
        'AddNewNewLineAttributeCheckbox
        '
        Me.AddNewNewLineAttributeCheckbox.Location = New System.Drawing.Point(187, 74)
        Me.AddNewNewLineAttributeCheckbox.Name = "AddNewNewLineAttributeCheckbox"
        Me.AddNewNewLineAttributeCheckbox.Properties.Caption = ""
        Me.AddNewNewLineAttributeCheckbox.Size = New System.Drawing.Size(75, 18)
        Me.AddNewNewLineAttributeCheckbox.TabIndex = 44
        '
        'GroupControl3
        '
        Me.GroupControl3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupControl3.AppearanceCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupControl3.AppearanceCaption.Options.UseFont = True
        Me.GroupControl3.Controls.Add(Me.LabelControl18)
        Me.GroupControl3.Controls.Add(Me.LabelControl17)
        Me.GroupControl3.Controls.Add(Me.CleanCharactersCheckbox)
        Me.GroupControl3.Controls.Add(Me.LabelControl2)
        Me.GroupControl3.Controls.Add(Me.RootDocumentElementNameTextbox)
        Me.GroupControl3.Controls.Add(Me.LabelControl3)
        Me.GroupControl3.Controls.Add(Me.RootDocumentElementNamespaceTextbox)
        Me.GroupControl3.Controls.Add(Me.LabelControl10)
        Me.GroupControl3.Controls.Add(Me.RowElementNameTextbox)
        Me.GroupControl3.Controls.Add(Me.LabelControl9)
        Me.GroupControl3.Controls.Add(Me.RowElementNameSpaceTextbox)
        Me.GroupControl3.Location = New System.Drawing.Point(5, 3)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(735, 164)
        Me.GroupControl3.TabIndex = 47
        Me.GroupControl3.Text = "XmlDocument Settings"
        '
        'LabelControl18
        '
        Me.LabelControl18.AllowHtmlString = True
        Me.LabelControl18.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl18.Location = New System.Drawing.Point(207, 129)
        Me.LabelControl18.Name = "LabelControl18"
        Me.LabelControl18.Size = New System.Drawing.Size(523, 30)
        Me.LabelControl18.TabIndex = 45
        Me.LabelControl18.Text = "Checking this option will remove invalid xml characters but will slow down the ex" & _
            "port process. This should only be checked if the component fails because of inval" & _
            "id characters. "
        '
        'LabelControl17
        '
        Me.LabelControl17.Location = New System.Drawing.Point(5, 132)
        Me.LabelControl17.Name = "LabelControl17"
        Me.LabelControl17.Size = New System.Drawing.Size(131, 13)
        Me.LabelControl17.TabIndex = 43
        Me.LabelControl17.Text = "Remove invalid characters?"
        '
        'CleanCharactersCheckbox
        '
        Me.CleanCharactersCheckbox.Location = New System.Drawing.Point(187, 129)
        Me.CleanCharactersCheckbox.Name = "CleanCharactersCheckbox"
        Me.CleanCharactersCheckbox.Properties.Caption = ""
        Me.CleanCharactersCheckbox.Size = New System.Drawing.Size(26, 18)
        Me.CleanCharactersCheckbox.TabIndex = 44
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(5, 28)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(149, 13)
        Me.LabelControl2.TabIndex = 33
        Me.LabelControl2.Text = "Root Document Element Name:"
        '
        'RootDocumentElementNameTextbox
        '
        Me.RootDocumentElementNameTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RootDocumentElementNameTextbox.EditValue = "root"
        Me.RootDocumentElementNameTextbox.Location = New System.Drawing.Point(189, 25)
        Me.RootDocumentElementNameTextbox.Name = "RootDocumentElementNameTextbox"
        Me.RootDocumentElementNameTextbox.Size = New System.Drawing.Size(541, 20)
        Me.RootDocumentElementNameTextbox.TabIndex = 34
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(6, 54)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(177, 13)
        Me.LabelControl3.TabIndex = 35
        Me.LabelControl3.Text = "Root Document Element Namespace:"
        '
        'RootDocumentElementNamespaceTextbox
        '
        Me.RootDocumentElementNamespaceTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RootDocumentElementNamespaceTextbox.EditValue = ""
        Me.RootDocumentElementNamespaceTextbox.Location = New System.Drawing.Point(189, 51)
        Me.RootDocumentElementNamespaceTextbox.Name = "RootDocumentElementNamespaceTextbox"
        Me.RootDocumentElementNamespaceTextbox.Size = New System.Drawing.Size(542, 20)
        Me.RootDocumentElementNamespaceTextbox.TabIndex = 36
        '
        'LabelControl10
        '
        Me.LabelControl10.Location = New System.Drawing.Point(5, 80)
        Me.LabelControl10.Name = "LabelControl10"
        Me.LabelControl10.Size = New System.Drawing.Size(96, 13)
        Me.LabelControl10.TabIndex = 37
        Me.LabelControl10.Text = "Row Element Name:"
        '
        'RowElementNameTextbox
        '
        Me.RowElementNameTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RowElementNameTextbox.EditValue = "row"
        Me.RowElementNameTextbox.Location = New System.Drawing.Point(189, 77)
        Me.RowElementNameTextbox.Name = "RowElementNameTextbox"
        Me.RowElementNameTextbox.Size = New System.Drawing.Size(542, 20)
        Me.RowElementNameTextbox.TabIndex = 38
        '
        'LabelControl9
        '
        Me.LabelControl9.Location = New System.Drawing.Point(6, 106)
        Me.LabelControl9.Name = "LabelControl9"
        Me.LabelControl9.Size = New System.Drawing.Size(124, 13)
        Me.LabelControl9.TabIndex = 39
        Me.LabelControl9.Text = "Row Element Namespace:"
        '
        'RowElementNameSpaceTextbox
        '
        Me.RowElementNameSpaceTextbox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RowElementNameSpaceTextbox.EditValue = ""
        Me.RowElementNameSpaceTextbox.Location = New System.Drawing.Point(189, 103)
        Me.RowElementNameSpaceTextbox.Name = "RowElementNameSpaceTextbox"
        Me.RowElementNameSpaceTextbox.Size = New System.Drawing.Size(541, 20)
        Me.RowElementNameSpaceTextbox.TabIndex = 40
        '
        'PreviewTab
        '
        Me.PreviewTab.Controls.Add(Me.SyntaxBoxControl1)
        Me.PreviewTab.Name = "PreviewTab"
        Me.PreviewTab.Size = New System.Drawing.Size(747, 387)
        Me.PreviewTab.Text = "Preview Output"
        '
        'SyntaxBoxControl1
        '
        Me.SyntaxBoxControl1.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.SyntaxBoxControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SyntaxBoxControl1.AutoListPosition = Nothing
        Me.SyntaxBoxControl1.AutoListSelectedText = "a123"
        Me.SyntaxBoxControl1.AutoListVisible = False
        Me.SyntaxBoxControl1.BackColor = System.Drawing.Color.White
        Me.SyntaxBoxControl1.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.SyntaxBoxControl1.CopyAsRTF = False
        Me.SyntaxBoxControl1.Document = Me.SyntaxDocument1
        Me.SyntaxBoxControl1.FontName = "Courier new"
        Me.SyntaxBoxControl1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SyntaxBoxControl1.InfoTipCount = 1
        Me.SyntaxBoxControl1.InfoTipPosition = Nothing
        Me.SyntaxBoxControl1.InfoTipSelectedIndex = 1
        Me.SyntaxBoxControl1.InfoTipVisible = False
        Me.SyntaxBoxControl1.Location = New System.Drawing.Point(3, 3)
        Me.SyntaxBoxControl1.LockCursorUpdate = False
        Me.SyntaxBoxControl1.Name = "SyntaxBoxControl1"
        Me.SyntaxBoxControl1.ShowGutterMargin = False
        Me.SyntaxBoxControl1.ShowLineNumbers = False
        Me.SyntaxBoxControl1.ShowScopeIndicator = False
        Me.SyntaxBoxControl1.Size = New System.Drawing.Size(741, 380)
        Me.SyntaxBoxControl1.SmoothScroll = False
        Me.SyntaxBoxControl1.SplitviewH = -4
        Me.SyntaxBoxControl1.SplitviewV = -4
        Me.SyntaxBoxControl1.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.SyntaxBoxControl1.TabIndex = 0
        Me.SyntaxBoxControl1.Text = "SyntaxBoxControl1"
        Me.SyntaxBoxControl1.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'SyntaxDocument1
        '
        Me.SyntaxDocument1.Lines = New String() {""}
        Me.SyntaxDocument1.MaxUndoBufferSize = 1000
        Me.SyntaxDocument1.Modified = False
        Me.SyntaxDocument1.UndoStep = 0
        '
        'XmlDestinationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(766, 589)
        Me.Controls.Add(Me.XtraTabControl1)
        Me.Controls.Add(Me.InputComboBox)
        Me.Controls.Add(Me.LabelControl8)
        Me.Controls.Add(Me.btnCancelNew)
        Me.Controls.Add(Me.btnSave)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "XmlDestinationForm"
        Me.Text = "TF Xml Destination"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.Controls.SetChildIndex(Me.btnCancelNew, 0)
        Me.Controls.SetChildIndex(Me.LabelControl8, 0)
        Me.Controls.SetChildIndex(Me.InputComboBox, 0)
        Me.Controls.SetChildIndex(Me.XtraTabControl1, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.OutputFileConnectionVariablesComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OutputStoredInVariableCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OutputFileConnectionCombobox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl2.ResumeLayout(False)
        CType(Me.PopupContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PopupContainerControl1.ResumeLayout(False)
        Me.PopupContainerControl1.PerformLayout()
        CType(Me.NullOptionLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReplacementValueTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemPopupContainerEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemButtonEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InputComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.GeneralTab.ResumeLayout(False)
        Me.AdvancedTag.ResumeLayout(False)
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl4.ResumeLayout(False)
        Me.GroupControl4.PerformLayout()
        CType(Me.OutputXmlHeaderCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AddNewlineAfterEachRowCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IndentElementsCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OutputFormatEncodingLookupEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AddNewNewLineAttributeCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl3.ResumeLayout(False)
        Me.GroupControl3.PerformLayout()
        CType(Me.CleanCharactersCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RootDocumentElementNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RootDocumentElementNamespaceTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RowElementNameTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RowElementNameSpaceTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PreviewTab.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OutputFileConnectionCombobox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents IncludeInOutput As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents InputColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents XmlName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StyleColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemLookUpEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents NullOptionColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemPopupContainerEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OutputStoredInVariableCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PopupContainerControl1 As DevExpress.XtraEditors.PopupContainerControl
    Friend WithEvents NullOkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NullCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReplacementValueTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NullOptionLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents OutputFileConnectionVariablesComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btnCancelNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents InputComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents GeneralTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AdvancedTag As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RowElementNameSpaceTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RowElementNameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RootDocumentElementNamespaceTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RootDocumentElementNameTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AddNewNewLineAttributeCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AddNewlineAfterEachRowCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OutputFormatEncodingLookupEdit As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IndentElementsCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OutputXmlHeaderCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PreviewTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents SyntaxBoxControl1 As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents SyntaxDocument1 As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OutputOrderButtons As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemButtonEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents OutputOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CleanCharactersCheckbox As DevExpress.XtraEditors.CheckEdit
End Class
End Namespace
