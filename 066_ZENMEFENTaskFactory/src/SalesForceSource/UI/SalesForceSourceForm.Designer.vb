Namespace SalesForceSource.UI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SalesForceSourceForm
    Inherits BaseForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SalesForceSourceForm))
        Me.ObjectComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.ConnectionComboBox = New DevExpress.XtraEditors.ComboBoxEdit
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl
        Me.QueryWarningLabel = New DevExpress.XtraEditors.LabelControl
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.PreviewSOQLStatement = New DevExpress.XtraEditors.SimpleButton
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.SyntaxBoxControl1 = New Alsing.Windows.Forms.SyntaxBoxControl
        Me.SyntaxDocument1 = New Alsing.SourceCode.SyntaxDocument(Me.components)
        Me.ConvertDateToUTCCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel
        Me.treeViewVariablesFunctions = New System.Windows.Forms.TreeView
        Me.toolbarImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl
        Me.UseQueryCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.IncludeDeletedCheckbox = New DevExpress.XtraEditors.CheckEdit
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        Me.PreviewRowsTextbox = New DevExpress.XtraEditors.TextEdit
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.PreviewButton = New DevExpress.XtraEditors.SimpleButton
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl
        Me.PreviewDataTab = New DevExpress.XtraTab.XtraTabPage
        Me.MetaDataTab = New DevExpress.XtraTab.XtraTabPage
        Me.MetaDataTextbox = New DevExpress.XtraEditors.MemoEdit
        Me.btnCancelButton = New DevExpress.XtraEditors.SimpleButton
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton
        Me.SplitContainerControl2 = New DevExpress.XtraEditors.SplitContainerControl
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl
        Me.BatchSizeTextbox = New DevExpress.XtraEditors.TextEdit
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ObjectComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.ConvertDateToUTCCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        CType(Me.UseQueryCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IncludeDeletedCheckbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewRowsTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.PreviewDataTab.SuspendLayout()
        Me.MetaDataTab.SuspendLayout()
        CType(Me.MetaDataTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl2.SuspendLayout()
        CType(Me.BatchSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelControl1
        '
        Me.PanelControl1.Appearance.BackColor = System.Drawing.Color.White
        Me.PanelControl1.Appearance.Options.UseBackColor = True
        Me.PanelControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.PanelControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.PanelControl1.Size = New System.Drawing.Size(822, 59)
        '
        'TaskNameLabel
        '
        Me.TaskNameLabel.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TaskNameLabel.Appearance.Options.UseFont = True
        '
        'HelpPanel
        '
        Me.HelpPanel.EditionLinkUrl = ""
        Me.HelpPanel.Location = New System.Drawing.Point(0, 529)
        Me.HelpPanel.Size = New System.Drawing.Size(822, 74)
        '
        'IconPictureBox
        '
        Me.IconPictureBox.Location = New System.Drawing.Point(5482, 5)
        '
        'ObjectComboBox
        '
        Me.ObjectComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectComboBox.Enabled = False
        Me.ObjectComboBox.Location = New System.Drawing.Point(124, 87)
        Me.ObjectComboBox.Name = "ObjectComboBox"
        Me.ObjectComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ObjectComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ObjectComboBox.Size = New System.Drawing.Size(493, 20)
        Me.ObjectComboBox.TabIndex = 2
        '
        'ConnectionComboBox
        '
        Me.ConnectionComboBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConnectionComboBox.Location = New System.Drawing.Point(124, 65)
        Me.ConnectionComboBox.Name = "ConnectionComboBox"
        Me.ConnectionComboBox.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ConnectionComboBox.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ConnectionComboBox.Size = New System.Drawing.Size(493, 20)
        Me.ConnectionComboBox.TabIndex = 3
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(21, 68)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(58, 13)
        Me.LabelControl1.TabIndex = 4
        Me.LabelControl1.Text = "Connection:"
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.QueryWarningLabel)
        Me.GroupControl1.Controls.Add(Me.SplitContainerControl1)
        Me.GroupControl1.Controls.Add(Me.UseQueryCheckbox)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Enabled = False
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(800, 232)
        Me.GroupControl1.TabIndex = 5
        '
        'QueryWarningLabel
        '
        Me.QueryWarningLabel.Location = New System.Drawing.Point(170, 6)
        Me.QueryWarningLabel.Name = "QueryWarningLabel"
        Me.QueryWarningLabel.Size = New System.Drawing.Size(612, 13)
        Me.QueryWarningLabel.TabIndex = 10
        Me.QueryWarningLabel.Text = "*Please be sure there are rows of data in the object being queried. Metadata cann" & _
            "ot be generated from objects with zero rows"
        Me.QueryWarningLabel.Visible = False
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Location = New System.Drawing.Point(2, 22)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.TableLayoutPanel1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.TableLayoutPanel2)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(796, 208)
        Me.SplitContainerControl1.SplitterPosition = 557
        Me.SplitContainerControl1.TabIndex = 7
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 170.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.PreviewSOQLStatement, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.SyntaxBoxControl1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ConvertDateToUTCCheckbox, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(557, 208)
        Me.TableLayoutPanel1.TabIndex = 12
        '
        'PreviewSOQLStatement
        '
        Me.PreviewSOQLStatement.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreviewSOQLStatement.Location = New System.Drawing.Point(390, 188)
        Me.PreviewSOQLStatement.Name = "PreviewSOQLStatement"
        Me.PreviewSOQLStatement.Size = New System.Drawing.Size(164, 17)
        Me.PreviewSOQLStatement.TabIndex = 10
        Me.PreviewSOQLStatement.Text = "Preview SOQL Statement"
        Me.PreviewSOQLStatement.ToolTip = "Use this to preview what the SOQL statement will look like when it's sent to to S" & _
            "alesForce with the Variables inserted into the statement."
        Me.PreviewSOQLStatement.ToolTipController = Me.ToolTipController1
        '
        'SyntaxBoxControl1
        '
        Me.SyntaxBoxControl1.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.SyntaxBoxControl1.AllowDrop = True
        Me.SyntaxBoxControl1.AutoListPosition = Nothing
        Me.SyntaxBoxControl1.AutoListSelectedText = "a123"
        Me.SyntaxBoxControl1.AutoListVisible = False
        Me.SyntaxBoxControl1.BackColor = System.Drawing.Color.White
        Me.SyntaxBoxControl1.BorderStyle = Alsing.Windows.Forms.BorderStyle.None
        Me.TableLayoutPanel1.SetColumnSpan(Me.SyntaxBoxControl1, 2)
        Me.SyntaxBoxControl1.CopyAsRTF = False
        Me.SyntaxBoxControl1.Dock = System.Windows.Forms.DockStyle.Fill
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
        Me.SyntaxBoxControl1.ShowScopeIndicator = False
        Me.SyntaxBoxControl1.Size = New System.Drawing.Size(551, 178)
        Me.SyntaxBoxControl1.SmoothScroll = False
        Me.SyntaxBoxControl1.SplitviewH = -4
        Me.SyntaxBoxControl1.SplitviewV = -4
        Me.SyntaxBoxControl1.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.SyntaxBoxControl1.TabIndex = 11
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
        'ConvertDateToUTCCheckbox
        '
        Me.ConvertDateToUTCCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ConvertDateToUTCCheckbox.Location = New System.Drawing.Point(3, 187)
        Me.ConvertDateToUTCCheckbox.Name = "ConvertDateToUTCCheckbox"
        Me.ConvertDateToUTCCheckbox.Properties.Caption = "Convert Date Variables in Where Statements to UTC Time?"
        Me.ConvertDateToUTCCheckbox.Size = New System.Drawing.Size(306, 18)
        Me.ConvertDateToUTCCheckbox.TabIndex = 9
        Me.ConvertDateToUTCCheckbox.ToolTip = resources.GetString("ConvertDateToUTCCheckbox.ToolTip")
        Me.ConvertDateToUTCCheckbox.ToolTipController = Me.ToolTipController1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.treeViewVariablesFunctions, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelControl4, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelControl5, 0, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 3
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 70.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(233, 208)
        Me.TableLayoutPanel2.TabIndex = 4
        '
        'treeViewVariablesFunctions
        '
        Me.treeViewVariablesFunctions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeViewVariablesFunctions.Enabled = False
        Me.treeViewVariablesFunctions.ImageIndex = 0
        Me.treeViewVariablesFunctions.ImageList = Me.toolbarImageList
        Me.treeViewVariablesFunctions.Location = New System.Drawing.Point(3, 23)
        Me.treeViewVariablesFunctions.Name = "treeViewVariablesFunctions"
        Me.treeViewVariablesFunctions.SelectedImageIndex = 0
        Me.treeViewVariablesFunctions.Size = New System.Drawing.Size(227, 139)
        Me.treeViewVariablesFunctions.TabIndex = 1
        '
        'toolbarImageList
        '
        Me.toolbarImageList.ImageStream = CType(resources.GetObject("toolbarImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.toolbarImageList.TransparentColor = System.Drawing.Color.Silver
        Me.toolbarImageList.Images.SetKeyName(0, "")
        Me.toolbarImageList.Images.SetKeyName(1, "")
        Me.toolbarImageList.Images.SetKeyName(2, "")
        Me.toolbarImageList.Images.SetKeyName(3, "")
        Me.toolbarImageList.Images.SetKeyName(4, "")
        Me.toolbarImageList.Images.SetKeyName(5, "")
        Me.toolbarImageList.Images.SetKeyName(6, "")
        Me.toolbarImageList.Images.SetKeyName(7, "")
        Me.toolbarImageList.Images.SetKeyName(8, "")
        Me.toolbarImageList.Images.SetKeyName(9, "")
        Me.toolbarImageList.Images.SetKeyName(10, "")
        Me.toolbarImageList.Images.SetKeyName(11, "")
        Me.toolbarImageList.Images.SetKeyName(12, "")
        Me.toolbarImageList.Images.SetKeyName(13, "")
        Me.toolbarImageList.Images.SetKeyName(14, "")
        Me.toolbarImageList.Images.SetKeyName(15, "")
        Me.toolbarImageList.Images.SetKeyName(16, "")
        Me.toolbarImageList.Images.SetKeyName(17, "")
        Me.toolbarImageList.Images.SetKeyName(18, "")
        Me.toolbarImageList.Images.SetKeyName(19, "")
        Me.toolbarImageList.Images.SetKeyName(20, "")
        Me.toolbarImageList.Images.SetKeyName(21, "")
        Me.toolbarImageList.Images.SetKeyName(22, "")
        Me.toolbarImageList.Images.SetKeyName(23, "")
        Me.toolbarImageList.Images.SetKeyName(24, "")
        Me.toolbarImageList.Images.SetKeyName(25, "")
        Me.toolbarImageList.Images.SetKeyName(26, "")
        Me.toolbarImageList.Images.SetKeyName(27, "")
        Me.toolbarImageList.Images.SetKeyName(28, "")
        Me.toolbarImageList.Images.SetKeyName(29, "icon-ordered-list.gif")
        Me.toolbarImageList.Images.SetKeyName(30, "icon-bullet-list.gif")
        Me.toolbarImageList.Images.SetKeyName(31, "icon-image.gif")
        Me.toolbarImageList.Images.SetKeyName(32, "icon-add-link.gif")
        Me.toolbarImageList.Images.SetKeyName(33, "font-x-generic.png")
        Me.toolbarImageList.Images.SetKeyName(34, "variable_icon.png")
        Me.toolbarImageList.Images.SetKeyName(35, "ico_filesystem.ico")
        Me.toolbarImageList.Images.SetKeyName(36, "openfolder.ico")
        '
        'LabelControl4
        '
        Me.LabelControl4.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.LabelControl4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl4.Location = New System.Drawing.Point(3, 168)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Padding = New System.Windows.Forms.Padding(2, 2, 2, 5)
        Me.LabelControl4.Size = New System.Drawing.Size(227, 33)
        Me.LabelControl4.TabIndex = 2
        Me.LabelControl4.Text = "<-- Drag the variable to the query to be used in the where statement"
        '
        'LabelControl5
        '
        Me.LabelControl5.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControl5.Appearance.Options.UseFont = True
        Me.LabelControl5.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.LabelControl5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LabelControl5.Location = New System.Drawing.Point(3, 3)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Padding = New System.Windows.Forms.Padding(2)
        Me.LabelControl5.Size = New System.Drawing.Size(227, 14)
        Me.LabelControl5.TabIndex = 3
        Me.LabelControl5.Text = "Variable Parameters"
        '
        'UseQueryCheckbox
        '
        Me.UseQueryCheckbox.Location = New System.Drawing.Point(8, 3)
        Me.UseQueryCheckbox.Name = "UseQueryCheckbox"
        Me.UseQueryCheckbox.Properties.Caption = "Edit SalesForce Query"
        Me.UseQueryCheckbox.Size = New System.Drawing.Size(136, 18)
        Me.UseQueryCheckbox.TabIndex = 9
        '
        'IncludeDeletedCheckbox
        '
        Me.IncludeDeletedCheckbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IncludeDeletedCheckbox.Location = New System.Drawing.Point(623, 87)
        Me.IncludeDeletedCheckbox.Name = "IncludeDeletedCheckbox"
        Me.IncludeDeletedCheckbox.Properties.Caption = "Include Deleted / Archived Records"
        Me.IncludeDeletedCheckbox.Size = New System.Drawing.Size(192, 18)
        Me.IncludeDeletedCheckbox.TabIndex = 8
        '
        'LabelControl3
        '
        Me.LabelControl3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl3.Location = New System.Drawing.Point(1, 82)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(121, 13)
        Me.LabelControl3.TabIndex = 6
        Me.LabelControl3.Text = "Number of preview rows:"
        '
        'PreviewRowsTextbox
        '
        Me.PreviewRowsTextbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PreviewRowsTextbox.EditValue = "10"
        Me.PreviewRowsTextbox.Location = New System.Drawing.Point(128, 79)
        Me.PreviewRowsTextbox.Name = "PreviewRowsTextbox"
        Me.PreviewRowsTextbox.Size = New System.Drawing.Size(37, 20)
        Me.PreviewRowsTextbox.TabIndex = 5
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(21, 90)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(91, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "SalesForce Object:"
        '
        'PreviewButton
        '
        Me.PreviewButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PreviewButton.Location = New System.Drawing.Point(171, 79)
        Me.PreviewButton.Name = "PreviewButton"
        Me.PreviewButton.Size = New System.Drawing.Size(75, 23)
        Me.PreviewButton.TabIndex = 3
        Me.PreviewButton.Text = "Preview Data"
        '
        'DataGridView1
        '
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(0, 0)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(793, 77)
        Me.DataGridView1.TabIndex = 6
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Enabled = False
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.PreviewDataTab
        Me.XtraTabControl1.Size = New System.Drawing.Size(800, 134)
        Me.XtraTabControl1.TabIndex = 7
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PreviewDataTab, Me.MetaDataTab})
        '
        'PreviewDataTab
        '
        Me.PreviewDataTab.Controls.Add(Me.DataGridView1)
        Me.PreviewDataTab.Controls.Add(Me.PreviewButton)
        Me.PreviewDataTab.Controls.Add(Me.LabelControl3)
        Me.PreviewDataTab.Controls.Add(Me.PreviewRowsTextbox)
        Me.PreviewDataTab.Name = "PreviewDataTab"
        Me.PreviewDataTab.Size = New System.Drawing.Size(793, 106)
        Me.PreviewDataTab.Text = "Preview Data"
        '
        'MetaDataTab
        '
        Me.MetaDataTab.Controls.Add(Me.MetaDataTextbox)
        Me.MetaDataTab.Name = "MetaDataTab"
        Me.MetaDataTab.Size = New System.Drawing.Size(793, 106)
        Me.MetaDataTab.Text = "Object Metadata"
        '
        'MetaDataTextbox
        '
        Me.MetaDataTextbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MetaDataTextbox.Location = New System.Drawing.Point(0, 0)
        Me.MetaDataTextbox.Name = "MetaDataTextbox"
        Me.MetaDataTextbox.Size = New System.Drawing.Size(793, 106)
        Me.MetaDataTextbox.TabIndex = 0
        '
        'btnCancelButton
        '
        Me.btnCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelButton.Location = New System.Drawing.Point(740, 494)
        Me.btnCancelButton.Name = "btnCancelButton"
        Me.btnCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.btnCancelButton.TabIndex = 23
        Me.btnCancelButton.Text = "&Cancel"
        '
        'SaveButton
        '
        Me.SaveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaveButton.Location = New System.Drawing.Point(659, 494)
        Me.SaveButton.Name = "SaveButton"
        Me.SaveButton.Size = New System.Drawing.Size(75, 23)
        Me.SaveButton.TabIndex = 22
        Me.SaveButton.Text = "OK"
        '
        'SplitContainerControl2
        '
        Me.SplitContainerControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerControl2.Horizontal = False
        Me.SplitContainerControl2.Location = New System.Drawing.Point(12, 113)
        Me.SplitContainerControl2.Name = "SplitContainerControl2"
        '
        'SplitContainerControl2.Panel1
        '
        Me.SplitContainerControl2.Panel1.Controls.Add(Me.GroupControl1)
        Me.SplitContainerControl2.Panel1.Text = "Panel1"
        '
        'SplitContainerControl2.Panel2
        '
        Me.SplitContainerControl2.Panel2.Controls.Add(Me.XtraTabControl1)
        Me.SplitContainerControl2.Panel2.Text = "Panel2"
        Me.SplitContainerControl2.Size = New System.Drawing.Size(800, 372)
        Me.SplitContainerControl2.SplitterPosition = 232
        Me.SplitContainerControl2.TabIndex = 24
        Me.SplitContainerControl2.Text = "SplitContainerControl2"
        '
        'LabelControl6
        '
        Me.LabelControl6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelControl6.Location = New System.Drawing.Point(625, 68)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(53, 13)
        Me.LabelControl6.TabIndex = 25
        Me.LabelControl6.Text = "Batch Size:"
        '
        'BatchSizeTextbox
        '
        Me.BatchSizeTextbox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BatchSizeTextbox.Location = New System.Drawing.Point(685, 65)
        Me.BatchSizeTextbox.Name = "BatchSizeTextbox"
        Me.BatchSizeTextbox.Size = New System.Drawing.Size(125, 20)
        Me.BatchSizeTextbox.TabIndex = 26
        Me.BatchSizeTextbox.Tag = "The number of records to retrieve for each trip to the Salesforce.com server"
        '
        'SalesForceSourceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(822, 603)
        Me.Controls.Add(Me.BatchSizeTextbox)
        Me.Controls.Add(Me.LabelControl6)
        Me.Controls.Add(Me.IncludeDeletedCheckbox)
        Me.Controls.Add(Me.SplitContainerControl2)
        Me.Controls.Add(Me.btnCancelButton)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.ConnectionComboBox)
        Me.Controls.Add(Me.LabelControl1)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.ObjectComboBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(392, 289)
        Me.Name = "SalesForceSourceForm"
        Me.Text = "TF - SalesForce.com Source"
        Me.Controls.SetChildIndex(Me.HelpPanel, 0)
        Me.Controls.SetChildIndex(Me.PanelControl1, 0)
        Me.Controls.SetChildIndex(Me.ObjectComboBox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl2, 0)
        Me.Controls.SetChildIndex(Me.LabelControl1, 0)
        Me.Controls.SetChildIndex(Me.ConnectionComboBox, 0)
        Me.Controls.SetChildIndex(Me.SaveButton, 0)
        Me.Controls.SetChildIndex(Me.btnCancelButton, 0)
        Me.Controls.SetChildIndex(Me.SplitContainerControl2, 0)
        Me.Controls.SetChildIndex(Me.IncludeDeletedCheckbox, 0)
        Me.Controls.SetChildIndex(Me.LabelControl6, 0)
        Me.Controls.SetChildIndex(Me.BatchSizeTextbox, 0)
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControl1.ResumeLayout(False)
        Me.PanelControl1.PerformLayout()
        CType(Me.IconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ObjectComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConnectionComboBox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.ConvertDateToUTCCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        CType(Me.UseQueryCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IncludeDeletedCheckbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewRowsTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.PreviewDataTab.ResumeLayout(False)
        Me.PreviewDataTab.PerformLayout()
        Me.MetaDataTab.ResumeLayout(False)
        CType(Me.MetaDataTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl2.ResumeLayout(False)
        CType(Me.BatchSizeTextbox.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ObjectComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ConnectionComboBox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PreviewButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PreviewDataTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MetaDataTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MetaDataTextbox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PreviewRowsTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnCancelButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents SplitContainerControl2 As DevExpress.XtraEditors.SplitContainerControl
    Private WithEvents toolbarImageList As System.Windows.Forms.ImageList
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents treeViewVariablesFunctions As System.Windows.Forms.TreeView
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IncludeDeletedCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents UseQueryCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents QueryWarningLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BatchSizeTextbox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ConvertDateToUTCCheckbox As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PreviewSOQLStatement As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SyntaxBoxControl1 As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents SyntaxDocument1 As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
End Class
End Namespace
