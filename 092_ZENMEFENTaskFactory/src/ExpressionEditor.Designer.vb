<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExpressionEditor
    Inherits DevExpress.XtraEditors.XtraForm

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
        Me.components = New System.ComponentModel.Container
        Me.cmdCancel = New DevExpress.XtraEditors.SimpleButton
        Me.cmdOK = New DevExpress.XtraEditors.SimpleButton
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage
        Me.ColumnBrowser1 = New ZENMEFEN.TaskFactory.ColumnBrowser
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage
        Me.FunctionBrowser1 = New ZENMEFEN.TaskFactory.FunctionBrowser
        Me.SplitContainerControl2 = New DevExpress.XtraEditors.SplitContainerControl
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.txtExpr = New Alsing.Windows.Forms.SyntaxBoxControl
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SyntaxDocument1 = New Alsing.SourceCode.SyntaxDocument(Me.components)
        Me.ExpressionTopPanel = New System.Windows.Forms.Panel
        Me.CommonToolbar1 = New ZENMEFEN.TaskFactory.CommonToolbar
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl
        Me.ExpressionBottomPanel = New System.Windows.Forms.Panel
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.cmdValidate = New DevExpress.XtraEditors.SimpleButton
        Me.pnlTest = New System.Windows.Forms.Panel
        Me.cmdCancelTest = New DevExpress.XtraEditors.SimpleButton
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl
        Me.iterationCount = New System.Windows.Forms.NumericUpDown
        Me.lblMsg = New DevExpress.XtraEditors.LabelControl
        Me.cmdTest = New DevExpress.XtraEditors.SimpleButton
        Me.BottomTabsPanel = New System.Windows.Forms.Panel
        Me.XtraTabControl2 = New DevExpress.XtraTab.XtraTabControl
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage
        Me.txtResult = New DevExpress.XtraEditors.MemoEdit
        Me.lblResult = New DevExpress.XtraEditors.LabelControl
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView
        Me.NameColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.DataTypeColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.LengthColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.ValueColumn = New DevExpress.XtraGrid.Columns.GridColumn
        Me.RepositoryItemTextEditNumeric1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ExpressionTopPanel.SuspendLayout()
        Me.ExpressionBottomPanel.SuspendLayout()
        Me.pnlTest.SuspendLayout()
        CType(Me.iterationCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomTabsPanel.SuspendLayout()
        CType(Me.XtraTabControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl2.SuspendLayout()
        Me.XtraTabPage3.SuspendLayout()
        CType(Me.txtResult.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage4.SuspendLayout()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTextEditNumeric1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.CausesValidation = False
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(753, 409)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(672, 409)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "&OK"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainerControl1.Location = New System.Drawing.Point(11, 12)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.XtraTabControl1)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.SplitContainerControl2)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(816, 384)
        Me.SplitContainerControl1.SplitterPosition = 262
        Me.SplitContainerControl1.TabIndex = 5
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(262, 384)
        Me.XtraTabControl1.TabIndex = 0
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.ColumnBrowser1)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(255, 356)
        Me.XtraTabPage1.Text = "Columns/Variables"
        '
        'ColumnBrowser1
        '
        Me.ColumnBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ColumnBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.ColumnBrowser1.Name = "ColumnBrowser1"
        Me.ColumnBrowser1.Size = New System.Drawing.Size(255, 356)
        Me.ColumnBrowser1.TabIndex = 0
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Controls.Add(Me.FunctionBrowser1)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(255, 356)
        Me.XtraTabPage2.Text = "Functions"
        '
        'FunctionBrowser1
        '
        Me.FunctionBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FunctionBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.FunctionBrowser1.Name = "FunctionBrowser1"
        Me.FunctionBrowser1.Size = New System.Drawing.Size(255, 356)
        Me.FunctionBrowser1.TabIndex = 0
        '
        'SplitContainerControl2
        '
        Me.SplitContainerControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl2.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2
        Me.SplitContainerControl2.Horizontal = False
        Me.SplitContainerControl2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl2.Name = "SplitContainerControl2"
        '
        'SplitContainerControl2.Panel1
        '
        Me.SplitContainerControl2.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainerControl2.Panel1.Controls.Add(Me.ExpressionTopPanel)
        Me.SplitContainerControl2.Panel1.Controls.Add(Me.ExpressionBottomPanel)
        Me.SplitContainerControl2.Panel1.Text = "Panel1"
        '
        'SplitContainerControl2.Panel2
        '
        Me.SplitContainerControl2.Panel2.Controls.Add(Me.BottomTabsPanel)
        Me.SplitContainerControl2.Panel2.Text = "Panel2"
        Me.SplitContainerControl2.Size = New System.Drawing.Size(548, 384)
        Me.SplitContainerControl2.SplitterPosition = 161
        Me.SplitContainerControl2.TabIndex = 7
        Me.SplitContainerControl2.Text = "SplitContainerControl2"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtExpr)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 47)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(548, 112)
        Me.Panel1.TabIndex = 17
        '
        'txtExpr
        '
        Me.txtExpr.ActiveView = Alsing.Windows.Forms.ActiveView.BottomRight
        Me.txtExpr.AllowBreakPoints = False
        Me.txtExpr.AllowDrop = True
        Me.txtExpr.AutoListPosition = Nothing
        Me.txtExpr.AutoListSelectedText = "a123"
        Me.txtExpr.AutoListVisible = False
        Me.txtExpr.BackColor = System.Drawing.Color.White
        Me.txtExpr.BorderStyle = Alsing.Windows.Forms.BorderStyle.Fixed3D
        Me.txtExpr.BracketBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtExpr.BracketBorderColor = System.Drawing.Color.Transparent
        Me.txtExpr.ContextMenuStrip = Me.ContextMenuStrip1
        Me.txtExpr.CopyAsRTF = False
        Me.txtExpr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtExpr.Document = Me.SyntaxDocument1
        Me.txtExpr.FontName = "Courier new"
        Me.txtExpr.GutterMarginWidth = 0
        Me.txtExpr.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.txtExpr.InfoTipCount = 1
        Me.txtExpr.InfoTipPosition = Nothing
        Me.txtExpr.InfoTipSelectedIndex = 1
        Me.txtExpr.InfoTipVisible = False
        Me.txtExpr.Location = New System.Drawing.Point(0, 0)
        Me.txtExpr.LockCursorUpdate = False
        Me.txtExpr.Name = "txtExpr"
        Me.txtExpr.ShowGutterMargin = False
        Me.txtExpr.ShowLineNumbers = False
        Me.txtExpr.ShowScopeIndicator = False
        Me.txtExpr.Size = New System.Drawing.Size(548, 112)
        Me.txtExpr.SmoothScroll = False
        Me.txtExpr.SplitView = False
        Me.txtExpr.SplitviewH = -4
        Me.txtExpr.SplitviewV = -4
        Me.txtExpr.TabGuideColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(219, Byte), Integer), CType(CType(214, Byte), Integer))
        Me.txtExpr.TabIndex = 9
        Me.txtExpr.WhitespaceColor = System.Drawing.SystemColors.ControlDark
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripSeparator1, Me.SelectAllToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(123, 120)
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Image = My.Resources.Resources.cut
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        Me.CutToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.CutToolStripMenuItem.Text = "Cut"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Image = My.Resources.Resources.icon_copy
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Image = My.Resources.Resources.paste
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Image = My.Resources.Resources.img_delete16
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(119, 6)
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(122, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select All"
        '
        'SyntaxDocument1
        '
        Me.SyntaxDocument1.Lines = New String() {""}
        Me.SyntaxDocument1.MaxUndoBufferSize = 1000
        Me.SyntaxDocument1.Modified = False
        Me.SyntaxDocument1.UndoStep = 0
        '
        'ExpressionTopPanel
        '
        Me.ExpressionTopPanel.Controls.Add(Me.CommonToolbar1)
        Me.ExpressionTopPanel.Controls.Add(Me.LabelControl2)
        Me.ExpressionTopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.ExpressionTopPanel.Location = New System.Drawing.Point(0, 0)
        Me.ExpressionTopPanel.Name = "ExpressionTopPanel"
        Me.ExpressionTopPanel.Size = New System.Drawing.Size(548, 47)
        Me.ExpressionTopPanel.TabIndex = 16
        '
        'CommonToolbar1
        '
        Me.CommonToolbar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.CommonToolbar1.Location = New System.Drawing.Point(0, 0)
        Me.CommonToolbar1.Name = "CommonToolbar1"
        Me.CommonToolbar1.ShowCopy = True
        Me.CommonToolbar1.ShowCut = True
        Me.CommonToolbar1.ShowDelete = True
        Me.CommonToolbar1.ShowEdit = False
        Me.CommonToolbar1.ShowFontMinus = False
        Me.CommonToolbar1.ShowFontPlus = False
        Me.CommonToolbar1.ShowMoveDown = False
        Me.CommonToolbar1.ShowMoveUp = False
        Me.CommonToolbar1.ShowNew = False
        Me.CommonToolbar1.ShowPaste = True
        Me.CommonToolbar1.ShowRedo = True
        Me.CommonToolbar1.ShowUndo = True
        Me.CommonToolbar1.Size = New System.Drawing.Size(548, 23)
        Me.CommonToolbar1.TabIndex = 11
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(6, 31)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl2.TabIndex = 8
        Me.LabelControl2.Text = "Expression:"
        '
        'ExpressionBottomPanel
        '
        Me.ExpressionBottomPanel.Controls.Add(Me.ProgressBar1)
        Me.ExpressionBottomPanel.Controls.Add(Me.cmdValidate)
        Me.ExpressionBottomPanel.Controls.Add(Me.pnlTest)
        Me.ExpressionBottomPanel.Controls.Add(Me.lblMsg)
        Me.ExpressionBottomPanel.Controls.Add(Me.cmdTest)
        Me.ExpressionBottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ExpressionBottomPanel.Location = New System.Drawing.Point(0, 159)
        Me.ExpressionBottomPanel.Name = "ExpressionBottomPanel"
        Me.ExpressionBottomPanel.Size = New System.Drawing.Size(548, 58)
        Me.ExpressionBottomPanel.TabIndex = 15
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(2, 38)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(546, 17)
        Me.ProgressBar1.TabIndex = 13
        Me.ProgressBar1.Visible = False
        '
        'cmdValidate
        '
        Me.cmdValidate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdValidate.Location = New System.Drawing.Point(2, 8)
        Me.cmdValidate.Name = "cmdValidate"
        Me.cmdValidate.Size = New System.Drawing.Size(80, 23)
        Me.cmdValidate.TabIndex = 9
        Me.cmdValidate.Text = "Validate"
        '
        'pnlTest
        '
        Me.pnlTest.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTest.Controls.Add(Me.cmdCancelTest)
        Me.pnlTest.Controls.Add(Me.LabelControl1)
        Me.pnlTest.Controls.Add(Me.iterationCount)
        Me.pnlTest.Location = New System.Drawing.Point(196, 8)
        Me.pnlTest.Name = "pnlTest"
        Me.pnlTest.Size = New System.Drawing.Size(352, 25)
        Me.pnlTest.TabIndex = 13
        '
        'cmdCancelTest
        '
        Me.cmdCancelTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCancelTest.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancelTest.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.cmdCancelTest.Appearance.Options.UseFont = True
        Me.cmdCancelTest.Appearance.Options.UseForeColor = True
        Me.cmdCancelTest.Location = New System.Drawing.Point(186, 1)
        Me.cmdCancelTest.Name = "cmdCancelTest"
        Me.cmdCancelTest.Size = New System.Drawing.Size(50, 23)
        Me.cmdCancelTest.TabIndex = 15
        Me.cmdCancelTest.Text = "Cancel"
        Me.cmdCancelTest.Visible = False
        '
        'LabelControl1
        '
        Me.LabelControl1.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl1.Appearance.Options.UseFont = True
        Me.LabelControl1.Location = New System.Drawing.Point(3, 5)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(95, 13)
        Me.LabelControl1.TabIndex = 14
        Me.LabelControl1.Text = "Total Iterations?"
        '
        'iterationCount
        '
        Me.iterationCount.Location = New System.Drawing.Point(104, 2)
        Me.iterationCount.Maximum = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.iterationCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.iterationCount.Name = "iterationCount"
        Me.iterationCount.Size = New System.Drawing.Size(76, 21)
        Me.iterationCount.TabIndex = 12
        Me.iterationCount.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblMsg
        '
        Me.lblMsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblMsg.Location = New System.Drawing.Point(3, 42)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(42, 13)
        Me.lblMsg.TabIndex = 10
        Me.lblMsg.Text = "message"
        Me.lblMsg.Visible = False
        '
        'cmdTest
        '
        Me.cmdTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdTest.Location = New System.Drawing.Point(86, 8)
        Me.cmdTest.Name = "cmdTest"
        Me.cmdTest.Size = New System.Drawing.Size(104, 23)
        Me.cmdTest.TabIndex = 8
        Me.cmdTest.Text = "Test Expression"
        '
        'BottomTabsPanel
        '
        Me.BottomTabsPanel.Controls.Add(Me.XtraTabControl2)
        Me.BottomTabsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BottomTabsPanel.Location = New System.Drawing.Point(0, 0)
        Me.BottomTabsPanel.Name = "BottomTabsPanel"
        Me.BottomTabsPanel.Size = New System.Drawing.Size(548, 161)
        Me.BottomTabsPanel.TabIndex = 7
        '
        'XtraTabControl2
        '
        Me.XtraTabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl2.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl2.Name = "XtraTabControl2"
        Me.XtraTabControl2.SelectedTabPage = Me.XtraTabPage3
        Me.XtraTabControl2.Size = New System.Drawing.Size(548, 161)
        Me.XtraTabControl2.TabIndex = 6
        Me.XtraTabControl2.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage3, Me.XtraTabPage4})
        '
        'XtraTabPage3
        '
        Me.XtraTabPage3.Controls.Add(Me.txtResult)
        Me.XtraTabPage3.Controls.Add(Me.lblResult)
        Me.XtraTabPage3.Name = "XtraTabPage3"
        Me.XtraTabPage3.Size = New System.Drawing.Size(541, 133)
        Me.XtraTabPage3.Text = "Result"
        '
        'txtResult
        '
        Me.txtResult.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtResult.Location = New System.Drawing.Point(0, 0)
        Me.txtResult.Name = "txtResult"
        Me.txtResult.Properties.ReadOnly = True
        Me.txtResult.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtResult.Properties.WordWrap = False
        Me.txtResult.Size = New System.Drawing.Size(541, 113)
        Me.txtResult.TabIndex = 6
        '
        'lblResult
        '
        Me.lblResult.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblResult.Appearance.Options.UseBackColor = True
        Me.lblResult.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblResult.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Simple
        Me.lblResult.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblResult.Location = New System.Drawing.Point(0, 113)
        Me.lblResult.Name = "lblResult"
        Me.lblResult.Size = New System.Drawing.Size(541, 20)
        Me.lblResult.TabIndex = 9
        Me.lblResult.Visible = False
        '
        'XtraTabPage4
        '
        Me.XtraTabPage4.Controls.Add(Me.GridControl1)
        Me.XtraTabPage4.Controls.Add(Me.Panel2)
        Me.XtraTabPage4.Name = "XtraTabPage4"
        Me.XtraTabPage4.Size = New System.Drawing.Size(541, 133)
        Me.XtraTabPage4.Text = "Test Input Values"
        '
        'GridControl1
        '
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.Location = New System.Drawing.Point(0, 25)
        Me.GridControl1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.GridControl1.LookAndFeel.UseDefaultLookAndFeel = False
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTextEditNumeric1})
        Me.GridControl1.Size = New System.Drawing.Size(541, 108)
        Me.GridControl1.TabIndex = 1
        Me.GridControl1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.NameColumn, Me.DataTypeColumn, Me.LengthColumn, Me.ValueColumn})
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsCustomization.AllowColumnMoving = False
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowQuickHideColumns = False
        Me.GridView1.OptionsNavigation.AutoFocusNewRow = True
        Me.GridView1.OptionsView.NewItemRowPosition = DevExpress.XtraGrid.Views.Grid.NewItemRowPosition.Bottom
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways
        '
        'NameColumn
        '
        Me.NameColumn.AppearanceCell.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.NameColumn.AppearanceCell.Options.UseBackColor = True
        Me.NameColumn.Caption = "Column/Variable"
        Me.NameColumn.FieldName = "Name"
        Me.NameColumn.Name = "NameColumn"
        Me.NameColumn.OptionsColumn.FixedWidth = True
        Me.NameColumn.OptionsColumn.ReadOnly = True
        Me.NameColumn.Visible = True
        Me.NameColumn.VisibleIndex = 0
        Me.NameColumn.Width = 164
        '
        'DataTypeColumn
        '
        Me.DataTypeColumn.AppearanceCell.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.DataTypeColumn.AppearanceCell.Options.UseBackColor = True
        Me.DataTypeColumn.Caption = "Data Type"
        Me.DataTypeColumn.FieldName = "ISDatatypeStr"
        Me.DataTypeColumn.Name = "DataTypeColumn"
        Me.DataTypeColumn.OptionsColumn.FixedWidth = True
        Me.DataTypeColumn.OptionsColumn.ReadOnly = True
        Me.DataTypeColumn.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowForFocusedCell
        Me.DataTypeColumn.Visible = True
        Me.DataTypeColumn.VisibleIndex = 1
        Me.DataTypeColumn.Width = 113
        '
        'LengthColumn
        '
        Me.LengthColumn.AppearanceCell.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.LengthColumn.AppearanceCell.Options.UseBackColor = True
        Me.LengthColumn.Caption = "Length"
        Me.LengthColumn.FieldName = "Length"
        Me.LengthColumn.MaxWidth = 55
        Me.LengthColumn.Name = "LengthColumn"
        Me.LengthColumn.OptionsColumn.FixedWidth = True
        Me.LengthColumn.OptionsColumn.ReadOnly = True
        Me.LengthColumn.Visible = True
        Me.LengthColumn.VisibleIndex = 2
        Me.LengthColumn.Width = 55
        '
        'ValueColumn
        '
        Me.ValueColumn.Caption = "Input Value"
        Me.ValueColumn.FieldName = "TestValueStr"
        Me.ValueColumn.Name = "ValueColumn"
        Me.ValueColumn.Visible = True
        Me.ValueColumn.VisibleIndex = 3
        Me.ValueColumn.Width = 296
        '
        'RepositoryItemTextEditNumeric1
        '
        Me.RepositoryItemTextEditNumeric1.AutoHeight = False
        Me.RepositoryItemTextEditNumeric1.Mask.EditMask = "##########"
        Me.RepositoryItemTextEditNumeric1.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
        Me.RepositoryItemTextEditNumeric1.Mask.ShowPlaceHolders = False
        Me.RepositoryItemTextEditNumeric1.Name = "RepositoryItemTextEditNumeric1"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LabelControl3)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(541, 25)
        Me.Panel2.TabIndex = 11
        '
        'LabelControl3
        '
        Me.LabelControl3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelControl3.Location = New System.Drawing.Point(3, 6)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(605, 13)
        Me.LabelControl3.TabIndex = 10
        Me.LabelControl3.Text = "Input Columns/Variables: NOTE: Click validate to see input parameters, to enter n" & _
            "ull value type NULL in the input value column"
        '
        'ExpressionEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(840, 445)
        Me.Controls.Add(Me.SplitContainerControl1)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Name = "ExpressionEditor"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Expression Editor"
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        CType(Me.SplitContainerControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ExpressionTopPanel.ResumeLayout(False)
        Me.ExpressionTopPanel.PerformLayout()
        Me.ExpressionBottomPanel.ResumeLayout(False)
        Me.ExpressionBottomPanel.PerformLayout()
        Me.pnlTest.ResumeLayout(False)
        Me.pnlTest.PerformLayout()
        CType(Me.iterationCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomTabsPanel.ResumeLayout(False)
        CType(Me.XtraTabControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl2.ResumeLayout(False)
        Me.XtraTabPage3.ResumeLayout(False)
        CType(Me.txtResult.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabPage4.ResumeLayout(False)
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTextEditNumeric1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdOK As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ColumnBrowser1 As ColumnBrowser
    Friend WithEvents txtResult As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents XtraTabPage2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents FunctionBrowser1 As FunctionBrowser
    Friend WithEvents SplitContainerControl2 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents cmdTest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents cmdValidate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DataTypeColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LengthColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ValueColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepositoryItemTextEditNumeric1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblResult As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblMsg As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtExpr As Alsing.Windows.Forms.SyntaxBoxControl
    Friend WithEvents SyntaxDocument1 As Alsing.SourceCode.SyntaxDocument
    Friend WithEvents XtraTabControl2 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPage3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPage4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents CommonToolbar1 As ZENMEFEN.TaskFactory.CommonToolbar
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlTest As System.Windows.Forms.Panel
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents iterationCount As System.Windows.Forms.NumericUpDown
    Friend WithEvents cmdCancelTest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ExpressionTopPanel As System.Windows.Forms.Panel
    Friend WithEvents ExpressionBottomPanel As System.Windows.Forms.Panel
    Friend WithEvents BottomTabsPanel As System.Windows.Forms.Panel
End Class
